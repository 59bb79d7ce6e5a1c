' UIWritingProgress: the small "writing in progress" window the run-time icon dialogs show while a
' write goes to the server.
Namespace Client.UserInterfaces
Public Class UIWritingProgress
    Inherits System.Windows.Forms.Form

    Public ParentWindow As Form
    Public lblDescription As New Label
    Public picAnimation As New PictureBox

    Public Sub New()
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        ClientSize = New Size(300, 60)
        picAnimation.SetBounds(8, 14, 32, 32)
        lblDescription.SetBounds(48, 8, 244, 44)
        Controls.Add(picAnimation)
        Controls.Add(lblDescription)
    End Sub
End Class
End Namespace
