' The HMI host window (no file held it): an MDI container that the page scripts drive through
' IRunnableForm. The engine calls CanOpenSystem/CannotOpenSystem when the data server answers an open.
Imports CalvoRix.Client
Imports CalvoRix.Client.Script
Imports CalvoRix.Client.UserInterfaces
Imports CalvoRix.Common.Resources

Public Class UIHMI
    Inherits Form
    Implements IRunnableForm

    Public mnuPages As New MenuItem("Pagine")

    Public Sub New()
        Text = "CalvoRix HMI"
        IsMdiContainer = True
        Size = New Size(1024, 768)
        Dim mnuWindows As New MenuItem("Finestre")
        mnuWindows.MdiList = True
        Menu = New MainMenu(New MenuItem() { _
            New MenuItem("Sistema", New MenuItem() { _
                New MenuItem("Apri...", Sub() ClientEngine.OpenSystemAndWait(Me)), _
                New MenuItem("Login...", Sub() ClientEngine.ReLogin(Me, Access.Security.LevelOfSecurity.MinAuthorizzation)), _
                New MenuItem("Logout", Sub() ClientEngine.Security.Logout()), _
                New MenuItem("Eventi", Sub() ShowChild(New CalvoRix.Common.UserInterfaces.UIEvents)), _
                New MenuItem("Esci", Sub() Close())}), _
            mnuPages, mnuWindows})
        SysCode.RunnableForm = Me
        ClientEngine.CanOpenSystem = AddressOf onCanOpenSystem
        ClientEngine.CannotOpenSystem = AddressOf onCannotOpenSystem
        AddHandler ClientEngine.UserLogin, AddressOf onUser
        AddHandler ClientEngine.UserLogout, Sub(u As String) onUser("")
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        If ClientEngine.OpenSystem Is Nothing Then ClientEngine.OpenSystemAndWait(Me)
    End Sub

    Private Sub onUser(ByVal username As String)
        Text = "CalvoRix HMI" & If(username <> "", " - " & username, "")
    End Sub

    ' Called on the connection's thread: the system is loaded on the window's thread.
    Private Sub onCanOpenSystem(ByVal name As String)
        BeginInvoke(New MethodInvoker(Sub() SystemOpened(name)))
    End Sub

    Private Sub onCannotOpenSystem(ByVal name As String)
        BeginInvoke(New MethodInvoker(Sub() Messages.ShowMessageDialog(Me, Messages.MessageNames.CannotOpenSystem)))
    End Sub

    ''' <summary>Loads the system (its load script may open pages), fills the pages menu and shows the home page.</summary>
    Public Sub SystemOpened(ByVal name As String)
        For Each f As Form In MdiChildren
            f.Close()
        Next
        ClientEngine.LoadSystem(name)
        ClientEngine.FillPagesMenù(mnuPages, Sub(s As Object, e As EventArgs) OpenPage(CType(s, MenuItem).Text))
        If MdiChildren.Length = 0 AndAlso mnuPages.MenuItems.Count > 0 Then OpenPage(mnuPages.MenuItems(0).Text)
    End Sub

    Private Sub ShowChild(ByVal f As Form)
        f.MdiParent = Me
        f.Show()
    End Sub

    Public Sub OpenSystem(ByVal Name As String) Implements IRunnableForm.OpenSystem
        ClientEngine.OpenSystemAndWait(Me, Name)
    End Sub

    ''' <summary>Shows the run-time page (scripts hand the name upper-cased), or brings it forward when open.</summary>
    Public Sub OpenPage(ByVal Name As String) Implements IRunnableForm.OpenPage
        For Each p As SystemStructure.Page In ClientEngine.OpenSystem.Pages
            If String.Compare(p.Name, Name, True) = 0 Then Name = p.Name
        Next
        For Each f As Form In MdiChildren
            If TypeOf f Is UIRunTimePage AndAlso CType(f, UIRunTimePage).Page.Name = Name Then
                f.Activate()
                Exit Sub
            End If
        Next
        Dim Page As UIRunTimePage = ClientEngine.GetRunTimeUIPage(Name)
        AddHandler Page.ChartRequest, AddressOf onChartRequest
        ShowChild(Page)
    End Sub

    ''' <summary>Opens a trend of the icon's main tag, fed by the tag's updates.</summary>
    Private Sub onChartRequest(ByVal Page As UIRunTimePage, ByVal Icon As SystemStructure.Icon)
        Dim Chart As New CalvoRix.Common.UserInterfaces.UIChart
        Dim Trend As Trend
        If TypeOf Icon Is SystemStructure.DigitalIcon Then
            Trend = New DigitalTrend
            Trend.AddTrack(CType(Icon, SystemStructure.DigitalIcon))
            Chart.Digital = True
        Else
            Trend = New NumericTrend
            Trend.AddTrack(CType(Icon, SystemStructure.AnalogIcon))
        End If
        Chart.Trend = Trend
        Dim Tag As SystemStructure.Tag = Icon.GetMainTag
        AddHandler Tag.IconsTagIsUpdated, AddressOf Trend.UpdateTag
        AddHandler Chart.Closed, Sub() RemoveHandler Tag.IconsTagIsUpdated, AddressOf Trend.UpdateTag
        ShowChild(Chart)
    End Sub

    Public Sub Shell(ByVal Command As String) Implements IRunnableForm.Shell
        Process.Start(Command)
    End Sub

    Public Sub TileHorizontal() Implements IRunnableForm.TileHorizontal
        LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Public Sub TileVertical() Implements IRunnableForm.TileVertical
        LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Public Sub CloseForm() Implements IRunnableForm.CloseForm
        Close()
    End Sub

    Public Sub ThreadSafeInvoker(ByVal ThreadSafeCode As [Delegate], ByVal args As Object()) Implements IRunnableForm.ThreadSafeInvoker
        Invoke(ThreadSafeCode, args)
    End Sub

    Public Sub ThreadSafeInvoker(ByVal ThreadSafeCode As [Delegate]) Implements IRunnableForm.ThreadSafeInvoker
        Invoke(ThreadSafeCode)
    End Sub
End Class
