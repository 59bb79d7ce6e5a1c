' Two login dialogs. The properties form edits a login's name, password, access level and
' auto-logout, and maps combo indices to values by offset. The entry form collects a user name and
' password, and Enter accepts it. Both forms can start the Windows on-screen keyboard when it
' isn't already running. Set MaxLevelShow before calling CopyToUI or CopyToObject, because its
' setter fills both combo lists they index into.
Imports CalvoRix.Lib

Namespace Client.UserInterfaces
''' <summary>
''' Classe utilizzata per gestire la maschera relativa alle proprietà delle 
''' tipologie di Login.
''' </summary>
''' <remarks></remarks>
Partial Public Class UILoginProperties

    ''' <summary>
    ''' Lowest access level listed; the access combo's index 0 stands for this value.
    ''' </summary>
    Private mMaxLevelShow As CalvoRix.Client.Access.Security.LevelOfSecurity = Access.Security.LevelOfSecurity.Level2

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    Public Property MaxLevelShow() As CalvoRix.Client.Access.Security.LevelOfSecurity
        Get
            Return mMaxLevelShow
        End Get
        Set(ByVal NewMaxLevel As CalvoRix.Client.Access.Security.LevelOfSecurity)
            ' The list is cleared and refilled, giving 31 items: Infinite and then 1 to 30.
            cmbAutoLogout.Items.Clear()
            cmbAutoLogout.Items.Add(Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.Infinite))
            Dim i As Int32 = 1
            cmbAutoLogout.Items.Add(i.ToString & " " & Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.Minute))
            For i = 2 To 30
                cmbAutoLogout.Items.Add(i.ToString & " " & Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.Minutes))
            Next
            cmbAutoLogout.SelectedIndex = 0
            mMaxLevelShow = NewMaxLevel
            cmbAccessType.Items.Clear()
            ' Lists every level from the shown maximum up to Level2, so item index equals level
            ' minus mMaxLevelShow. If the value set is numerically above Level2, the loop doesn't
            ' run and the list stays empty.
            For i = Me.mMaxLevelShow To (Access.Security.LevelOfSecurity.Level2)
                cmbAccessType.Items.Add(Common.Resources.StringResources.LoginLevel(i))
            Next
            ' The access combo is disabled only when the current login holds MaxAuthorizzation and
            ' the shown maximum is also MaxAuthorizzation; in every other case it stays enabled.
            If (ClientEngine.Security.CurrentLogin IsNot Nothing) AndAlso (ClientEngine.Security.CurrentLogin.Level = Access.Security.LevelOfSecurity.MaxAuthorizzation) Then
                If mMaxLevelShow = Access.Security.LevelOfSecurity.MaxAuthorizzation Then
                    cmbAccessType.Enabled = False
                Else
                    cmbAccessType.Enabled = True
                End If
            Else
                cmbAccessType.Enabled = True
            End If
        End Set
    End Property

    Public Sub CopyToUI(ByRef Login As CalvoRix.Client.Access.Login)
        Me.txtName.Text = Login.UserName
        Me.txtPassword.Text = Login.Password
        ' For example, with MaxLevelShow at value 1 and a login level of 3, index 2 is selected.
        Me.cmbAccessType.SelectedIndex = Login.Level - Me.MaxLevelShow
        ' Uses the TimeSpan's minutes component as the index: zero selects Infinite, and 5 selects
        ' the "5 Minutes" item.
        Me.cmbAutoLogout.SelectedIndex = Login.AutoLogOut.Minutes
    End Sub
    Public Sub CopyToObject(ByRef Login As CalvoRix.Client.Access.Login)
        Login.UserName = Me.txtName.Text
        Login.Password = Me.txtPassword.Text
        ' Inverse of CopyToUI: the enum value is rebuilt as the shown maximum plus the selected
        ' index.
        Login.Level = CType(Me.MaxLevelShow + Me.cmbAccessType.SelectedIndex, CalvoRix.Client.Access.Security.LevelOfSecurity)
        ' Choosing Infinite (index 0) stores a zero TimeSpan.
        Login.AutoLogOut = TimeSpan.FromMinutes(Me.cmbAutoLogout.SelectedIndex)
    End Sub
    Protected Overrides Sub Ok()
        ' Setting DialogResult closes a form shown modally and reports OK to the caller.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnKeyboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKeyboard.Click
        Dim lProcess() As System.Diagnostics.Process
        ' GetProcessesByName returns an empty array when no keyboard is running; UBound of an
        ' empty array is -1.
        lProcess = System.Diagnostics.Process.GetProcessesByName("osk")
        'Effettuo i controlli se la tastiera è già attiva
        If UBound(lProcess) = -1 Then
            'Inizializzo il processo della tastiera Windows
            Dim p As New System.Diagnostics.Process()
            With p
                .StartInfo.FileName = "osk.exe"
                .StartInfo.WorkingDirectory = System.Windows.Forms.Application.StartupPath
                .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                .Start()
            End With
        End If

    End Sub

End Class

''' <summary>
''' Classe utilizzata per gestire la maschera di inserimento del Login e 
''' della Passord.
''' </summary>
Partial Public Class UILogin

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Reads the text box live, so the caller should read it after the dialog returns OK.
    ''' </summary>
    Public ReadOnly Property UserName() As String
        Get
            Return Me.txtUserName.Text
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return Me.txtPassword.Text
        End Get
    End Property
    ''' <summary>
    ''' Pressing Enter in either text box accepts the dialog, just like confirming it.
    ''' </summary>
    Private Sub EnterPressed(ByVal sender As Object) Handles txtPassword.EnterPressed, txtUserName.EnterPressed
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnKeyboard_Click(sender As Object, e As System.EventArgs) Handles btnKeyboard.Click
        Dim lProcess() As System.Diagnostics.Process
        lProcess = System.Diagnostics.Process.GetProcessesByName("osk")
        'Effettuo i controlli se la tastiera è già attiva
        If UBound(lProcess) = -1 Then
            'Inizializzo il processo della tastiera Windows
            Dim p As New System.Diagnostics.Process()
            With p
                .StartInfo.FileName = "osk.exe"
                .StartInfo.WorkingDirectory = System.Windows.Forms.Application.StartupPath
                .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                .Start()
            End With
            ' Focus returns to the user name box only when a new keyboard was started.
            Me.txtUserName.Focus()
        End If

    End Sub
End Class
End Namespace
