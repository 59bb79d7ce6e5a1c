' Shows a collection of logins in a list view and lets the user add, modify and delete them
' through ClientEngine dialogs. Assigning the Logins property stores the collection and rebuilds
' the list through FillLogins, which calls AddLogin once per visible login to build a row with an
' icon and four text columns. The button handlers find the selected row by its text, which is the
' user name, and after a confirmed change they either refill the list or append one row. Mode is
' read during the refill, so it should be set before Logins is assigned.
Imports CalvoRix.Client.Access
Imports CalvoRix.Common
Imports CalvoRix.Common.Security
Imports CalvoRix.Common.Resources
Imports CalvoRix.Client.DataTable
Imports CalvoRix.Common.CommunicationsProtocols

Namespace Client.UserInterfaces

Public Class UILogins

#Region "Profile Types Enumeration"

    ''' <summary>
    ''' HMI hides developer logins from the list, while DESIGNER lists them and shows the
    ''' add-developer button.
    ''' </summary>
    Public Enum Modes
        HMI
        DESIGNER
    End Enum

#End Region

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Image Enumeration"

    ''' <summary>
    ''' The values are assigned directly as ImageIndex, so their order must match the order of the
    ''' images in the list view's image list.
    ''' </summary>
    Private Enum TreeImages
        LoginLevel0Image
        LoginLevel1Image
        LoginLevel2Image
        LoginDefaultImage
        LoginDeveloper
    End Enum

#End Region

#Region "Private Declarations"

    Private mLogins As Logins
    ''' <summary>
    ''' Defaults to HMI, so developer logins stay hidden unless the mode is changed.
    ''' </summary>
    Private mMode As Modes = Modes.HMI

#End Region

#Region " Public properties "

    ''' <summary>
    ''' Assigning a collection replaces the current one and rebuilds the list at once, and there is
    ''' no getter.
    ''' </summary>
    Public WriteOnly Property Logins() As Logins
        Set(ByVal Value As Logins)
            'Show the Logins
            Me.mLogins = Value
            Me.FillLogins()
        End Set
    End Property

    Public Property Mode() As Modes
        Get
            Return Me.mMode
        End Get
        Set(ByVal Value As Modes)
            Me.mMode = Value
            ' The button is only ever made visible, never hidden again, and the list is not
            ' refilled here.
            If Me.mMode = UILogins.Modes.DESIGNER Then
                Me.btnAddDeveloper.Visible = True
            End If
        End Set
    End Property

    Public ReadOnly Property LoginSelected() As Login
        Get
            If Me.lswLogins.SelectedItems.Count = 0 Then
                Return Nothing
            Else
                ' The row text is the user name set in AddLogin, so it serves as the collection
                ' key, and a row whose login is no longer in the collection yields Nothing.
                If Me.mLogins.Contains(Me.lswLogins.SelectedItems(0).Text) Then
                    Return Me.mLogins.Item(Me.lswLogins.SelectedItems(0).Text)
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

#End Region

#Region " Private Methods "

    Private Sub AddLogin(ByVal Login As Login)
        ' Add a single login description to the listView
        'First of all, add the name of the login
        Dim lvi As ListViewItem = New ListViewItem
        lvi.Text = Login.UserName
        ' Choose the image to associate to the LoginLevel
        If Login.Level = CalvoRix.Client.Access.Security.LevelOfSecurity.MaxAuthorizzation Then lvi.ImageIndex = TreeImages.LoginLevel0Image
        If Login.Level = CalvoRix.Client.Access.Security.LevelOfSecurity.Level1 Then lvi.ImageIndex = TreeImages.LoginLevel1Image
        If Login.Level = CalvoRix.Client.Access.Security.LevelOfSecurity.Level2 Then lvi.ImageIndex = TreeImages.LoginLevel2Image
        If Login.Developer = True Then lvi.ImageIndex = TreeImages.LoginDeveloper
        If Login.IsDefault = True Then lvi.ImageIndex = TreeImages.LoginDefaultImage
        'Choose a text to associate to the login
        Dim lvsi2 As ListViewItem.ListViewSubItem = New ListViewItem.ListViewSubItem
        lvsi2.Text = Resources.StringResources.LoginLevel(Login.Level)
        lvi.SubItems.Add(lvsi2)
        ' then add a last login time description
        lvsi2 = New ListViewItem.ListViewSubItem
        lvsi2.Text = Login.LastLoginDate.ToString
        lvi.SubItems.Add(lvsi2)
        ' then add a last logout time description
        lvsi2 = New ListViewItem.ListViewSubItem
        lvsi2.Text = Login.LastLogoutDate.ToString
        lvi.SubItems.Add(lvsi2)
        ' then add a minute auto logout description
        lvsi2 = New ListViewItem.ListViewSubItem
        ' Zero shows a dash and values above one use the plural word, so 5 gives "5" plus the
        ' Minutes string, while exactly 1, or any negative value, takes the singular branch.
        If Login.AutoLogOut.Minutes = 0 Then
            lvsi2.Text = "-"
        ElseIf Login.AutoLogOut.Minutes > 1 Then
            lvsi2.Text = Login.AutoLogOut.Minutes.ToString _
            & " " & Resources.StringResources.StringName(Resources.StringResources.StringNames.Minutes)
        Else
            lvsi2.Text = Login.AutoLogOut.Minutes.ToString _
            & " " & Resources.StringResources.StringName(Resources.StringResources.StringNames.Minute)
        End If
        lvi.SubItems.Add(lvsi2)

        Me.lswLogins.Items.Add(lvi)
    End Sub

    Private Sub FillLogins()
        Dim Login As Login
        Me.lswLogins.Items.Clear()
        Me.lswLogins.BeginUpdate()
        For Each Login In Me.mLogins
            ' Designer mode lists every login, while HMI mode skips developer logins through the
            ' empty Then branch.
            If Me.Mode = Modes.DESIGNER Then
                AddLogin(Login)
            Else
                If Login.Developer Then
                Else
                    AddLogin(Login)
                End If
            End If
        Next
        Me.lswLogins.EndUpdate()
    End Sub

#End Region

#Region " Private Event Handlers "

    Private Sub lstAddLogin_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub btnModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModify.Click
        Dim result As Login
        Dim Login As Login
        If Me.lswLogins.SelectedItems.Count > 0 Then
            ' The lookup uses the engine's own login collection rather than mLogins, and developer
            ' logins are sent to a separate dialog and return early.
            Login = ClientEngine.Security.Logins.Item(Me.lswLogins.SelectedItems(0).Text)
            If Not Login Is Nothing AndAlso Login.Developer Then
                Login = ClientEngine.ModifyDeveloperLoginProperties(Me, Me.lswLogins.SelectedItems(0).Text)
                If Login Is Nothing Then Exit Sub
                Me.FillLogins()
                Exit Sub
            End If
            result = ClientEngine.ModifyLoginProperties(Me, Me.lswLogins.SelectedItems(0).Text)
            If Not result Is Nothing Then FillLogins()
        Else
            Messages.ShowMessageDialog(Me, Messages.MessageNames.NoLoginSelected)
        End If
        ' Gives focus back to the list after any outcome, so keyboard selection keeps working.
        Me.lswLogins.Select()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim resp As DialogResult
        Dim Login As Login
        If Me.lswLogins.SelectedItems.Count > 0 Then
            Login = ClientEngine.Security.Logins.Item(Me.lswLogins.SelectedItems(0).Text)
            If Not Login Is Nothing AndAlso Login.Developer = True Then
                ' Refuses to delete the last developer login according to the engine's count, so
                ' at least one developer login is kept.
                If ClientEngine.Security.CountDeveloperLogins <= 1 Then
                    Messages.ShowMessageDialog(Me, Messages.MessageNames.CannotDeleteDeveloperLogin)
                    Exit Sub
                End If
            End If
            ' The delete routine is chosen by Mode, not by the selected login's Developer flag.
            If Me.Mode = Modes.HMI Then
                resp = ClientEngine.DeleteLogin(Me.ParentForm, Me.lswLogins.SelectedItems(0).Text)
            Else
                resp = ClientEngine.DeleteDeveloperLogin(Me.ParentForm, Me.lswLogins.SelectedItems(0).Text)
            End If
            ' Only a Yes answer rebuilds the list, and any other answer leaves the rows as they
            ' are.
            If resp = DialogResult.Yes Then Me.FillLogins()
        Else
            Messages.ShowMessageDialog(Me, Messages.MessageNames.NoLoginSelected)
        End If
        Me.lswLogins.Select()
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim Login As Login
        ' The current credentials are captured before the create dialog so that designer mode can
        ' sign the same developer back in afterwards.
        Dim s As String = ClientEngine.Security.CurrentLogin.UserName
        Dim p As String = ClientEngine.Security.CurrentLogin.Password
        Login = ClientEngine.CreateNewLogin(Me)
        ' The new row is appended at the end without a full refill, so the list order can differ
        ' from the collection's until the next refill.
        If Not Login Is Nothing Then AddLogin(Login)
        If Me.Mode = Modes.DESIGNER Then
            ' The original login is restored
            ClientEngine.Security.DeveloperLogin(s, p)
        End If
        Me.lswLogins.Select()
    End Sub

    Private Sub btnAddDeveloper_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddDeveloper.Click
        Dim Login As Login
        ' As with normal logins, a cancelled dialog returns Nothing and no row is added.
        Login = ClientEngine.CreateNewDeveloperLogin(Me)
        If Not Login Is Nothing Then AddLogin(Login)
        Me.lswLogins.Select()
    End Sub

#End Region

End Class

End Namespace
