Imports CalvoRix.Common.Threading
Imports CalvoRix.Common.Network
Imports CalvoRix.CNC.DataLogger
Imports CalvoRix.Common
Imports CalvoRix.Client.SystemStructure
Imports System.Threading

Namespace Client.Network

''' <summary>
''' Runs once per polling cycle, taking the missions lock for the whole cycle and the messages lock
''' during response matching. SetMissionsLocker and SetMessagesLocker must be called before
''' OnPolling or Clear.
''' </summary>
Public Class MissionThread
    Inherits PollingThread

    ''' <summary>
    ''' All three timeouts are milliseconds, compared against TotalMilliseconds.
    ''' </summary>
    Private Const TIMEOUTPOLLINGMISSION As Integer = 35000
    Private Const TIMEOUTOPTIMIZEDMISSION As Integer = 33000
    Private Const TIMEOUTMISSION As Integer = 25000

    'Variables utilizzate per il conccurrency del thread.
    Private mBlockOthersMissions As Boolean = False

    'Variabili utilizzate per la condivisione dei dati tra il server ClientEngine e il thread dei missionaries.
    Private mMissionsLocker As ReaderWriterLock
    Private mMissions As Missions


    'Variabili utilizzate dal thread che processa le richieste di lettura del buffer. 
    'Il thread include le richieste pending che sono quelle ottimizzate in cui è stato richiesto il buffer. 
    'Il thread include le richieste di tipo ottimizzate. Tali richieste sono richieste che servono alle richieste di lettura
    'Il thread include una lista dei mission in cui vengono inseriti i mission già processati.
    Private mReadBufferMissions As New Missions
    ''' <summary>
    ''' Original read requests linked to a merged request, waiting for its reply to be copied into
    ''' them.
    ''' </summary>
    Private mPendingReadBufferMissions As New Missions
    ''' <summary>
    ''' Merged requests actually sent to the server. They are not in mMissions, so they expire only
    ''' through TIMEOUTOPTIMIZEDMISSION or the timeout cascade.
    ''' </summary>
    Private mOptimizedReadBufferMissions As New Missions

    'Variabili utilizzate per la condivisione dei dati tra il thread Connected e il thread dei missionaries.
    Private mMessagesLocker As ReaderWriterLock
    Private mMessagesReceived As ListMessages

    Public Sub New(ByVal PollingTimeToAssign As Integer)
        MyBase.New(PollingTimeToAssign)

    End Sub

    Public Sub New()

    End Sub

    Public Overrides Sub OnThread()
        MyBase.OnThread()
    End Sub

    Public Sub SetMissionsLocker(ByVal Missions As Missions, ByVal Locker As ReaderWriterLock)
        mMissionsLocker = Locker
        mMissions = Missions
    End Sub

    Public Sub SetMessagesLocker(ByVal Messages As ListMessages, ByVal Locker As ReaderWriterLock)
        mMessagesLocker = Locker
        mMessagesReceived = Messages
    End Sub

    ''' <summary>
    ''' Takes only the missions lock. Received messages are left untouched.
    ''' </summary>
    Public Sub Clear()
        'Questa procedura può essere utilizzata per sgombrare i dati. 
        'Si potrebbe utilizzare nel caso il CLIENT si iconnette di nuovo al server.
        'Questa procedura può essere utilizzata nel caso in cui un errore ha pressuposto un blocco delle richieste
        'All'interno della coda delle missions. 
        mMissionsLocker.AcquireWriterLock(-1)
        mBlockOthersMissions = False
        mMissions.Clear()
        mReadBufferMissions.Clear()         'Lui resta internamente 
        mPendingReadBufferMissions.Clear()  'Lui resta internamente 
        mOptimizedReadBufferMissions.Clear() 'Lui resta internamente 
        mMissionsLocker.ReleaseWriterLock()
    End Sub

    Public Overrides Sub OnPolling()
        '===================================================================================================='
        '                                   OPERAZIONE DI INIZIALIZZAZIONE'
        '===================================================================================================='

        'In questa operazione si effettuano le operazioni maggiormente temporanee.
        'In pratica si fa uan sorta di Garbage delle richiest che sono in timeout
        Dim Garbage As New ArrayList
        Dim i As Integer

        'Si svuota la lista dei buffer da leggere e si blocca l'accesso alle missions.
        mReadBufferMissions.Clear()
        mMissionsLocker.AcquireWriterLock(-1)
        Try

        '========================================================================================='
        '  OPERAZIONE DI ELIMINAZIONE DELLE MISSION CHE SONO IN TIMEOUT E OPERAZIONE DI REFRESH  '
        '========================================================================================='

        'Inzialmente si effettua l'operazione di pulizia delle missions che sono resposnte da troppi secondi
        'si effettua anche l'operazione di refresh per quelle missions che non sonon state rinfrescate dopo 
        'la lettura della loro tag - source
        Dim Mission As ClientMission
        For Each Mission In mMissions
            'Operazione di refresh
            If Mission.Responsed Then
                'La seguente azione si effettua per evitare che il buffer letto non sia vecchio.
                'Quando il server abilita un nuovo blocco ha bisogno di tempo per effettuare le letture obbligate 
                'dal blocco.
                'Perciò per evitare che durante questo tempo il client veda un buffer oretto vecchio i secondi che
                'vengono considerati tras due refresh devono essere piu alti delle pulse delle source delle tags
                Dim Tag As Tag = CType(Mission.Tag, Tag)
                ' The value is in milliseconds. For example, UpdateEvery 1000 and a Header of 200
                ' trigger a refresh once more than 1400 ms have passed since TimeOfResponse.
                Dim TimeInSeconds As Double = Now.Subtract(Mission.TimeOfResponse).TotalMilliseconds
                If TimeInSeconds > (Tag.UpdateEvery + Tag.Source.Header * 2) Then
                    ' Clearing Requested keeps the refresh out of response matching until the
                    ' mission is sent again.
                    Mission.ToUpdate = True
                    Mission.Requested = False
                End If
            End If

            'Operazione di timeout

            'Come time request si prende quella della mission RequestTime e non quella della Tag
            'Perchè si vuole salvaguardare che non c'è traffico all'interno del bus 
            'Possono capitare delle situazioni in cui una tag non è rinfrescata 
            'Perchè il client non fa nessuna richiesta (per esempio perchè il client non ha mai fatte Polling delle tag)
            Dim Difference As Integer = CInt(Now.Subtract(Mission.RequestTime).TotalMilliseconds)
            ' Polling missions are never removed here. They are only flagged, and the read-mission
            ' pass at the end of the cycle turns them into invalid answers.
            If Mission.Polling Then
                If Mission.Requested And Not Mission.Responsed Then
                    'Verifica che la richiesta se non è andata buon fine allora si passa al time out
                    If Difference > TIMEOUTPOLLINGMISSION Then
                        Mission.TimedOut = True
                        Mission.Invalid = True
                        Mission.TimeOfResponse = Now
                    End If
                End If
            Else
                ' Any non-polling mission, answered or not, is removed once 25000 ms have passed
                ' since RequestTime. Timing out also lifts the send block.
                If Difference > TIMEOUTMISSION Then
                    Mission.ToGarbage = True
                    mBlockOthersMissions = False
                    If Not Mission.Responsed OrElse Mission.Invalid Then
                        Mission.InvokeTimeOutCallBack()
                        Mission.Invalid = True
                        Mission.UpdateData = True
                        Mission.TimeOfResponse = Now
                    End If
                End If
            End If

            ' Removal is deferred so mMissions is not changed while this For Each enumerates it.
            If Mission.ToGarbage Then Garbage.Add(Mission)
        Next

        '=======================================================================================
        '   OPERAZIONE DI CANCELLAZIONE DELLE MISSIONS PRESENTI NELLA LISTA DI GARBAGE
        '=======================================================================================
        For Each Mission In Garbage
            mMissions.Remove(Mission)
        Next

        '===================================================================================================='
        '                                   OPERAZIONE DI ESECUZIONE'
        '===================================================================================================='

        '=======================================================================================
        '   OPERAZIONE DI PROCESSING ,PREPARAZIONE E INVIO DELLE MISSIONS AI MISSIONARIES
        '=======================================================================================
        For Each Mission In mMissions
            ' Once a special or write mission sets the block, every later mission in this pass is
            ' skipped. The block stays set until a matching response or a non-polling timeout
            ' clears it.
            If Mission.ToUpdate And Not mBlockOthersMissions Then
                'Il seguente codice serve per l'inizializzazione della richiesta della mission 
                'Per ora non ci sono conccurency issue perchè su principio il thread di Mission viene eseguito prima 
                'del TagUpdate
                Select Case TypeName(Mission)
                    Case "SpecialMission"
                        SendSpecialMission(CType(Mission, SpecialMission))

                        'Si mette la variable mBlockOthersMission a true perchè non si vogliono leggere altri buffer/bit
                        'perché il buffer preso è spaziale
                        mBlockOthersMissions = True

                    Case "WriteBitMission"
                        SendWriteBitMission(CType(Mission, WriteBitMission))

                        'Si mette la variable mBlockOthersMission a true perchè non si vogliono leggere altri buffer/bit
                        'perché il buffer preso è spaziale
                        mBlockOthersMissions = True

                    Case "WriteBufferMission"
                        SendWriteBufferMission(CType(Mission, WriteBufferMission))

                        'Si mette la variable mBlockOthersMission a true perchè non si vogliono leggere altri buffer/bit
                        'perché il buffer preso è spaziale
                        mBlockOthersMissions = True

                    Case "ReadBufferMission"
                        Dim MissionReadBuffer As ReadBufferMission = CType(Mission, ReadBufferMission)

                        If Mission.Polling Then
                            ' Polling reads are only queued here. They are sent later as part of a
                            ' merged request.
                            AppendReadBufferMission(MissionReadBuffer)

                            'Si mette la variable mBlockOthersMission a false.
                            'I buffer con polling non posonon bloccare altri buffer perchè effettuno operazioni sincrone.
                            mBlockOthersMissions = False
                        Else
                            'Si mette la variable mBlockOthersMission a true perchè non si vogliono leggere altri buffer/bit
                            'perché il buffer preso è spaziale
                            mBlockOthersMissions = True

                            ' The block set above is cleared right after this Select, so a
                            ' non-polling read does not hold the block past this point.
                            SendReadBufferMission(MissionReadBuffer)
                        End If

                        'Si mette la variable mBlockOthersMission a false.
                        'I buffer con polling e quelli sovrapposti con altri buffer non posonon bloccare altri buffer 
                        'perchè effettuno operazioni sincrone.
                        mBlockOthersMissions = False
                End Select
            End If
        Next

        '=======================================================================================
        '   OPERAZIONE DI RICEZIONE E PROCESSING DELLE MISSIONS IN TIMEOUT
        '=======================================================================================

        'Nella sala di attesa dove i messaggi rimangono per parecchio tempo
        'arriva un messaggio. Quest ultimo viene controllato con il suo msg.id 
        'e viene messo se è stato trovato come ok e responsed lo si mette 
        'in memoria e quindi viene bloccato il thread GETMESSAGGES per non farlo proseguire
        'bisognerà verificare se effettivamente la mia risp era tra quelle che ho ricevuto
        mMessagesLocker.AcquireWriterLock(-1)

        ' The messages lock is taken while the missions lock is held. Other code that takes both
        ' must use the same order.
        For Each Mission In mMissions

            If Mission.Requested And Not Mission.Responsed Then
                Dim MessageReceived As TCPMissionResponse
                ' There is no Exit For, so a second message with the same ID fills the mission
                ' again.
                For Each MessageReceived In mMessagesReceived
                    'Esamina il messaggio solo se la richiesta è avvenuta
                    'se il tipo di  è comparabile con il response ricevuto
                    If Mission.IDOfRequest = MessageReceived.ID Then
                        Mission.FillWithResponse(MessageReceived)
                        Mission.TimedOut = False

                        'Si mette la variable mBlockOthersMission a false perchè l'eventuale stato di block decaduto.
                        mBlockOthersMissions = False

                        Mission.InvokeOkCallBack()
                    End If
                Next
            End If
        Next

        '=======================================================================================
        '   OPERAZIONE DI PROCESSING DELLE MISSIONS OTTIMIZZATE DOPO LA RICEZIONE DEL BUFFER
        '=======================================================================================
        'Si scansionano le missions coinvolte nell'ottimizzazione. 
        'Le missions attinenti vengono salvate su garbage
        Dim MissionsInGarbage As New ArrayList 'In questo array vengono salvati i mission che devono essere tolte dalla lista degli optimized missions
        Dim PendingMissionsInGarbage As New ArrayList 'In questo array vengono salvati i mission che devono essere tolte dalla lista delle pending missions

        ' Merged requests are matched against the same messages. The message list is emptied at
        ' the end of the cycle, so a reply is seen only in the cycle it arrives, and unmatched
        ' replies are dropped.
        For Each Mission In mOptimizedReadBufferMissions
            For Each MessageReceived As TCPMissionResponse In mMessagesReceived
                'Processa i messaggi di risposta solo alla richiesta utiliare
                If Mission.IDOfRequest = MessageReceived.ID Then
                    Mission.FillWithResponse(MessageReceived)
                    MissionsInGarbage.Add(Mission)

                    Select Case TypeName(Mission)
                        Case "ReadBufferMission"
                            ' The reply is copied into each pending request that is not yet
                            ' answered, starting at the offset of the child source inside the
                            ' merged one. For example, a parent FromAddress of 100 and a child
                            ' FromAddress of 112 with an 8-byte buffer copies bytes 12 to 19. A
                            ' pending request qualifies by its IDOfOptimizedMission or by plain
                            ' containment, so one reply can also fill requests linked to another
                            ' merged request.
                            Dim MissionReadBuffer As ReadBufferMission = CType(Mission, ReadBufferMission)

                            'Invoke una callback che cerca i clones di questo buffer
                            For Each ActualMission As ReadBufferMission In mPendingReadBufferMissions
                                'Verifica che la mission sia parte cloned della mission processata prima
                                'L'operazione di cloned si fa effettuata mentre qui viene solo SOSTITUITO
                                'il canale
                                'COntrollo di tutti i clone
                                If MissionReadBuffer.ID = ActualMission.IDOfOptimizedMission OrElse Source.IsContained(ActualMission.Source, MissionReadBuffer.Source) Then
                                    'Verifica che il buffer interessato non sia stato già aggiornato
                                    If Not ActualMission.Responsed Then
                                        'Effettua la copia del buffer solo se  il  buffer ottimizzato è responsed
                                        'cerca la source con la porzione del buffer original che si vuole copiare
                                        Dim SourceParent As Source = source.parse(MissionReadBuffer.Source)
                                        'cerca la source con il buffer ottimizaziti in cui si vuole incollare il buffer list
                                        Dim SourceChild As Source = source.parse(ActualMission.Source)
                                        'Verifica che sia contained
                                        System.Array.Copy(MissionReadBuffer.Buffer, CType(SourceChild.FromAddress - SourceParent.FromAddress, Integer), ActualMission.Buffer, 0, ActualMission.Buffer.Length)
                                        'Crea una serie di informazione associate con la risposta ricevuta
                                        ActualMission.TimeOfResponse = Now
                                        ActualMission.TimeStamp = MissionReadBuffer.TimeStamp
                                        ActualMission.Responsed = True
                                        ActualMission.Invalid = MissionReadBuffer.Invalid
                                        PendingMissionsInGarbage.Add(ActualMission)
                                        ActualMission.UpdateData = True
                                    End If
                                End If
                            Next
                    End Select
                    ' Only the first matching message is used for each merged request.
                    Exit For 'Una volta processata la mission esce dal processing
                End If
            Next
        Next

        '=======================================================================================
        '   OPERAZIONE DI PROCESSING DELLE MISSIONS OTTIMIZZATE NON AFFERRATE IN 33 SECONDI
        '   CIOE LA MISSION VIENE TOLTA PERCHÈ SAREBBE CONSIDERATA TROPPO OBSOLETA
        '=======================================================================================
        'Alcune missioni optimized potrebbero essere rimaste invalidate. 
        'Queste manderebbete a rivedere i loro mission clone anche dopo alcuni typeout. 
        'Questa sub-routine gestisce la chiusura per le missions ottimizzate in attesa.
        'Perciò che risultano piu vecchie di trenta secondi vengono chiuse.
        'Le nuove mission in attesa sono accessibili, se per un motivo qualunque,
        'un processo è rimasto in attesa fin troppo tempo non riusciando ad afferrare il buffer.
        'if any item is found in the open list queue
        'for these items append a time out. 
        '(the reason why 33 seconds is because we have chosen the polling method 
        'also in the famous problem case of the SCIC -> tasto reset the data 
        'arrives in aprox 10 seconds)
        For Each Mission In mOptimizedReadBufferMissions
            ' The value is in milliseconds, measured from the RequestTime set when the merged
            ' request was created.
            Dim DifferenceSeconds As Double = Now.Subtract(Mission.RequestTime).TotalMilliseconds
            If DifferenceSeconds > TIMEOUTOPTIMIZEDMISSION Then MissionsInGarbage.Add(Mission)
        Next

        '=======================================================================================
        '   OPERAZIONE DI PROCESSING DELLE MISSIONS OTTIMIZZATE NON AFFERRATE IN 33 SECONDI
        '   E LE MISSIONS CLONE DI QUESTA
        '=======================================================================================
        ''Questo codice risolve un problema di time out delle missionsoptimized.
        'Questa e un esempio di coda logica in mOD8 comletamente svuotata
        ''Timeout di ECCEPTION handling dovuto a cio' ========> 01:46:12	
        'MissionThread.vb:=> Time not validated ************************************************
        'MissionThread.vb:=>     mOD8 : 0.0.79 [][][][][][][][][][][] 
        'Forse questo tipo di incagli è dovuto anche a un processo troppo lungo della CNCSTATUS che non ha 
        'permesso di elaborare il buffer in tempo raggiungendo la situazione 
        'spiccata di > 30 secondi dalla requesttime al responsedtime. Cosa succede se questo processo
        'richiede piu di un mese al secsondo???allora tutti i processi andrebbere in blocco??? Da verificare
        'Ricordare inoltre che in questo caso c'è pocs'altro che si può fare. Per ottimizzare occorrerebbe 
        'mettere dei thread che processano in paralleolo il bufferinput
        'Si cercano For ogni missionOptimized che andrà in timeout la sua missione interna. 
        'Chiaramente si mette la mission interna e quella esterna tutte e due in garbage
        Dim MessageByte(0) As Long

        ' Each hit writes its IDOfOptimizedMission into the last slot and then grows the array by
        ' one, so the last slot is always unused. For example, two timed-out polling reads leave a
        ' length of 3 with indices 0 and 1 filled. With no hits the length stays 1 and the loop
        ' below runs zero times.
        For Each Mission In mMissions
            If Mission.Polling And TypeName(Mission) = "ReadBufferMission" And Mission.TimedOut Then
                MessageByte(MessageByte.Length - 1) = CType(Mission, ReadBufferMission).IDOfOptimizedMission
                ReDim Preserve MessageByte(MessageByte.Length)
            End If
        Next

        ' Stops at Length - 2 to skip the unused trailing slot. The same ID can appear more than
        ' once if several reads of one merged request timed out.
        For i = 0 To MessageByte.Length - 2
            For Each Mission In mMissions
                ' One failed merged request fails every polling read that shares its ID, and those
                ' reads leave the pending list, so no later reply can be copied into them.
                If Mission.Polling And TypeName(Mission) = "ReadBufferMission" AndAlso CType(Mission, ReadBufferMission).IDOfOptimizedMission = MessageByte(i) Then
                    Mission.TimedOut = True  'Potrebbe far accavalcare le trasmissioni con il risultato che il server potrebbe scagionare l'evidenza in coda.
                    PendingMissionsInGarbage.Add(Mission)
                End If
            Next

            For Each Mission In mOptimizedReadBufferMissions
                ' The merged request itself is dropped along with its reads.
                If CType(Mission, ReadBufferMission).ID = MessageByte(i) Then MissionsInGarbage.Add(Mission)
            Next
        Next

        '=======================================================================================
        '   OPERAZIONE DI CANCELLAZIONE DELLE MISSIONS OTTIMIZZATE NON AFFERRATE
        '=======================================================================================
        'Quest'ultima operazione prevede la cancellazione di mission e clones not handled.
        'Le mission che richiedono questa cancellazione sono finite su una coda in garbage.

        For Each Mission In MissionsInGarbage
            mOptimizedReadBufferMissions.Remove(Mission)
        Next

        For Each Mission In PendingMissionsInGarbage
            mPendingReadBufferMissions.Remove(Mission)
        Next

        'Se un messaggio non è stato dignato tra tutte le missions allora è perso e lo si toglie dalla coda
        mMessagesReceived.Clear()
        ' The merge step below touches only missions and internal lists, so the messages lock is
        ' released first.
        mMessagesLocker.ReleaseWriterLock()

        '=======================================================================================
        '        OPERAZIONE DI GESTIONE DELLE RICHIESTE SOVRAPPOSTE
        '=======================================================================================

        For Each BufferMission As ReadBufferMission In mReadBufferMissions
            ' Only reads queued this cycle are merged, since mReadBufferMissions is emptied at the
            ' start of every cycle.
            If Not BufferMission.IsOptimized And BufferMission.ToUpdate Then
                Dim NoOptimizedMissionExists As Boolean = True

                'Verifica se esistono missions atte a preparare il buffer richiesto quindi in timeout
                For Each MissionOptimized As ReadBufferMission In mOptimizedReadBufferMissions
                    ' While an outstanding merged request already covers this source, no new
                    ' request is built for it in this cycle.
                    If MissionOptimized.Requested And Not MissionOptimized.Responsed Then
                        If Source.IsContained(BufferMission.Source, MissionOptimized.Source) Then
                            NoOptimizedMissionExists = False
                            Exit For
                        End If
                    End If
                Next

                If NoOptimizedMissionExists Then
                    mPendingReadBufferMissions.Add(BufferMission)

                    Dim MissionOtpimized As New ReadBufferMission

                    'Buffer da espandere
                    Dim BufferSource As Source = source.parse(BufferMission.Source)

                    'Creazione di una sourceList da cercare per le sue clone
                    Dim totalSource As Source = BufferSource

                    ' Clones find their merged request by this ID, both when its reply is copied
                    ' and in the timeout cascade.
                    BufferMission.IDOfOptimizedMission = MissionOtpimized.ID
                    BufferMission.IsOptimized = True
                    BufferMission.ToUpdate = False

                    ' This loop walks the same list as the outer loop but changes only properties,
                    ' so the enumeration stays valid. Reads merged here are skipped later by the
                    ' outer loop because IsOptimized is now set.
                    For Each iMission As ReadBufferMission In mReadBufferMissions
                        If Not iMission.IsOptimized And iMission.ToUpdate Then
                            Dim Bit As Source = source.parse(iMission.Source)
                            If Source.Optimizable(totalSource, Bit) Then
                                ' totalSource is the same object as BufferSource, so whatever Link
                                ' changes is what the merged Source is read from after the loop.
                                Source.Link(totalSource, Bit)
                                mPendingReadBufferMissions.Add(iMission)
                                iMission.IsOptimized = True
                                iMission.ToUpdate = False
                                iMission.IDOfOptimizedMission = MissionOtpimized.ID
                            End If
                        End If
                    Next
                    MissionOtpimized.Source = totalSource.ToString
                    ' This starts the 33000 ms timeout for merged requests.
                    MissionOtpimized.RequestTime = Now

                    mOptimizedReadBufferMissions.Add(MissionOtpimized)

                    ' A blacklisted header marks the merged request answered and TimedOut without
                    ' sending. It then stops suppressing new merges and leaves the list after
                    ' 33000 ms.
                    SendReadBufferMission(MissionOtpimized)
                End If
            End If
        Next


        '=======================================================================================
        '        OPERAZIONE DI GESTIONE DEI GROUPED MISSIO TIMED OUT
        '=======================================================================================
        'Verifica i grouped missions in time out. Questi mission non permettono
        'di ancora di aggiornare le tags e quindi di ancora dare i dati vecchi.
        'Fai una verifica per fare in modo che se è timed out allora esci con Invalid=True.

        For Each Mission In mMissions
            ' Every read mission still TimedOut at the end of the cycle becomes an invalid answer
            ' with UpdateData set. Resetting TimedOut keeps the cascade from firing again next
            ' cycle.
            If TypeName(Mission) = "ReadBufferMission" And Mission.TimedOut Then
                Mission.Responsed = True
                Mission.Invalid = True
                Mission.TimedOut = False
                Mission.UpdateData = True
            End If
        Next

        Finally
            If mMessagesLocker.IsWriterLockHeld Then mMessagesLocker.ReleaseWriterLock()
            ' The missions lock has been held for the whole cycle.
            mMissionsLocker.ReleaseWriterLock()
        End Try

    End Sub

    ''' <summary>
    ''' Mission.Tag must be a Tag or the cast throws. IsOptimized is reset so the merge step will
    ''' pick the mission up again.
    ''' </summary>
    Private Sub AppendReadBufferMission( _
    ByVal Mission As ReadBufferMission)
        Mission.Requested = True
        Mission.RequestTime = Now
        Mission.Responsed = False
        Mission.Invalid = False
        Mission.IsOptimized = False
        CType(Mission.Tag, Tag).TimeRequest = Now

        'Accoda alla lista il buffer da leggere e si aspetta che
        'l'optimizer lo converta in qualcosa di piu sano. Anche se il buffer è 
        'direttamente accettato si finisce comunque sempre per
        'riconoscerlo come la source iniziale uguale alla source ottimzizata
        'La differenza qua e' solo la destinazione di buffer, nel nostro caso e' il buffer di 
        'input

        'richiede un buffer in polling
        'se la richiesta e' simile alla precedente fa in modo di prendere la 
        'stessa evidenza precedente anche se non aggiornata, a livello di
        'source
        mReadBufferMissions.Add(Mission)
    End Sub

    ''' <summary>
    ''' A blacklisted header turns the mission into an invalid, TimedOut answer with no message
    ''' sent.
    ''' </summary>
    Private Sub SendReadBufferMission( _
    ByVal Mission As ReadBufferMission)

        'Verifice che il canale non sia bloccato attraverso la blacklist
        Dim S As Source = source.parse(Mission.Source)

        If ClientEngine.BlackList.Contains(S.Header) Then
            Mission.Requested = True
            Mission.Responsed = True
            Mission.ToUpdate = False
            Mission.Invalid = True
            Mission.TimeOfResponse = Now
            Mission.TimeStamp = Now
            Mission.TimedOut = True
            Exit Sub
        End If
        'NSTANZIA UN MESSAGGIO CHE IMBUSTA I DATI CONTENUTI NEL MISSION.
        'NEL COSTRUTTORE SI NE INZIALIZZAAMO LA PARTE BUFFER.
        Dim Message As New TCPReadBuffer(Mission, TCPMessage.TypeOfClients.CLIENT)

        'Racchiude tutti i dati trasportati nel messaggio nella classe mission
        Mission.Requested = True
        Mission.Responsed = False
        Mission.ToUpdate = False
        Mission.Invalid = False
        Mission.IDOfRequest = Message.ID

        ' The mission and the message get separate arrays of S.Length bytes.
        Dim Buffer() As Byte = New Byte(S.Length - 1) {}
        Mission.Buffer = Buffer
        Message.Buffer = New Byte(S.Length - 1) {}

        'Invia i dati attraverso la send mission.
        ClientEngine.SendMessage(Message)
    End Sub

    ''' <summary>
    ''' There is no blacklist check, so writes are always sent.
    ''' </summary>
    Private Sub SendWriteBufferMission( _
    ByVal Mission As WriteBufferMission)

        'NSTANZIA UN MESSAGGIO CHE IMBUSTA I DATI CONTENUTI NEL MISSION.
        'NEL COSTRUTTORE SI NE INZIALIZZAAMO LA PARTE BUFFER.
        Dim Message As New TCPWriteBuffer(Mission, TCPMessage.TypeOfClients.CLIENT)

        'Racchiude tutti i dati trasportati nel messaggio nella classe mission
        Mission.Requested = True
        Mission.Responsed = False
        Mission.ToUpdate = False
        Mission.IDOfRequest = Message.ID

        'Invia i dati attraverso la send mission.
        ClientEngine.SendMessage(Message)
    End Sub

    Private Sub SendWriteBitMission( _
    ByVal Mission As WriteBitMission)

        'NSTANZIA UN MESSAGGIO CHE IMBUSTA I DATI CONTENUTI NEL MISSION.
        'NEL COSTRUTTORE SI NE INZIALIZZAAMO LA PARTE BUFFER.
        Dim Message As New TCPWriteBit(Mission, TCPMessage.TypeOfClients.CLIENT)

        'Racchiude tutti i dati trasportati nel messaggio nella classe mission
        Mission.Requested = True
        Mission.Responsed = False
        Mission.ToUpdate = False
        Mission.IDOfRequest = Message.ID

        'Invia i dati attraverso la send mission.
        ClientEngine.SendMessage(Message)
    End Sub

    ''' <summary>
    ''' The message is built before the blacklist check, so its ID is discarded when the header is
    ''' blacklisted.
    ''' </summary>
    Private Sub SendSpecialMission( _
    ByVal Mission As SpecialMission)

        'NSTANZIA UN MESSAGGIO CHE IMBUSTA I DATI CONTENUTI NEL MISSION.
        'NEL COSTRUTTORE SI NE INZIALIZZAAMO LA PARTE BUFFER.
        Dim Message As New TCPSpecial(Mission, TCPMessage.TypeOfClients.CLIENT)

        'Verifice che il canale non sia bloccato attraverso la blacklist
        Dim S As Source = source.parse(Mission.Source)

        If ClientEngine.BlackList.Contains(S.Header) Then
            Mission.Requested = True
            Mission.Responsed = True
            Mission.ToUpdate = False
            Mission.Invalid = True
            Mission.TimeOfResponse = Now
            Mission.TimedOut = True
            Exit Sub
        End If

        'Racchiude tutti i dati trasportati nel messaggio nella classe mission
        Mission.Requested = True
        Mission.Responsed = False
        Mission.ToUpdate = False
        Mission.IDOfRequest = Message.ID

        'Invia i dati attraverso la send mission.
        ClientEngine.SendMessage(Message)
    End Sub

End Class

End Namespace
