' Maps a MessageNames value to a fixed Italian text and shows it in a modal message box owned by
' the given window.
Imports System

Public Class LibMessages
    Public Enum MessageNames
        MinValueSupMaxValueY
        MinutesNot0
        GraphFileAlreadyUsed
        GraphFileError
    End Enum

    ''' <summary>
    ''' Shows one fixed Italian text chosen by name, always with the title "CalvoRix.NET" and a single
    ''' OK button.
    ''' </summary>
    Public Shared Sub ShowMessageDialog(ByRef owner As System.Windows.Forms.IWin32Window, ByVal message As MessageNames)
        Dim msg As String = ""
        Dim title As String = ""
        Dim buttons As System.Windows.Forms.MessageBoxButtons
        Dim icon As System.Windows.Forms.MessageBoxIcon
        title = "CalvoRix.NET"
        buttons = MessageBoxButtons.OK
        ' Error is only a default, since all four listed names switch to Exclamation. Any other
        ' value would show an empty message with the Error icon.
        icon = MessageBoxIcon.Error
        Select Case message
            Case MessageNames.MinValueSupMaxValueY
                icon = MessageBoxIcon.Exclamation
                msg = "Il valore massimo sull'asse Y deve essere superiore a quello minimo."
            Case MessageNames.MinutesNot0
                icon = MessageBoxIcon.Exclamation
                msg = "Non può essere inserito un valore nullo nei minuti visualizzati"
            Case MessageNames.GraphFileError
                icon = MessageBoxIcon.Exclamation
                msg = "Errore nel file di dati."
            Case MessageNames.GraphFileAlreadyUsed
                icon = MessageBoxIcon.Exclamation
                msg = "Il file è già in uso da un altro programma."

        End Select
        MessageBox.Show(owner, msg, title, buttons, icon)
    End Sub

End Class
