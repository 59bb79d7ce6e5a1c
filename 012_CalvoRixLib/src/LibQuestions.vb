' Shows a Yes/No question chosen by QuestionNames in a modal box owned by the given window, and
' returns the DialogResult for the button the user pressed.
Imports System

Public Class LibQuestions
    Public Enum QuestionNames
        DeleteChart
    End Enum

    Public Shared Function ShowQuestionDialog(ByRef owner As System.Windows.Forms.IWin32Window, ByVal message As QuestionNames) As DialogResult
        Dim msg As String = ""
        Dim title As String = ""
        Dim buttons As System.Windows.Forms.MessageBoxButtons
        Dim icon As System.Windows.Forms.MessageBoxIcon
        title = "CalvoRix.NET"
        buttons = MessageBoxButtons.YesNo
        icon = MessageBoxIcon.Question
        ' An unlisted value shows the box with empty text.
        Select Case message
            Case QuestionNames.DeleteChart
                msg = "Eliminare i dati contenuti nel grafico?"
        End Select
        Return MessageBox.Show(owner, msg, title, buttons, icon)
    End Function

End Class
