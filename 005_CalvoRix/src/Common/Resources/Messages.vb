Imports CalvoRix.Client.Access


Namespace Common.Resources
' Ogni messaggio può essere visualizzato attraverso la proprietà Messages.MessageNames
Public Class Messages

    ''' <summary>
    ''' Values are numbered by declaration order from zero, so inserting a name anywhere but the end
    ''' renumbers every later name. Every name has a Case in ShowMessageDialog. A name added without
    ''' one shows a box with empty text and the Error icon.
    ''' </summary>
    Public Enum MessageNames
        TagsGroupNameWrong                  ' Il gruppo ha un nome non consentito
        TagsGroupAlreadyExists              ' Esiste un gruppo già con lo stesso nome
        BadLicense                          ' Codice seriale di utilizzo errato
        MaxTagsReached                      ' Numero massimo di variabili raggiunto, compatibilmente con la licenza in possesso
        InvalidCompensatorParameters        ' Parametri del compensatore sbagliati
        InvalidPIDParameters                ' Parametri del regolatore sbagliati
        InvalidRegOnOffParameters           ' Parametri del regolatore On Off sbagliati
        RemoteNoDialTone                    ' nessun tono ricevuto al momento del dialing
        RemoteConnected                     ' connessione avvenuta
        RemoteBusy                          ' Il numero dell'operatore remoto era occupato
        RemoteTimeout                       ' Impossibile effettuare la connessione
        AccessToDataServerNotPermitted      ' Permessi di accesso alla macchina del DataServer non autorizzata
        FailedResetAlarms                   ' Operazione di reset allarmi non andata a buon fine
        OKResetAlarms                       ' Operazione di reset allarmi avvenuta correttamente
        ServerDisconnected                  ' Il Server si è disconnesso
        CannotDeleteDeveloperLogin          ' Non si può eliminare la login sviluppatore
        CannotOpenSystem                    ' Impossibile aprire il sistema in modo locale
        UnauthorizedLicense                 ' Non si è autorizzati all'utilizzo della licenza
        CannotRunAllarmServer               ' Impossibile avviare il server di allarmi
        CannotDeleteAdministrator           ' Non si può eliminare la login administrator
        CannotDeleteDefaultLogin            ' Non si può eliminare la login di default
        InvalidOnOffProgram                 ' Il programma on off letto da dispositivo non è corretto
        ChannelStillExists                  ' Il canale di comunicazione possiede dispositivi collegati
        COMBusy                             ' La porta Com in cui è stata configurata il dispositivo è già occupata da un altro dispositivo
        DeviceAlreadyExists                 ' Esiste un dispositivo già configurato con lo stesso nome
        NoDeviceExists                      ' Non esisono dispositivi di comunicazione configurati
        MaxChannelsReach                    ' Raggiunto il numero massimo di canali di comunicazione ammessi
        RestartServer                       ' Chiede di riavviare il server per rendere operative le modifiche effettuate
        RestartAlarmServer                  ' Chiede di riavviare il server di allarmi per rendere operative le modifiche effettuate
        MissingSystemName                   ' Il sistema non possiede un nome
        MissingPageName                     ' Mancante nome della pagina
        MissingTagName                      ' Mancante il nome della variabile 
        MissingDeviceName                   ' Mancante il nome del dispositivo di comunicazione
        ProgramNotChanged                   ' Il programma inviato è uguale a quello precendete già letto
        TooMuchSpecialDays                  ' Numero maggiore di festività impostate
        TooMuchBands                        ' Numero maggiore di fasce configurate
        InvalidDate                         ' La data non è corretta
        InvalidBand                         ' Gli orari delle bande sono errati
        InvalidSpecialDays                  ' Formato festività non corretto
        WrongSource                         ' La sorgente indicata per il tag non va bene
        NoTagSelected                       ' Nessun tag è stato selezionato
        NoLoginSelected                     ' Nessun utente selezionato
        NoDeviceSelected                    ' Nessun dispositivo selezionato
        NoPageSelected                      ' Nessuna pagina è stata selezionata
        NoChannelSelected                   ' Nessun canale di comunicazione è stato selezionato
        TagAlreadyAdded                     ' Il Tag è già inserito nella pagina
        TagAlreadyExists                    ' Esiste un tag con lo stesso nome già configurato
        TagNameMissing                      ' Mancante il nome della variabile 
        ConfigurationFileCorrupts           ' Il file di configurazione del sistema è corrotto
        SecurityFileCorrupts                ' Il file delle logins è corrotto o da poter creare
        SystemAlreadyExists                 ' Esiste già un sistema con lo stesso nome
        NotResolveServer                    ' Impossibile localizzare il server di IO
        CannotRunServer                     ' Impossibile avviare il Server
        SystemCorrupts                      ' Sytem configuration files corrupts
        SystemNotExists                     ' Il sistema selezionato non esiste
        PageAlreadyExists                   ' La pagina esiste già con lo stesso nomes
        LoginAlreadyExists                  ' La login esiste già con lo stesso nomes
        SecurityFileCreated                 ' File di sicurezza creato
        InvalidWriteData                    ' Dati da scrivere non validi
        SecurityFileNotCreated              ' Impossibile creare il file di sicurezza
        AuthorizationCodeCreated            ' E' stato creato il codice di autorizzazione per utilizzo calvorix
        AuthorizationCodeNotCreated         ' Impossibile generare il codice di autorizzazione
        UserUnknown                         ' Nessun utente con questo nome o password trovato
        UserUnhautorized                    ' Utente senza autorizzazioni
        InvalidTemplate                     ' Il template selezionato non risulta un file valido
        ServerNotConnected                  ' Non si è connessi con il server
        NotOpenServerNotConnected           ' Non si è connessi con il server impossibile aprire un sistema senza server
        InvalidTagLimits                    ' I limiti del tag inseriti non risultano essere corretti
        InvalidTagFormula                   ' La formula per il tag non risulta valida
        AlarmServerPathNotFound             ' Il path non è stato trovato
        IOServerPathNotFound                ' Il path non è stato trovato
        DataServerPathNotFound              ' Il path non è stato trovato
        BadServerNetPassword                ' Password non autorizzata per la connessione con il server
    End Enum

    ''' <summary>
    ''' Visualizza il MsgBox dell'eccezzione verificatasi.
    ''' </summary>
    ''' <param name="e">Eccezzione verificatasi.</param>
    Public Overloads Shared Sub ShowMessageDialog(ByVal e As Exception)
        ' e must not be Nothing, since Source and Message are read from it. The text is
        ' "Eccezione:" followed directly by Source, a CR LF, then Message. Only OK is offered, so
        ' the result is not returned.
        MessageBox.Show("Eccezione:" + e.Source.ToString + vbCrLf + e.Message, "Eccezione", _
        MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
    End Sub

    ''' <summary>
    ''' Visualizza i messaggi di informazione previsti, con il proprietario specificato nel parametro Owner..
    ''' </summary>
    ''' <param name="owner">Proprietario della form che richiede la visualizzazione.</param>
    ''' <param name="message">MessageBox di cui è necessaria la visualizzazione.</param>
    Public Overloads Shared Sub ShowMessageDialog(ByRef owner As IWin32Window, ByVal message As MessageNames)

        ' Defaults for every case: a single OK button and the Error icon. Cases that set only msg
        ' keep the Error icon.
        Dim msg As String = "" 'Questi tre parametri costituiscono il MessageBox
        Dim caption As String = ""
        Dim buttons As MessageBoxButtons = MessageBoxButtons.OK
        Dim icon As MessageBoxIcon = MessageBoxIcon.Error

        ' The caption is the same for every message; only the text and the icon vary.
        caption = "CalvoRix.NET"

        ' There is no Case Else, so a value outside MessageNames leaves msg empty and the box
        ' still appears.
        Select Case message
            Case Messages.MessageNames.TagsGroupAlreadyExists
                icon = MessageBoxIcon.Exclamation
                msg = "Il gruppo già esiste cambiare il nome."
            Case Messages.MessageNames.TagsGroupNameWrong
                icon = MessageBoxIcon.Exclamation
                msg = "Il nome di un gruppo di tags non può contenere i caratteri punto o spazio."
            ' Chr(13) & Chr(10) is a CR LF line break, the same as vbCrLf above. License.MaxTags
            ' is read while the text is built, so the limit shown is the one in effect at that
            ' moment.
            Case Messages.MessageNames.MaxTagsReached
                icon = MessageBoxIcon.Exclamation
                msg = "Questo sistema possiede un numero di punti superiori a quelli previsti dalla licenza in possesso." & Chr(13) & Chr(10) & _
                "Il numero massimo consetito di punti risulta:" & License.MaxTags & Chr(13) & Chr(10) & _
                "Eliminare i tags superflui e riprovare."
            Case Messages.MessageNames.BadLicense
                icon = MessageBoxIcon.Exclamation
                msg = "Il numero seriale non è corretto." & Chr(13) & Chr(10) & _
                "Il programma non è stato pertanto registrato per l'utilizzo."
            Case Messages.MessageNames.InvalidCompensatorParameters
                icon = MessageBoxIcon.Exclamation
                msg = "I parametri del compensatore inseriti non risultano essere corretti." & Chr(13) & Chr(10) & _
                "Modificare i parametri e riprovare nuovamente."
            Case Messages.MessageNames.InvalidPIDParameters
                icon = MessageBoxIcon.Exclamation
                msg = "I parametri del regolatore inseriti non risultano essere corretti." & Chr(13) & Chr(10) & _
                "Modificare i parametri e riprovare nuovamente."
            Case Messages.MessageNames.BadServerNetPassword
                icon = MessageBoxIcon.Error
                msg = "Questo client non è autorizzato a connettersi con il server." & Chr(13) & Chr(10) & _
                "Contattare l'amministratore di rete per ricevere le credenziali di connessione a CalvoRix.NET Server."
            Case Messages.MessageNames.InvalidRegOnOffParameters
                icon = MessageBoxIcon.Exclamation
                msg = "I parametri del regolatore On Off inseriti non risultano essere corretti." & Chr(13) & Chr(10) & _
                "Modificare i parametri e riprovare nuovamente."
            ' The four Remote results belong to a dial-up connection. Only a successful connection
            ' uses the Information icon; busy, timeout and no dial tone use Error.
            Case Messages.MessageNames.RemoteConnected
                icon = MessageBoxIcon.Information
                msg = "Connessione remota avvenuta."
            Case Messages.MessageNames.RemoteBusy
                icon = MessageBoxIcon.Error
                msg = "Linea occupata. Riprovare più tardi."
            Case Messages.MessageNames.RemoteTimeout
                icon = MessageBoxIcon.Error
                msg = "Impossibile effettuare la connessione."
            Case Messages.MessageNames.RemoteNoDialTone
                icon = MessageBoxIcon.Error
                msg = "Assenza della linea telefonica."
            Case Messages.MessageNames.AccessToDataServerNotPermitted
                icon = MessageBoxIcon.Information
                msg = "L'accesso alla macchina del Server Dati non è permesso." & Chr(13) & Chr(10) & _
                "Richiedere l'intervento dell'amministratore di tale macchina in modo da ottenere " & Chr(13) & Chr(10) & _
                     "le autorizzazioni necessarie."
            ' The reset outcome pair differs only in text and icon: Information on success, Error
            ' on failure.
            Case Messages.MessageNames.OKResetAlarms
                icon = MessageBoxIcon.Information
                msg = "Reset degli allarmi di sistema avvenuto correttamente."
            Case Messages.MessageNames.FailedResetAlarms
                icon = MessageBoxIcon.Error
                msg = "Reset degli allarmi non effettuato in modo corretto."
            ' This case only reports that the open system was closed; no closing is done here. The
            ' extra CR LF before item 1 leaves a blank line between the intro and the numbered
            ' causes.
            Case Messages.MessageNames.ServerDisconnected
                icon = MessageBoxIcon.Warning
                msg = "Il Server di IO si è disconnesso, ed il sistema aperto è stato automaticamente chiuso." & Chr(13) & Chr(10) & _
                      "Le possibili cause della chiusura del Server di IO possono essere:" & Chr(13) & Chr(10) & _
                      Chr(13) & Chr(10) & "1) La macchina su cui il Server di IO era eseguito è stata spenta." & Chr(13) & Chr(10) & _
                      "2) E' stata chiusa la sessione del Server di IO sulla macchina preposta." & Chr(13) & Chr(10) & _
                      "3) Problemi sulla rete di comunicazione."
            ' The three path-not-found cases use Warning and send the operator to the client
            ' configuration. The Data Server case also lists machine power and sharing rights as
            ' causes.
            Case Messages.MessageNames.AlarmServerPathNotFound
                icon = MessageBoxIcon.Warning
                msg = "Il percorso del server Allarmi configurato è errato." & Chr(13) & Chr(10) & _
                      "Aprire la configurazione del client ed impostare un percorso corretto." & Chr(13) & Chr(10) & _
                      "Se il problema persiste controllare la condivisione del percorso in rete."
            Case Messages.MessageNames.IOServerPathNotFound
                icon = MessageBoxIcon.Warning
                msg = "Il percorso del server I/O configurato è errato." & Chr(13) & Chr(10) & _
                      "Aprire la configurazione del client ed impostare un percorso corretto." & Chr(13) & Chr(10) & _
                      "Se il problema persiste controllare la condivisione del percorso in rete."
            Case Messages.MessageNames.DataServerPathNotFound
                icon = MessageBoxIcon.Warning
                msg = "Impossibile localizzare il percorso del Server Dati. Le possibile cause potrebbero essere le seguenti:" & Chr(13) & Chr(10) & _
                    "1) La macchina preposta potrebbe non essere connessa o potrebbe essere spenta." & Chr(13) & Chr(10) & _
                    "2) Non si è configurata l'impostazione del client, aprire la configurazione lato client ed impostare un percorso valido." & Chr(13) & Chr(10) & _
                    "3) L'amministratore del Data Server non ha dato le autorizzazioni di condivisione necessarie."
            Case Messages.MessageNames.CannotRunAllarmServer
                icon = MessageBoxIcon.Warning
                msg = "Impossibile avviare il server di allarmi." & Chr(13) & Chr(10) & _
                        "Senza il server di allarmi non sarà possibile effettuare il controllo degli allarmi dei sistemi" & Chr(13) & Chr(10) & _
                        "collegati e lo scheduling delle operazioni da effettuarsi sui sistemi configurati." & Chr(13) & Chr(10) & _
                        "Risolvere il problema e riavviare il server."
            Case Messages.MessageNames.NoDeviceExists
                icon = MessageBoxIcon.Warning
                msg = "Nessun dispositivo di comunicazione è stato configurato pertanto non è" & Chr(13) & Chr(10) & _
                    "possibile inserire canali." & Chr(13) & Chr(10) & _
                    "Inserire un dispositivo di comunicazione e riprovare."
            ' The text gives the required order: delete the channels first, then the communication
            ' device.
            Case Messages.MessageNames.ChannelStillExists
                icon = MessageBoxIcon.Error
                msg = "Esistono ancora dei canali configurati su tale dispositivo di comunicazione." & Chr(13) & Chr(10) & _
                  "Eliminare prima i canali configurati e poi procedere con l'eliminazione di questo dispositivo."
            Case Messages.MessageNames.MaxChannelsReach
                icon = MessageBoxIcon.Error
                msg = "Massimo numero di canali raggiunto." & Chr(13) & Chr(10) & _
                    "Non è possibile inserire altri canali."
            ' Information only. The text says the changes take effect after the server is
            ' restarted on its own machine; no restart happens here.
            Case Messages.MessageNames.RestartServer
                icon = MessageBoxIcon.Information
                msg = "Per rendere operative le modifche è necessario riavviare il server di I/O sulla " & Chr(13) & Chr(10) & _
                "macchina preposta allo scopo."
            Case Messages.MessageNames.RestartAlarmServer
                icon = MessageBoxIcon.Information
                msg = "Per rendere operative le modifche è necessario riavviare il server Allarmi sulla " & Chr(13) & Chr(10) & _
                "macchina preposta allo scopo."
            ' Both count limits use Warning and ask for the values to be corrected before the next
            ' write to the device.
            Case Messages.MessageNames.TooMuchSpecialDays
                icon = MessageBoxIcon.Warning
                msg = "I giorni speciali sono in numero maggiore di quelli previsti dal programma." & Chr(13) & Chr(10) & _
                "Modificare i valori dei giorni speciali ed effettuare una scrittura."
            ' The text states the rule that at least one developer login must always remain.
            Case Messages.MessageNames.CannotDeleteDeveloperLogin
                icon = MessageBoxIcon.Exclamation
                msg = "Deve esistere almeno una login di sviluppatore di configurazioni." & Chr(13) & Chr(10) & _
                "Impossibile eliminare la login."
            Case Messages.MessageNames.TooMuchBands
                icon = MessageBoxIcon.Warning
                msg = "Le bande programmate sono in numero maggiore di quelle previste dal programma." & Chr(13) & Chr(10) & _
                "Modificare queste fasce ed effettuare una scrittura."
            Case Messages.MessageNames.COMBusy
                icon = MessageBoxIcon.Error
                msg = "La porta di comunicazione selezionata per il dispositivo è già configurata per un altro dispositivo." & Chr(13) & Chr(10) & _
                "Modificare l'impostazione e riprovare."
            ' The text tells the operator that nothing will be sent. Skipping the send is up to
            ' the caller.
            Case Messages.MessageNames.ProgramNotChanged
                icon = MessageBoxIcon.Warning
                msg = "I dati del programma che si vogliono inviare risultano gli stessi di quelli letti." & Chr(13) & Chr(10) & _
                "I dati non saranno pertanto inviati verso il dispositivo."
            ' From here most cases set only msg, so they show the default Error icon.
            Case Messages.MessageNames.MissingSystemName
                msg = "Deve essere assegnato un nome al sistema."
            Case Messages.MessageNames.MissingPageName
                msg = "Deve essere assegnato un nome alla pagina."
            Case Messages.MessageNames.MissingTagName
                msg = "Deve essere assegnato un nome al Tag."
            Case Messages.MessageNames.MissingDeviceName
                msg = "Deve essere assegnato un nome al dispositivo di comunicazione."
            Case Messages.MessageNames.InvalidOnOffProgram
                msg = "I dati appena letti sono corrotti o non compatibili con il programma ON OFF."
            ' The double CR LF before the last sentence leaves a blank line above the pointer to
            ' the events bar.
            Case Messages.MessageNames.CannotOpenSystem
                icon = MessageBoxIcon.Warning
                msg = "Impossibile accedere al sistema, sono fallite le inizializzioni delle porte di comunicazione sul Server di I/O." & Chr(13) & Chr(10) & _
                "Le possibili cause possono essere dovute a:" & Chr(13) & Chr(10) & _
                "1) Tentativo di connessione via modem interrotta per volontà dell'utente o per problemi alla linea." & Chr(13) & Chr(10) & _
                "2) Le porte di comunicazione preposte al colloquio con i dispositivi di campo risultano già impegnate da altre applicazioni." & Chr(13) & Chr(10) & _
                Chr(13) & Chr(10) & "Per maggiori dettagli consultare la barra degli eventi."
            Case Messages.MessageNames.InvalidDate
                msg = "La data inserita non risulta essere corretta."
            ' The text gives the band rule: each Start time must come before its Stop time.
            Case Messages.MessageNames.InvalidBand
                msg = "I dati della fascia oraria non sono corretti." & Chr(13) & Chr(10) & _
                      "Controllare che gli orari di Start siano precedenti a quelli di Stop."
            Case Messages.MessageNames.InvalidSpecialDays
                msg = "I giorni delle festività o delle ferie non sono corretti."
            Case Messages.MessageNames.TagNameMissing
                msg = "Nessun nome è stato associato al Tag."
            Case Messages.MessageNames.InvalidTagFormula
                msg = "La formula inserita non è valida."
            Case Messages.MessageNames.InvalidTagLimits
                msg = "I limiti inseriti sono errati."
            ' Two causes are listed: a start address above the end address, or more bytes than the
            ' tag type allows.
            Case Messages.MessageNames.WrongSource
                msg = "La sorgente dati non è valida." & Chr(13) & Chr(10) & _
                        "L'indirizzo di partenza della lettura potrebbe essere più grande dell'indirizzo di arrivo." & Chr(13) & Chr(10) & _
                        "Il numero di bytes totali configurati potrebbero essere maggiori di quelli ammessi per il tipo di Tag."
            Case Messages.MessageNames.NoPageSelected
                msg = "Nessuna pagina è stata selezionata."
            Case Messages.MessageNames.NoTagSelected
                msg = "Nessun Tag è stato selezionato."
            Case Messages.MessageNames.NoLoginSelected
                msg = "Nessuna login è stata selezionata."
            Case Messages.MessageNames.NoDeviceSelected
                msg = "Nessun dispositivo di comunicazione selezionato."
            Case Messages.MessageNames.NoChannelSelected
                msg = "Nessun canale è stato selezionato."
            ' TagAlreadyAdded means the tag is already placed on the page. TagAlreadyExists below
            ' means another tag already has the same name.
            Case Messages.MessageNames.TagAlreadyAdded
                msg = "Il tag è già stato associato."
            Case Messages.MessageNames.TagAlreadyExists
                msg = "Un tag con lo stesso nome già esiste." & Chr(13) & Chr(10) & _
                "Cambiare il nome al Tag."
            Case Messages.MessageNames.DeviceAlreadyExists
                msg = "Un dispositivo di comunicazione con lo stesso nome è già stato associato." & Chr(13) & Chr(10) & _
                "Cambiare il nome al dispositivo."
            Case Messages.MessageNames.ConfigurationFileCorrupts
                msg = "Il file di configurazione è corrotto."
            Case Messages.MessageNames.SystemAlreadyExists
                icon = MessageBoxIcon.Warning
                icon = MessageBoxIcon.Warning
                msg = "Un sistema con lo stesso nome già esiste."
            Case Messages.MessageNames.SystemCorrupts
                msg = "Il file di configurazione del sistema è corrotto."
            Case Messages.MessageNames.SystemNotExists
                msg = "Il sistema selezionato non esiste."
            Case Messages.MessageNames.PageAlreadyExists
                icon = MessageBoxIcon.Warning
                msg = "Una pagina con lo stesso nome già esiste."
            Case Messages.MessageNames.LoginAlreadyExists
                icon = MessageBoxIcon.Warning
                msg = "Una utente con lo stesso nome già esiste."
            ' The text states that access is refused when no login list exists.
            Case Messages.MessageNames.SecurityFileCorrupts
                msg = "Non esiste un elenco di Logins configurato." & Chr(13) & Chr(10) & _
                "L'accesso all'applicazione non è autorizzato."
            Case Messages.MessageNames.SecurityFileCreated
                icon = MessageBoxIcon.Information
                msg = "Il file di Sicurezza creato correttamente."
            Case Messages.MessageNames.SecurityFileNotCreated
                msg = "Impossibile creare il file di sicurezza." & Chr(13) & Chr(10) & _
                "Impossibile accedere al Server Dati."
            ' License.MaxClients and License.MaxTags are both read while the text is built, so the
            ' figures match the license at display time.
            Case Messages.MessageNames.AuthorizationCodeCreated
                icon = MessageBoxIcon.Information
                msg = "Codici di autorizzazione creati per l'utilizzo del pacchetto CalvoRix.NET." & Chr(13) & Chr(10) & _
                    "HMI Clients: " & License.MaxClients & " Punti: " & License.MaxTags
            Case Messages.MessageNames.AuthorizationCodeNotCreated
                msg = "Impossibile generare i codici di autorizzazione per l'utilizzo del pacchetto." & Chr(13) & Chr(10) & _
                "Impossibile accedere al Server Dati."
            Case Messages.MessageNames.UserUnhautorized
                msg = "Non si ha l'autorizzazione per espletare l'operazione." & Chr(13) & Chr(10) & _
                "Richiedere l'intervento di un utente autorizzato."
            Case Messages.MessageNames.UserUnknown
                msg = "Nessun utente con questo nome o password risulta registrato." & Chr(13) & Chr(10) & _
                "Inserire un nome utente ed una password valida e riprovare."
            Case Messages.MessageNames.InvalidTemplate
                msg = "Il Template selezionato non risulta un file valido."
            Case Messages.MessageNames.InvalidWriteData
                msg = "I dati inseriti da scrivere non risultano essere corretti." & Chr(13) & Chr(10) & _
                "Nessuna scrittura sarà dunque eseguita."
            Case Messages.MessageNames.NotResolveServer
                icon = MessageBoxIcon.Warning
                msg = "Impossibile trovare il server di I/O." & Chr(13) & Chr(10) & _
                "Modificare la configurazione di localizzazione del server o controllare che il server sia" & Chr(13) & Chr(10) & _
                "effettivamente avviato sulla macchina prevista a tale scopo."
            Case Messages.MessageNames.CannotRunServer
                icon = MessageBoxIcon.Warning
                msg = "Impossibile avviare il server sulla macchina prevista a tale scopo."
            Case Messages.MessageNames.ServerNotConnected
                icon = MessageBoxIcon.Warning
                msg = "Non si è connessi con l'I/O Server, impossibile effettuare modifiche."
            Case Messages.MessageNames.NotOpenServerNotConnected
                icon = MessageBoxIcon.Warning
                msg = "Non si è connessi con l'I/O Server, non è pertanto possibile aprire un sistema."
            Case Messages.MessageNames.CannotDeleteAdministrator
                icon = MessageBoxIcon.Warning
                msg = "Non si può cancellare la login amministratore."
            Case Messages.MessageNames.CannotDeleteDefaultLogin
                icon = MessageBoxIcon.Warning
                msg = "Non si può cancellare la login di default."
            Case Messages.MessageNames.UnauthorizedLicense
                icon = MessageBoxIcon.Error
                msg = "Non si è autorizzati all'utilizzo di questa licenza software."
        End Select


        ' owner is passed straight to MessageBox.Show. The DialogResult is dropped because OK is
        ' the only button.
        MessageBox.Show(owner, msg, caption, buttons, icon) 'Visualizza il MessageBox

    End Sub
End Class
End Namespace
