' The HMI main window: the IRunnableForm the page scripts act on (SysCode.RunnableForm).
' It connects to the data server and asks to open a system; when the server has opened its devices
' (CanOpenSystem) it loads the system, fills the pages menu and shows the home page.
Imports CalvoRix.Client
Imports CalvoRix.Client.Script
Imports CalvoRix.Client.UserInterfaces

Public Class UIHMI
    Inherits Form
    Implements IRunnableForm

    Friend mnuPages As New MenuItem("&Pagine")

    Public Sub New()
        Text = "CalvoRix.NET HMI"
        IsMdiContainer = True
        WindowState = FormWindowState.Maximized
        Menu = New MainMenu(New MenuItem() {
            New MenuItem("&Sistema", New MenuItem() {
                New MenuItem("&Apri...", Sub() ClientEngine.OpenSystemAndWait(Me)),
                New MenuItem("&Login...", Sub() ClientEngine.Login(Me, Access.Security.LevelOfSecurity.Level2)),
                New MenuItem("L&ogout", Sub() ClientEngine.Security.Logout()),
                New MenuItem("E&venti", Sub() ShowEvents()),
                New MenuItem("&Esci", Sub() Close())}),
            mnuPages,
            New MenuItem("&Finestre", New MenuItem() {
                New MenuItem("Affianca &orizzontalmente", Sub() TileHorizontal()),
                New MenuItem("Affianca &verticalmente", Sub() TileVertical())})})
        SysCode.RunnableForm = Me
        ClientEngine.CanOpenSystem = AddressOf onCanOpenSystem
        ClientEngine.CannotOpenSystem = AddressOf onCannotOpenSystem
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Try
            ClientEngine.ConnectToServer()
        Catch ex As Global.CalvoRix.Exceptions.NotResolveServerException
            MessageBox.Show(Me, ex.Message, Text)
            Exit Sub
        End Try
        ClientEngine.OpenSystemAndWait(Me)
    End Sub

    Private Sub onCanOpenSystem(ByVal Name As String)
        ThreadSafeInvoker(New Action(Of String)(AddressOf ShowSystem), New Object() {Name})
    End Sub

    Private Sub onCannotOpenSystem(ByVal Name As String)
        ThreadSafeInvoker(New Action(Of String)(Sub(n) MessageBox.Show(Me, n, Text)), New Object() {Name})
    End Sub

    Private Sub ShowSystem(ByVal Name As String)
        For Each Page As Form In MdiChildren
            If TypeOf Page Is UIRunTimePage Then Page.Close()
        Next
        ClientEngine.LoadSystem(Name)
        mnuPages.MenuItems.Clear()
        ClientEngine.FillPagesMenù(mnuPages, Sub(s, a) OpenPage(CType(s, MenuItem).Text))
        OpenPage(ClientEngine.OpenSystem.Pages.GetHome())
    End Sub

    Public Sub OpenSystem(ByVal Name As String) Implements IRunnableForm.OpenSystem
        ClientEngine.OpenSystemAndWait(Me, Name)
    End Sub

    Public Sub OpenPage(ByVal Name As String) Implements IRunnableForm.OpenPage
        ' A page already open comes to the front: the system opens a page once.
        For Each Open As Form In MdiChildren
            If TypeOf Open Is UIRunTimePage AndAlso String.Compare(CType(Open, UIRunTimePage).Page.Name, Name, True) = 0 Then Open.Activate() : Exit Sub
        Next
        Dim Page As UIRunTimePage = ClientEngine.GetRunTimeUIPage(Name)
        If Page Is Nothing Then Exit Sub
        AddHandler Page.Closed, Sub() ClientEngine.CloseUIPage(Page.Page.Name)
        AddHandler Page.ChartRequest, AddressOf onChartRequest
        Page.MdiParent = Me
        Page.Show()
    End Sub

    ''' <summary>The event log the data server keeps (Events.evn in the data server's folder).</summary>
    Private Sub ShowEvents()
        Dim Events As New CalvoRix.Common.UserInterfaces.UIEvents
        Events.StoreFile = ClientEngine.ClientConfiguration.DataServerPath & "\" & CalvoRix.Common.Resources.FileResources.FileName(CalvoRix.Common.Resources.FileResources.FileNames.EventsFile)
        Events.MdiParent = Me
        Events.Show()
    End Sub

    ''' <summary>A trend of the icon's main tag (the graph button of its run-time window), fed by the tag's updates.</summary>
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
        Chart.MdiParent = Me
        Chart.Show()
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
