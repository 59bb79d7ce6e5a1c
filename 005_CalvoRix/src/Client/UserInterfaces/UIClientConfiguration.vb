Namespace Client.UserInterfaces
''' <summary>
''' Edits the object given in ClientConfigurationToModify in place. Apply has DialogResult OK, so
''' its Click handler writes the values before the form closes; Cancel leaves the object untouched.
''' </summary>
Public Class UIClientConfiguration

    Private mClientConfigurationToModify As ClientConfiguration
    ' Proprietà che imposta la configurazione da modificare con
    ' i valori correnti sulla videata
    Public Property ClientConfigurationToModify() As ClientConfiguration
        Get
            Return Me.mClientConfigurationToModify
        End Get
        Set(ByVal MyValue As ClientConfiguration)
            ' Set this before the form is shown, because Apply dereferences the stored object and
            ' would throw if it were Nothing.
            Me.mClientConfigurationToModify = MyValue
            With Me.mClientConfigurationToModify
                Me.txtStartup.Text = .EventStartUp
                Me.txtIOServerIP.Text = .IOServerIP
                Me.txtIOServerPath.Text = .IOServerPath
                Me.chkLoginRequest.Checked = .OpenLoginRequested
                Me.txtIOServerListenPort.Value = .IOServerListenPort
                Me.txtDataServerPath.Text = .DataServerPath
                Me.txtAlarmServerPath.Text = .AlarmServerPath
                Me.txtNetPassword.Text = .NetPassword
            End With
        End Set
    End Property
    ' Procedura per applicare le modifiche della configurazione decise dall'utente
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ' Every field is copied back as typed, with no validation.
        With Me.mClientConfigurationToModify
            .IOServerListenPort = CInt(Me.txtIOServerListenPort.Value)
            .DataServerPath = Me.txtDataServerPath.Text
            .IOServerPath = Me.txtIOServerPath.Text
            .IOServerIP = Me.txtIOServerIP.Text
            .AlarmServerPath = Me.txtAlarmServerPath.Text
            .OpenLoginRequested = Me.chkLoginRequest.Checked
            .EventStartUp = Me.txtStartup.Text
            .NetPassword = Me.txtNetPassword.Text
        End With
    End Sub
    'Browse cartella IO Server
    Private Sub btnBrowseIOServerPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseIOServerPath.Click
        Dim dlg As New FolderBrowserDialog()
        ' Cancelling the folder browser leaves the current path unchanged.
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtIOServerPath.Text = dlg.SelectedPath
        End If
    End Sub
    'Browse cartella Data Server
    Private Sub btnBrowseDataServerPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseDataServerPath.Click
        Dim dlg As New FolderBrowserDialog()
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtDataServerPath.Text = dlg.SelectedPath
        End If
    End Sub
    'Browse cartella Alarm Server
    Private Sub btnBrowseAlarmServerPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseAlarmServerPath.Click
        Dim dlg As New FolderBrowserDialog()
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtAlarmServerPath.Text = dlg.SelectedPath
        End If
    End Sub

    ' Mostra il tastierino virtuale alla pressione del pulsante
    Private Sub btnKeyboard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnKeyboard.Click
        ' Verifica che non sia già presente un'istanza in esecuzione del tastierino
        Dim mProcess() As Process = Process.GetProcessesByName("osk")
        ' UBound of an empty array is -1, so a new keyboard starts only when no "osk" process is
        ' running. GetProcessesByName takes the name without ".exe".
        If UBound(mProcess) = -1 Then
            ' Carica il tastierino solo se non è già presente
            Dim mKeyboard As New Process()
            With mKeyboard
                .StartInfo.FileName = "osk.exe"
                ' Cartella su cui viene collocato il tastierino
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                .Start()
            End With
        End If
    End Sub

End Class
End Namespace
