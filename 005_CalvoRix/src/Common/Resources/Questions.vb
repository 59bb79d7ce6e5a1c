' Turns each confirmation identifier into an Italian prompt and shows it in a modal Yes/No dialog
' with the question icon, titled "CalvoRix.NET". The user's choice is returned to the caller,
' which decides whether to go ahead with the close, delete, save, reset or import. The dialog is
' parented to the given window when one is supplied, and shown unparented otherwise.
Namespace Common.Resources
' Ogni domanda può essere pibblicata attraverso la proprietà QuestionNames
Public Class Questions


    ''' <summary>
    ''' Each member has a matching Case in ShowQuestionDialog, so a new member also needs a Case
    ''' there, or its dialog opens with an empty message.
    ''' </summary>
    Public Enum QuestionNames
        OverwriteImport         ' Sovrascrivere i files durante l'importazione
        ResetAlarms             ' Si vuole effettuare il reset degli allarmi
        ClosePage               ' Chiusura della pagina: procedere
        CloseServer             ' Chiusura del server
        CloseAlarmServer        ' Chiusura del server allarmi
        SaveSystem              ' Salvataggio del sistema modificato
        DeleteDevice            ' Cancellazione del dispositivo di comunicazione
        DeleteChannel           ' Cancella il canale di comunicazione
        DeletePage              ' Cancellazione della pagina
        DeleteSystem            ' Cancellazione del sistema
        DeleteIcon              ' Cancellazione di un oggetto
        DeleteTag               ' Cancellazione del Tag
        DeleteLogin             ' Cancellazione della login
        SetDefaultLogin         ' Configura la login come login di uscita
        DisconnectSystem
        ResetDataLogger
    End Enum

    ''' <summary>
    ''' The dialog offers only Yes and No buttons, so callers test the result against
    ''' DialogResult.Yes to decide whether to proceed.
    ''' </summary>
    Public Shared Function ShowQuestionDialog(ByRef owner As IWin32Window, ByVal message As QuestionNames) As DialogResult

        Dim msg As String = ""
        Dim caption As String = ""
        ' Buttons and icon are the same for every question, so only the message text depends on
        ' the case chosen.
        Dim buttons As MessageBoxButtons = MessageBoxButtons.YesNo
        Dim icon As MessageBoxIcon = MessageBoxIcon.Question

        caption = "CalvoRix.NET"

        ' A value outside the enum matches no Case and leaves msg as the empty string, giving a
        ' dialog with a caption and buttons but no text.
        Select Case message

            Case Questions.QuestionNames.DisconnectSystem
                ' Chr(13) & Chr(10) is a carriage return plus line feed, which splits the prompt
                ' over separate lines in the dialog.
                msg = "Il sistema attualmente attivo è dotato di una connessione di tipo remoto." & Chr(13) & Chr(10) & _
                "Prima di poter aprire un nuovo sistema è necessario disconnettere il sistema attuale." & Chr(13) & Chr(10) & _
                "Procedo con la chiusura e la disconnessione del sistema?"

            Case Questions.QuestionNames.OverwriteImport
                msg = "Sovrascrivere i file già esistenti?" & Chr(13) & Chr(10) & _
                "Attenzione la sovrascrittura di alcuni tra questi file può comportare il cattivo funzionamento" & Chr(13) & Chr(10) & _
                "di altri sistemi. Sarà comunque creata una copia per ogni file sovrascritto."
            Case Questions.QuestionNames.ResetAlarms
                msg = "Sicuri di effettuare il reset degli allarmi di sistema?"
            Case Questions.QuestionNames.ResetDataLogger
                ' This question warns that the stored trend traces will be lost, so a No answer
                ' must leave the data logger untouched.
                msg = "Tutte le tracce finora memorizzate andranno perse. Sicuri di effettuare il reset del trend?"
            Case Questions.QuestionNames.ClosePage
                msg = "Nella pagina aperta sono stati aperti grafici legati ad una variabile posizionata sulla pagina stessa." & Chr(13) & Chr(10) & _
                "La chiusura della pagina determinerà anche la chiusura di questi grafici." & Chr(13) & Chr(10) & _
                "Procedere con la chiusura?"

            Case Questions.QuestionNames.CloseServer
                msg = "La chiusura del Server I/O comporta la disconnessione dai PLC di campo del sistema di supervisione." & Chr(13) & Chr(10) & _
               "Pertanto non sarà più possibile sino al prossimo avvio del Server utilizzare i clients HMI." & Chr(13) & Chr(10) & _
               "Procedere con l'uscita?"
            Case Questions.QuestionNames.CloseAlarmServer
                msg = "La chiusura del Server di Allarmi comporta la disabilitazione del controllo allarmi sui PLC di campo del sistema di supervisione." & Chr(13) & Chr(10) & _
              "Pertanto non sarà più possibile sino al prossimo avvio del Server di Allarmi utilizzare  questa funzionalità." & Chr(13) & Chr(10) & _
              "Procedere con l'uscita?"
            Case Questions.QuestionNames.SaveSystem
                msg = "Il sistema è stato modificato." & Chr(13) & Chr(10) & _
                "Salvare le modifiche?"
            Case Questions.QuestionNames.DeleteDevice
                msg = "Confermi l'eliminazione del dispositivo di comunicazione?"
            Case Questions.QuestionNames.DeleteChannel
                msg = "Confermi l'eliminazione del canale?"
            Case Questions.QuestionNames.DeleteSystem
                msg = "Confermi l'eliminazione del sistema?"
            Case Questions.QuestionNames.DeletePage
                msg = "Confermi l'eliminazione della pagina?"
            Case Questions.QuestionNames.DeleteTag
                msg = "Confermi l'eliminazione del Tag/s?"
            Case Questions.QuestionNames.DeleteIcon
                msg = "Confermi l'eliminazione dell'Icona?"
            Case Questions.QuestionNames.SetDefaultLogin
                msg = "L'impostazione di questa login come Login di Uscita, trasformerà il livello di accesso in Visore di Processo" & Chr(13) & Chr(10) & _
                "Procedere con l'impostazione?"
            Case Questions.QuestionNames.DeleteLogin
                msg = "Confermi l'eliminazione dell'utente?"
        End Select

        ' With no owner, the overload without a window argument is used, so the dialog is not tied
        ' to any form.
        If owner Is Nothing Then Return MessageBox.Show(msg, caption, buttons, icon)
        ' With an owner, the dialog is modal to that window.
        Return MessageBox.Show(owner, msg, caption, buttons, icon)

    End Function


End Class
End Namespace
