' Maps enum members to fixed integers and fixed Italian texts. Timing only nests two enums whose
' members carry explicit Integer values, so no code runs there. StringResources pairs each of its
' two enums with a Shared function that walks a Select Case on the member and returns that
' member's text, falling back to an empty string when no Case matches. Two more Shared functions
' take a plain Integer login level and return a level label and a description of who may log in,
' so both must cover the same levels. No member holds state, so each result depends only on the
' argument and the calls need no order.
Namespace Common.Resources

''' <summary>
''' Holds only the two enums below.
''' </summary>
Public Class Timing

    ''' <summary>
    ''' Every member has an explicit value, so adding or reordering members leaves the others
    ''' unchanged; CInt(Constants.TCPIPBuffer) is 5000.
    ''' </summary>
    Public Enum Constants
        ''' <summary>
        ''' Both members convert to Integer, the default base type of an enum, so
        ''' CInt(Constants.CryptoSeed) is 55. Nothing in this file links CryptoSeed to TCPIPBuffer
        ''' beyond sharing the enum.
        ''' </summary>
        TCPIPBuffer = 5000
        CryptoSeed = 55
    End Enum

    ''' <summary>
    ''' Same rule here: CInt(TimeConstant.ReceiveTCPIPTimeout) is 10, twice SendTCPIPTimeout.
    ''' Changing a value changes it for every user of this enum.
    ''' </summary>
    Public Enum TimeConstant
        ''' <summary>
        ''' The enum records bare integers with no unit attached, so the code that reads a member
        ''' fixes its unit. The values run from 5 to 1500 and all fit the default Integer base type.
        ''' </summary>
        ServerDevicePollingDelay = 15
        ''' <summary>
        ''' This member and ReceiveTCPIPTimeout both equal 10, so the two compare equal:
        ''' TimeConstant.ServerRouterThreadPollingDelay = TimeConstant.ReceiveTCPIPTimeout is True.
        ''' A value of 10 turned back into TimeConstant can't say which was meant, ToString on it
        ''' may give either name, and in a Select Case listing both, the second Case never matches.
        ''' </summary>
        ServerRouterThreadPollingDelay = 10
        ClientMissionThreadPollingDelay = 20
        SendTCPIPTimeout = 5
        ReceiveTCPIPTimeout = 10
        AliveTimeMissionOnIOServer = 1500
    End Enum

End Class

''' <summary>
''' Fixed Italian texts for the whole system, looked up by enum member. There is no language switch.
''' </summary>
Public Class StringResources
    ''' <summary>
    ''' Members have no explicit values, so they are numbered from 0 in declaration order. Inserting
    ''' one in the middle shifts every later member, which matters for any value stored or sent as a
    ''' number.
    ''' </summary>
    Public Enum StringEvents
        ''' <summary>
        ''' Values run from 0 for OPCCannotConnectServer to 38 for Modify, 39 members in all;
        ''' ResetAlarm is 4 and Login is 34. Inserting a member above ResetAlarm would make a stored
        ''' 4 name a different event, while appending after Modify keeps every existing number.
        ''' </summary>
        OPCCannotConnectServer
        OPCDisconnectServer
        OPCConnectServer
        OPCCannotDisconnectServer
        ResetAlarm
        DeviceBusy
        DeviceConnectingProgress
        RemoteBusy
        RemoteNoDialTone
        RemoteNoCarrier
        RemoteConnectImpossibleBreak
        RemoteBadInitialized
        RemoteConnecting
        RemoteConnectOK
        RemoteConnectFailed
        NoRemoteAddress
        RemoteDisconnect
        RemoteConnectBreak
        ServerStartup
        FailedCommunicationError
        TimeoutCommunicationError
        SimulateCommunicationError
        UnknowCommunicationError
        CommunicationErrorReEnter
        CRCCommunicationError
        AccessCommunicationError
        ClientConnected
        ClientDisconnected
        BadClientDisconnected
        ServerAllarmConnected
        ServerAllarmDisconnected
        ClientStartup
        ConnectToServer
        DisconnectToServer
        Login
        Logout
        ''' <summary>
        ''' StringEvents.OpenSystem is 36, while StringNames.OpenSystem is 19, and the two give
        ''' different texts. Converting between the enums goes by number, not name:
        ''' CType(StringEvents.OpenSystem, StringNames) is 36 in StringNames, which is IOConnecting,
        ''' so StringName returns "Connessione in corso..." rather than "Apri un sistema".
        ''' </summary>
        OpenSystem
        CloseSystem
        Modify
    End Enum

    ''' <summary>
    ''' Every StringEvents member has its own case.
    ''' </summary>
    Public Shared Function StringEvent(ByVal index As StringEvents) As String
        ' The Cases follow a different order from the enum. This changes nothing, because each
        ' Case tests a single value and the first match returns at once. A member added to
        ' StringEvents without a Case of its own falls through to Case Else.
        Select Case index
            ' The four OPC texts end with a space, which keeps them apart from any text appended
            ' after them.
            Case StringEvents.OPCCannotConnectServer
                Return "Impossibile connettersi al server OPC "
            Case StringEvents.OPCConnectServer
                Return "Connessione avvenuta con server OPC "
            Case StringEvents.OPCDisconnectServer
                Return "Disconnessione dal server OPC "
            Case StringEvents.OPCCannotDisconnectServer
                Return "Impossibile disconnettere il server OPC "
            Case StringEvents.ResetAlarm
                Return "Reset Allarme"
            ' This text and the next four are whole sentences that end in a full stop, so each
            ' reads complete without anything appended.
            Case StringEvents.RemoteConnectImpossibleBreak
                Return "Impossibile riagganciare la linea telefonica."
            Case StringEvents.RemoteNoDialTone
                Return "Assenza della linea telefonica."
            Case StringEvents.RemoteBadInitialized
                Return "Il modem non è stato inizializzato correttamente."
            Case StringEvents.DeviceBusy
                Return "Il dispositivo di comunicazione con il campo è già impegnato da un'altra applicazione."
            Case StringEvents.DeviceConnectingProgress
                Return "Il canale di comunicazione è già impegnato da una altra comunicazione remota."
            ' These texts end in a colon with no trailing space.
            Case StringEvents.RemoteBusy
                Return "Numero occupato:"
            Case StringEvents.RemoteConnectFailed
                ' RemoteConnectFailed and RemoteNoCarrier share the opening clause up to the first
                ' comma. Their texts differ only in the reason that follows, and both end in
                ' "Numero:".
                Return "Tentativo di connessione remota fallita, il modem remoto non risponde. Numero:"
            Case StringEvents.RemoteNoCarrier
                Return "Tentativo di connessione remota fallita, il modem non riesce ad agganciare la portante. Numero:"
            Case StringEvents.RemoteConnecting
                Return "Connessione remota in corso verso il numero:"
            Case StringEvents.RemoteConnectOK
                Return "Connessione remota avvenuta al numero:"
            Case StringEvents.RemoteConnectBreak
                Return "Connessione interrotta con il numero:"
            ' NoRemoteAddress sits among the colon-ended texts but ends with a full stop instead.
            Case StringEvents.NoRemoteAddress
                Return "Non è stato programmato nessun numero telefonico."
            Case StringEvents.RemoteDisconnect
                Return "Connessione remota interrotta al numero:"
            Case StringEvents.ClientStartup
                Return "Avviato il client"
            Case StringEvents.ConnectToServer
                Return "Connessione con il server"
            Case StringEvents.DisconnectToServer
                Return "Disconnessione dal server"
            Case StringEvents.ServerStartup
                Return "Avviato il server I/O - Ascolto connessioni...."
            Case StringEvents.ClientConnected
                Return "Connessione di un client"
            Case StringEvents.ClientDisconnected
                Return "Disconnessione di un client"
            Case StringEvents.BadClientDisconnected
                Return "Attacco applicazione client non riconosciuta."
            Case StringEvents.ServerAllarmConnected
                Return "Connessione del Server di Allarmi"
            Case StringEvents.ServerAllarmDisconnected
                Return "Disconnessione del Server di Allarmi"
            Case StringEvents.Login
                Return "Login utente"
            Case StringEvents.Logout
                Return "Logout utente"
            Case StringEvents.OpenSystem
                Return "Aperto il sistema"
            Case StringEvents.CloseSystem
                Return "Chiuso il sistema"
            Case StringEvents.Modify
                Return "Modifica parametro di sistema"
            ' The six field error texts share the prefix "Errore di comunicazione con il campo "
            ' and differ only in the word in brackets. For example, FailedCommunicationError (19)
            ' gives "(Fail)" and TimeoutCommunicationError (20) gives "(Timeout)".
            ' CommunicationErrorReEnter (23) follows a different pattern with a sentence of its
            ' own.
            Case StringEvents.TimeoutCommunicationError
                Return "Errore di comunicazione con il campo (Timeout)"
            Case StringEvents.CRCCommunicationError
                Return "Errore di comunicazione con il campo (CRC)"
            Case StringEvents.FailedCommunicationError
                Return "Errore di comunicazione con il campo (Fail)"
            Case StringEvents.AccessCommunicationError
                Return "Errore di comunicazione con il campo (Protezione)"
            Case StringEvents.UnknowCommunicationError
                Return "Errore di comunicazione con il campo (Sconosciuto)"
            Case StringEvents.SimulateCommunicationError
                Return "Errore di comunicazione con il campo (Simulazione)"
            Case StringEvents.CommunicationErrorReEnter
                Return "Comunicazione ristabilita"
            ' Reached only for an integer outside the enum, since every member has a case above.
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Numbered from 0 in declaration order, like StringEvents, with the same effect when a member
    ''' is inserted.
    ''' </summary>
    Public Enum StringNames
        ''' <summary>
        ''' The enum has 119 members, valued 0 to 118: ProgressingReport is 0, Yes is 54, [True] is
        ''' 56 and RegOnOffTypeSTEP4 is 118. Appending after RegOnOffTypeSTEP4 keeps every earlier
        ''' value, unlike an insertion.
        ''' </summary>
        ProgressingReport
        Report
        PageReport
        SystemReport
        AlarmsReport
        OldValue
        NewValue
        PICCompensatorTag
        EXPCompensatorTag
        CannotDraw
        FormulaTag
        PIDTypeP
        PIDTypePI
        PIDTypePID
        PIDTypePD
        InvalidOperation
        DiskFull
        GiveMeName
        GiveMeNameTitle
        OpenSystem
        DeleteSystem
        CreateCopy
        BeginExporting
        EndExporting
        BeginImporting
        EndImporting
        FileNotFound
        FileAlreadyExists
        ImportSystem
        ExportSystem
        ZipFile
        FeedbackInput
        ResettingAlarmsTitle
        ResettingAlarmsMsg
        OK
        Associate
        IOConnecting
        GSMModemFailed
        GSMModemOK
        Alarm1To0
        Alarm0To1
        SMSAlarmReenter
        SMSAlarmVerified
        SMSAlarmHeader
        AlarmMin
        AlarmMax
        WarningMin
        WarningMax
        AllarmReenter
        WarningReenter
        ReadTimeout
        ReadFailed
        DataReading
        Reading
        Yes
        No
        ''' <summary>
        ''' Bracketed because True, False and ReadOnly are Visual Basic keywords.
        ''' </summary>
        [True]
        [False]
        CorruptsData
        ComunicationError
        BandName
        ServerAllarm
        EventsBackUpSeparator
        EventsBackUpHeader
        EventsDefaultFile
        [ReadOnly]
        ReadAndWrite
        TextForON
        TextForOFF
        NumericTag
        DigitalTag
        PICPIDTag
        EXPPIDTag
        PICRegOnOffTag
        EXPRegOnOffTag
        ClockTag
        OnOffProgramTag
        NumericIcons
        DigitalIcons
        ManualDigitalIcons
        GuestUserName
        AdminUserName
        LastLogout
        LastLogin
        AutoLogout
        DataServer
        ConnectingToServer
        ServerConnected
        ServerDisconnected
        IOServer
        DataServerPath
        IOServerListenPort
        ''' <summary>
        ''' LoginLevel0, LoginLevel1 and LoginLevel2 are 92, 93 and 94, and StringName has no Case
        ''' for them. The level texts come from LoginLevel and LoginLevelAccept, which take an
        ''' Integer level. Passing CInt(StringNames.LoginLevel0) there means level 92, which returns
        ''' "", not the level 0 text.
        ''' </summary>
        LoginLevel0
        LoginLevel1
        LoginLevel2
        Minutes
        Minute
        Infinite
        NoUser
        PageURLNotExists
        IconURLNotExists
        IconsToPlace
        ''' <summary>
        ''' TagsToPlace is 102 and has no Case in StringName, while its neighbour IconsToPlace (101)
        ''' does.
        ''' </summary>
        TagsToPlace
        DataModify
        Writing
        WriteFailed
        WriteOk
        WriteTimeout
        OnOffProgramFull
        OnOffProgramDailyWeekly
        OnOffProgramDaily
        OnOffProgramDailyWithoutManual
        NewHeader
        NewChannel
        DefaultIconTitle
        RegOnOffTypeSTEP1
        RegOnOffTypeSTEP2
        RegOnOffTypeSTEP3
        RegOnOffTypeSTEP4
    End Enum

    ''' <summary>
    ''' Several members share one text. These are both compensator tags, both PID tags, both On Off
    ''' regulator tags, and Alarm0To1, Alarm1To0 and SMSAlarmVerified, so a caller cannot tell them
    ''' apart by text.
    ''' </summary>
    Public Shared Function StringName(ByVal index As StringNames) As String
        ' Of the 119 members, 115 have a Case. As in StringEvent, the order of the Cases has no
        ' effect, and a member added to the enum without a Case returns the Case Else value.
        Select Case index
            Case StringNames.SystemReport
                Return "Report di sistema"
            Case StringNames.Report
                Return "Report"
            Case StringNames.ProgressingReport
                Return "Generazione del Report in corso..."
            Case StringNames.PageReport
                Return "Report del sinottico grafico"
            Case StringNames.AlarmsReport
                Return "Report allarmi del sistema"
            Case StringNames.OldValue
                ' "valore modificato da" and "a" carry no leading or trailing spaces. Placing
                ' values between them needs separators, as in "valore modificato da 3 a 5".
                Return "valore modificato da"
            Case StringNames.NewValue
                Return "a"
            Case StringNames.CannotDraw
                ' vbCrLf splits this into two lines, and the second line starts with a space.
                Return "LA FUNZIONE DI TRASFERIMENTO" & vbCrLf & " NON PUO' ESSERE TRACCIATA I DATI SONO CORROTTI"
            Case StringNames.FormulaTag
                Return "Tag Formula"
            Case StringNames.PICCompensatorTag
                Return "Tag Compensatore"
            Case StringNames.EXPCompensatorTag
                Return "Tag Compensatore"
            Case StringNames.PIDTypeP
                Return "Regolatore P"
            Case StringNames.PIDTypePD
                Return "Regolatore PD"
            Case StringNames.PIDTypePI
                Return "Regolatore PI"
            Case StringNames.PIDTypePID
                Return "Regolatore PID"
            Case StringNames.InvalidOperation
                Return "Operazione non valida."
            Case StringNames.DiskFull
                Return "Il disco di destinazione è pieno."
            Case StringNames.GiveMeName
                Return "Inserire il nuovo nome da assegnare al sistema."
            Case StringNames.GiveMeNameTitle
                Return "Sistema"
            Case StringNames.OpenSystem
                Return "Apri un sistema"
            Case StringNames.DeleteSystem
                Return "Elimina un sistema"
            Case StringNames.CreateCopy
                Return "Creata una copia del file"
            Case StringNames.BeginExporting
                Return "Inizio esportazione sistema...."
            Case StringNames.EndExporting
                Return "Fine del processo di esportazione."
            Case StringNames.BeginImporting
                Return "Inizio importazione sistema...."
            Case StringNames.EndImporting
                Return "Fine del processo di importazione."
            Case StringNames.FileNotFound
                Return "File non trovato"
            Case StringNames.FileAlreadyExists
                Return "Il file già esiste"
            Case StringNames.ImportSystem
                Return "Importa un sistema"
            Case StringNames.ExportSystem
                Return "Esporta un sistema"
            Case StringNames.ZipFile
                Return "File zip"
            Case StringNames.DefaultIconTitle
                Return "Icona"
            Case StringNames.ResettingAlarmsTitle
                Return "Reset Allarmi"
            Case StringNames.ResettingAlarmsMsg
                Return "Procedura di reset di tutti gli allarmi di sistema in corso..."
            Case StringNames.OK
                Return "OK"
            Case StringNames.PICPIDTag
                Return "Tag Regolatore PID"
            Case StringNames.EXPPIDTag
                Return "Tag Regolatore PID"
            Case StringNames.EXPRegOnOffTag
                Return "Tag Regolatore On Off"
            Case StringNames.PICRegOnOffTag
                Return "Tag Regolatore On Off"
            Case StringNames.FeedbackInput
                Return "Ingresso"
            Case StringNames.Associate
                Return "Applica"
            Case StringNames.IOConnecting
                Return "Connessione in corso..."
            Case StringNames.GSMModemFailed
                Return "Impossibile inizializzare il modem GSM."
            Case StringNames.GSMModemOK
                Return "Modem GSM inizializzato in modo corretto."
            Case StringNames.SMSAlarmVerified
                Return "Allarme"
            ' This abbreviated text differs from AllarmReenter's "Allarme rientrato", so the two
            ' members never give the same string.
            Case StringNames.SMSAlarmReenter
                Return "Al.Rientrato"
            Case StringNames.SMSAlarmHeader
                ' Two-line header joined with vbCrLf.
                Return "Demo Impianti" & vbCrLf & "CalvoRix.NET"
            Case StringNames.Alarm0To1
                Return "Allarme"
            Case StringNames.Alarm1To0
                Return "Allarme"
            ' AlarmMax and WarningMax differ only in the final word, "allarme" against "allerta".
            ' AlarmMin and WarningMin differ in the same way.
            Case StringNames.AlarmMax
                Return "Superata soglia massima di allarme"
            Case StringNames.WarningMax
                Return "Superata soglia massima di allerta"
            Case StringNames.AlarmMin
                Return "Si è al di sotto della soglia minima di allarme"
            Case StringNames.WarningMin
                Return "Si è al di sotto della soglia minima di allerta"
            Case StringNames.AllarmReenter
                Return "Allarme rientrato"
            Case StringNames.WarningReenter
                Return "Warning rientrato"
            Case StringNames.ServerAllarm
                Return "Server Allarmi"
            Case StringNames.NewHeader
                Return "Nuovo Header"
            Case StringNames.NewChannel
                Return "Nuovo Canale"
            ' Yes and No give "Si" and "No", while [True] and [False] give "Vero" and "Falso".
            ' They are separate pairs with separate texts.
            Case StringNames.Yes
                Return "Si"
            Case StringNames.No
                Return "No"
            Case StringNames.[True]
                Return "Vero"
            Case StringNames.[False]
                Return "Falso"
            Case StringNames.CorruptsData
                Return "Dati corrotti."
            Case StringNames.ComunicationError
                Return "Errore di comunicazione"
            Case StringNames.OnOffProgramFull
                Return "Completo"
            Case StringNames.OnOffProgramDailyWeekly
                ' Visual Basic strings have no escape sequences, so the backslash is printed as it
                ' stands.
                Return "Giornaliero\Settimanale"
            Case StringNames.OnOffProgramDaily
                Return "Giornaliero"
            Case StringNames.OnOffProgramDailyWithoutManual
                Return "Giornaliero senza Manuale"
            Case StringNames.BandName
                Return "Fascia"
            ' [ReadOnly] (65) and ReadAndWrite (66) return short access codes, "R" and "R/W",
            ' rather than words.
            Case StringNames.[ReadOnly]
                Return "R"
            Case StringNames.ReadAndWrite
                Return "R/W"
            Case StringNames.NumericTag
                Return "Tag Numerico"
            Case StringNames.ClockTag
                Return "Tag Data/Ora"
            Case StringNames.OnOffProgramTag
                Return "Tag Programma On/Off"
            Case StringNames.DigitalTag
                Return "Tag Digitale"
            ' The header ends with a space, so a value appended directly reads "Backup Eventi dal
            ' X". The separator "al" has no spaces, so joining it to the values on either side
            ' needs spaces added around it.
            Case StringNames.EventsBackUpHeader
                Return "Backup Eventi dal "
            Case StringNames.EventsBackUpSeparator
                Return "al"
            Case StringNames.EventsDefaultFile
                Return "Archivio corrente"
            Case StringNames.ManualDigitalIcons
                Return "Interruttori Manovrabili"
            Case StringNames.DigitalIcons
                Return "Indicatori di Stato"
            Case StringNames.NumericIcons
                Return "Indicatori Numerici"
            Case StringNames.IOServer
                Return "Server I/O"
            Case StringNames.DataServer
                Return "Server Dati"
            ' DataServerPath, IOServerListenPort, AutoLogout, LastLogout and LastLogin end in a
            ' colon with no trailing space. Any value shown after them needs its own separator.
            Case StringNames.DataServerPath
                Return "Url:"
            Case StringNames.IOServerListenPort
                Return "Porta:"

            Case StringNames.GuestUserName
                Return "Ospite"
            Case StringNames.AdminUserName
                Return "Amministratore"
            Case StringNames.AutoLogout
                Return "Logout dopo:"
            Case StringNames.LastLogout
                Return "Ultimo Logout:"
            Case StringNames.LastLogin
                Return "Ultimo Login:"
            ' Minutes and Minute are separate members. StringName does no pluralising, so the
            ' caller picks the form to match the count, for example Minute for 1.
            Case StringNames.Minutes
                Return "Minuti"
            Case StringNames.Minute
                Return "Minuto"
            Case StringNames.Infinite
                Return "Infinito"
            Case StringNames.NoUser
                Return "Nessun utente"

            Case StringNames.PageURLNotExists
                Return "Impossibile caricare l'immagine di sfondo."
            Case StringNames.IconURLNotExists
                Return "No Image!"
            Case StringNames.IconsToPlace
                Return "Libreria Icone"

            Case StringNames.ConnectingToServer
                Return "Connessione al server"
            Case StringNames.ServerConnected
                Return "Server Connesso"
            Case StringNames.ServerDisconnected
                Return "Server Disconnesso"

            ' Report.CreateWithIcons uses these two for digital icons without their own texts.
            ' ReportTag has its own "ON" and "OFF" defaults that do not read from here.
            Case StringNames.TextForOFF
                Return "OFF"
            Case StringNames.TextForON
                Return "ON"
            ' DataModify and DataReading are short titles. Writing and Reading are progress
            ' messages that end in four dots.
            Case StringNames.DataModify
                Return "Modifica"
            Case StringNames.DataReading
                Return "Lettura dati"
            Case StringNames.Writing
                Return "Scrittura delle modifiche in corso...."
            Case StringNames.Reading
                Return "Lettura dati in corso...."
            Case StringNames.WriteTimeout
                ' Multi-line messages are joined with vbCrLf, with no line break after the last
                ' line.
                Return "Nessuna risposta dal Server entro il tempo previsto, la scrittura potrebbe essere fallita." & vbCrLf & _
                "Le possibili cause possono essere dovute a:" & vbCrLf & _
                "1) Traffico troppo elevato sulla rete Ethernet TCP/IP." & vbCrLf & _
                "2) Problemi sul server I/O." & vbCrLf & _
                "Attenzione la scrittura dei dati potrebbe essere stata effettuata in modo corretto ma il server non ha notificato tale informazione a questo client."
            ' ReadTimeout repeats WriteTimeout's second to fourth lines but stops after cause 2,
            ' with no closing warning line. Its first line states that the read failed, where
            ' WriteTimeout says the write may have failed.
            Case StringNames.ReadTimeout
                Return "Nessuna risposta dal Server entro il tempo previsto, la lettura è pertanto fallita." & vbCrLf & _
                "Le possibili cause possono essere dovute a:" & vbCrLf & _
                "1) Traffico troppo elevato sulla rete Ethernet TCP/IP." & vbCrLf & _
                "2) Problemi sul server I/O."
            ' ReadFailed and WriteFailed share the same four lines after the first, so a change to
            ' the list of causes in one text has to be repeated in the other.
            Case StringNames.ReadFailed
                Return "La lettura dei dati è fallita." & vbCrLf & _
                "Le possibili cause possono essere dovute a:" & vbCrLf & _
                "1) La rete di campo non è collegata." & vbCrLf & _
                "2) Le impostazioni del dispositivo di comunicazione sono errate." & vbCrLf & _
                "3) Il driver è stato configurato in modo errato."
            Case StringNames.WriteFailed
                Return "La scrittura della modifica è fallita." & vbCrLf & _
                "Le possibili cause possono essere dovute a:" & vbCrLf & _
                "1) La rete di campo non è collegata." & vbCrLf & _
                "2) Le impostazioni del dispositivo di comunicazione sono errate." & vbCrLf & _
                "3) Il driver è stato configurato in modo errato."
            Case StringNames.WriteOk
                Return "La scrittura della modifica è avvenuta in modo corretto."
            ' The STEP members are 115 to 118, and the digit in each text matches the member's
            ' suffix. The text uses "gradino" for 1 step and "gradini" for 2 to 4.
            Case StringNames.RegOnOffTypeSTEP1
                Return "Regolatore On Off a 1 gradino"
            Case StringNames.RegOnOffTypeSTEP2
                Return "Regolatore On Off a 2 gradini"
            Case StringNames.RegOnOffTypeSTEP3
                Return "Regolatore On Off a 3 gradini"
            Case StringNames.RegOnOffTypeSTEP4
                Return "Regolatore On Off a 4 gradini"

            ' Reached by LoginLevel0, LoginLevel1, LoginLevel2 and TagsToPlace, which have no case
            ' of their own, and by any integer outside the enum.
            Case Else
                Return ""

        End Select
    End Function

    ''' <summary>
    ''' A lower level means wider rights: 0 is the process administrator, 1 the process manager, 2
    ''' the process viewer, and -1 sits above 0. Any other level returns "".
    ''' </summary>
    Public Shared Function LoginLevel(ByVal Level As Integer) As String
        ' Each Case is a single Integer, so the order 2, 1, 0, -1 has no effect. A new level needs
        ' a Case here and in LoginLevelAccept. If only one function gets the Case, that function
        ' returns text for the level while the other returns "".
        Select Case Level
            Case 2
                ' The level number is part of the text, as in "(2) ...", while -1 carries none.
                Return "(2) Visore di Processo."
            Case 1
                Return "(1) Gestore di Processo."
            Case 0
                Return "(0) Amministratore di Processo."
            Case -1 'SUPER ADMINISTRATOR
                Return "Sviluppatore delle configurazioni."
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' States who may log in at each level: 2 accepts any user, 1 an administrator or manager, 0
    ''' only the administrator. The levels match LoginLevel, and any other level returns "".
    ''' </summary>
    Public Shared Function LoginLevelAccept(ByVal Level As Integer) As String
        ' Each text is "Login [" plus a group plus "]". For -1, the words in brackets match
        ' LoginLevel(-1) without its final full stop. The levels accepted here are the same four
        ' as in LoginLevel: 2, 1, 0 and -1.
        Select Case Level
            Case 2
                Return "Login [Qualsiasi utente]"
            Case 1
                Return "Login [Amministratore o Gestore di processo]"
            Case 0
                Return "Login [Amministratore]"
            Case -1 'SUPER ADMINISTRATOR
                Return "Login [Sviluppatore delle configurazioni]"
            Case Else
                Return ""
        End Select
    End Function

End Class
End Namespace
