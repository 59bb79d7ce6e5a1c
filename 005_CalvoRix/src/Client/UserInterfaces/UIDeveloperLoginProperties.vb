' Keeps a login's user name and password in step with the dialog's two text boxes, copying in
' either direction, and closes with an OK result. It can also open the system on-screen keyboard
' for entering them.
Imports CalvoRix.Common.Resources
Imports CalvoRix.Client.Access.Security
Imports CalvoRix.Client.Access
Namespace Client.UserInterfaces
Public Class UIDeveloperLoginProperties
    Inherits UserInterfaces.UIProperties

    Private mMaxLevelShow As LevelOfSecurity = LevelOfSecurity.Level2

    Public Sub CopyToObject(ByRef Login As Access.Login)
        Login.UserName = Me.txtName.Text
        Login.Password = Me.txtPassword.Text
    End Sub

    Public Sub CopyToUI(ByRef Login As Access.Login)
        Me.txtName.Text = Login.UserName
        Me.txtPassword.Text = Login.Password
    End Sub


    Protected Overrides Sub Ok()
        ' When the dialog was opened with ShowDialog, setting DialogResult closes it, and the
        ' caller reads OK as the result.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnKeyboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnKeyboard.Click
        Dim procs() As Process = Diagnostics.Process.GetProcessesByName("osk")
        ' GetProcessesByName returns an empty array when no osk process is running, and UBound of
        ' an empty array is -1, so a keyboard is started only if none is already open.
        If UBound(procs) = -1 Then
            Dim p As New Process
            With p
                .StartInfo.FileName = "osk.exe"
                .StartInfo.WorkingDirectory = Windows.Forms.Application.StartupPath
                .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                .Start()
            End With
        End If
    End Sub

End Class
End Namespace
