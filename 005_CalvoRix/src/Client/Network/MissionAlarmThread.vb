Namespace Client.Network
''' <summary>
''' Thread utilizzato per la gestione delle richieste effettuate al Server Allarme
''' </summary>
''' <remarks></remarks>
Public Class MissionAlarmThread : Inherits CalvoRix.Common.Threading.PollingThread

    ''' <summary>
    ''' Timeouts in milliseconds. A polling read waits 25 s, a merged read request 5 s, and any
    ''' non-polling mission 15 s.
    ''' </summary>
    Private Const TIMEOUTPOLLINGMISSION As Integer = 25000
    Private Const TIMEOUTOPTIMIZEDMISSION As Integer = 5000
    Private Const TIMEOUTMISSION As Integer = 15000

    ''' <summary>
    ''' Specifica se possono essere effettuate richieste nuove
    ''' </summary>
    ''' <remarks></remarks>
    Private mBlockOthersMissions As Boolean = False
    ''' <summary>
    '''     Riferimento alla ListMissions del TCPIPBase
    ''' </summary>
    ''' <remarks></remarks>
    Private mMissionsLocker As System.Threading.ReaderWriterLock
    ''' <summary>
    ''' Shared list, guarded by mMissionsLocker. SetMissionsLocker and SetMessagesLocker must both
    ''' run before the first OnPolling, which uses the lockers without checking for Nothing.
    ''' </summary>
    Private mMissions As CalvoRix.Common.Network.Missions

    ''' <summary>
    ''' Lista delle missioni Read Buffer di Allarm
    ''' </summary>
    ''' <remarks></remarks>
    Private mReadBufferMissions As New CalvoRix.Common.Network.Missions

    ''' <summary>
    ''' Lista delle missioni non optimizzate
    ''' </summary>
    ''' <remarks></remarks>
    Private mPendingReadBufferMissions As New CalvoRix.Common.Network.Missions

    ''' <summary>
    ''' Lista delle missioni optimizzate
    ''' </summary>
    ''' <remarks></remarks>
    Private mOptimizedReadBufferMissions As New CalvoRix.Common.Network.Missions

    ''' <summary>
    '''     Riferimento alla ListMessages del TCPIPBase
    ''' </summary>
    ''' <remarks></remarks>
    Private mMessagesLocker As System.Threading.ReaderWriterLock
    Private mMessagesReceived As CalvoRix.Common.Network.ListMessages

    Public Sub New(ByVal PollingTimeToAssign As Integer)
        MyBase.New(PollingTimeToAssign)
    End Sub
    Public Sub New()
    End Sub


    Public Overrides Sub OnThread()
        MyBase.OnThread()
    End Sub

    Public Sub SetMissionsLocker(ByVal Missions As CalvoRix.Common.Network.Missions, ByVal Locker As System.Threading.ReaderWriterLock)
        mMissionsLocker = Locker
        mMissions = Missions
    End Sub
    Public Sub SetMessagesLocker(ByVal Messages As CalvoRix.Common.Network.ListMessages, ByVal Locker As System.Threading.ReaderWriterLock)
        mMessagesLocker = Locker
        mMessagesReceived = Messages
    End Sub
    ''' <summary>
    ''' Invocato ad intervalli regolari, effettua la prelettura delle missioni e smaltisce la coda delle risposte pervenute
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub OnPolling()
        Dim Garbage As New ArrayList
        Dim RespondedMissions As ArrayList
        Dim NewMission As ReadBufferMission
        Dim url As CalvoRix.Common.Network.Source
        Dim i As Integer
        Dim CompleteOptMission As New ArrayList
        RespondedMissions = New ArrayList
        Dim DoUpdate As Boolean = True

        ' Only polling reads queued during this cycle are candidates for merging.
        mReadBufferMissions.Clear()

        ' The missions writer lock is held for the whole cycle and released only at the end.
        mMissionsLocker.AcquireWriterLock(-1)
        Try

        For Each m As CalvoRix.Common.Network.ClientMission In mMissions
            'controllo che non sia tempo di update
            If m.Responsed Then
                With CType(m.Tag, CalvoRix.Client.SystemStructure.Tag)
                    ' An answered mission becomes due again once UpdateEvery ms have passed since
                    ' its response. Tag must be a SystemStructure.Tag or the cast throws.
                    If Now.Subtract(m.TimeOfResponse).TotalMilliseconds > .UpdateEvery Then
                        m.ToUpdate = True
                        m.Requested = False
                    End If
                End With

            End If
            Dim TimeOfwait As Integer = CInt(Now.Subtract(m.RequestTime).TotalMilliseconds)
            'controllo del timeout per le missioni read buffer di polling
            If m.Requested And Not m.Responsed AndAlso m.Polling And TimeOfwait > TIMEOUTPOLLINGMISSION Then
                m.TimedOut = True
                m.TimeOfResponse = Now
            End If
            'Controllo del timeout per le richieste extra-polling
            If Not m.Polling And TimeOfwait > TIMEOUTMISSION Then
                mBlockOthersMissions = False : m.ToGarbage = True
                If Not m.Responsed OrElse m.Invalid Then m.InvokeTimeOutCallBack() : m.Invalid = True : m.UpdateData = True : m.TimeOfResponse = Now
            End If
            'Elimino book
            If m.ToGarbage Then Garbage.Add(m)

        Next

        'remove delle missioni marcate per l'eliminazione
        For Each m As CalvoRix.Common.Network.ClientMission In Garbage
            ' Removal is done in a second pass so mMissions is not changed while it is being
            ' enumerated.
            mMissions.Remove(m)
        Next

        For Each m As CalvoRix.Common.Network.ClientMission In mMissions
            ' Once a special, write or non-polling read mission is sent, later missions wait until
            ' a reply arrives or the 15 s timeout clears the block.
            If m.ToUpdate And Not mBlockOthersMissions Then
                ' Dispatch matches the exact runtime class name. A renamed class or a subclass
                ' falls through without being sent.
                Select Case TypeName(m)
                    Case "SpecialMission"
                        SendSpecialMission(m)
                        mBlockOthersMissions = True

                    Case "WriteBitMission"
                        SendWriteBitMission(m)
                        mBlockOthersMissions = True

                    Case "WriteBufferMission"
                        SendWriteBufferMission(m)
                        mBlockOthersMissions = True

                    Case "ReadBufferMission"
                        ' Polling reads are only collected here and sent later as merged requests.
                        ' Non-polling reads are sent at once.
                        If m.Polling Then AppendReadBufferMission(m) : mBlockOthersMissions = False Else mBlockOthersMissions = True : SendReadBufferMission(m)

                        ' This leaves the flag False after both polling and non-polling reads.
                        mBlockOthersMissions = False
                End Select

            End If
        Next


        'Controllo delle risposte
        mMessagesLocker.AcquireWriterLock(-1)
        For Each m As CalvoRix.Common.Network.ClientMission In mMissions
            If m.Requested And Not m.Responsed Then

                'Polling delle missioni Read Buffer
                For Each resp As CalvoRix.Common.Network.TCPMissionResponse In mMessagesReceived
                    If m.IDOfRequest = resp.ID Then

                        m.FillWithResponse(resp)
                        m.TimedOut = False
                        mBlockOthersMissions = False
                        ' The messages lock is released while the callback runs, so the callback
                        ' does not execute under it. The missions lock is still held.
                        mMessagesLocker.ReleaseWriterLock()
                        m.InvokeOkCallBack()
                        mMessagesLocker.AcquireWriterLock(-1)
                        Exit For
                    End If
                Next

            End If

        Next

        'Risposta optimized mission
        For Each m As ReadBufferMission In mOptimizedReadBufferMissions
            For Each resp As CalvoRix.Common.Network.TCPMissionResponse In mMessagesReceived
                If m.IDOfRequest = resp.ID Then

                    m.FillWithResponse(resp)
                    CompleteOptMission.Add(m)
                    Select Case TypeName(m)
                        Case "ReadBufferMission"
                            Dim OptMission As ReadBufferMission : OptMission = m
                            'Copio il contenuto del buffer della pending mission nella assemblata
                            For Each sPend As ReadBufferMission In mPendingReadBufferMissions
                                If m.ID = sPend.IDOfOptimizedMission _
                                    OrElse CalvoRix.Common.Network.Source.IsContained(sPend.Source, m.Source) Then
                                    ' Members already answered are not overwritten by a second
                                    ' match.
                                    If Not sPend.Responsed Then
                                        Dim optadd As CalvoRix.Common.Network.Source = CalvoRix.Common.Network.Source.Parse(m.Source)
                                        Dim toadd As CalvoRix.Common.Network.Source = CalvoRix.Common.Network.Source.Parse(sPend.Source)

                                        ' Offset into the merged buffer is the difference between
                                        ' start addresses. If the merged request starts at 100 and
                                        ' the member starts at 104 with length 8, bytes 4..11 are
                                        ' copied to 0..7.
                                        Array.Copy(m.Buffer, CInt(toadd.FromAddress - optadd.FromAddress), sPend.Buffer, 0, sPend.Buffer.Length)
                                        sPend.TimeOfResponse = Now
                                        sPend.TimeStamp = m.TimeStamp
                                        sPend.Responsed = True : sPend.Invalid = m.Invalid : RespondedMissions.Add(sPend)
                                        sPend.UpdateData = True
                                    End If
                                End If
                            Next
                    End Select
                    ' Each merged request takes the first reply with its request ID.
                    Exit For

                End If
            Next
        Next

        For Each m As ReadBufferMission In mOptimizedReadBufferMissions
            ' Merged requests older than 5 s stop being tracked. Their unanswered members are left
            ' to the 25 s polling timeout.
            If Now.Subtract(m.RequestTime).TotalMilliseconds > TIMEOUTOPTIMIZEDMISSION Then
                CompleteOptMission.Add(m)
            End If
        Next

        'Eliminazione Full missions

        Dim Lista(0) As Long


        'Polling delle missioni Read Buffer
        For Each m As CalvoRix.Common.Network.ClientMission In mMissions
            If m.Polling And TypeName(m) = "ReadBufferMission" And m.TimedOut Then

                ' Lista always keeps one spare slot at the end: write into it, then grow by one.
                ' Two timed-out missions give three entries, with the last one unused.
                Lista(Lista.Length - 1) = CType(m, ReadBufferMission).IDOfOptimizedMission
                ReDim Preserve Lista(Lista.Length)
            End If
        Next

        ' The upper bound skips the spare last slot.
        For i = 0 To Lista.Length - 2
            For Each m As CalvoRix.Common.Network.ClientMission In mMissions

                ' One timed-out member times out every mission merged into the same request and
                ' drops that request.
                If m.Polling And TypeName(m) = "ReadBufferMission" AndAlso CType(m, ReadBufferMission).IDOfOptimizedMission = Lista(i) Then
                    m.TimedOut = True
                    RespondedMissions.Add(m)
                End If

            Next
            For Each m As ReadBufferMission In mOptimizedReadBufferMissions
                If m.ID = Lista(i) Then

                    CompleteOptMission.Add(m)
                End If
            Next
        Next

        For Each m As CalvoRix.Common.Network.ClientMission In CompleteOptMission
            mOptimizedReadBufferMissions.Remove(m)
        Next

        'Remove dalla pending delle missioni completate
        For Each m As CalvoRix.Common.Network.ClientMission In RespondedMissions
            mPendingReadBufferMissions.Remove(m)
        Next

        ' Every received message is discarded each cycle, matched or not. A reply is only used in
        ' the cycle that sees it.
        mMessagesReceived.Clear()
        
        mMessagesLocker.ReleaseWriterLock()
        'Ottimizzo le ReadObject

        For Each m As ReadBufferMission In mReadBufferMissions
            If Not m.IsOptimized And m.ToUpdate = True Then

                'Cerco l'url principe
                Dim Free As Boolean = True
                ' A read covered by a request already in flight is skipped. It keeps ToUpdate and
                ' is queued again next cycle.
                For Each optMission As CalvoRix.Common.Network.Mission In mOptimizedReadBufferMissions
                    If optMission.Requested And Not optMission.Responsed Then
                        If CalvoRix.Common.Network.Source.IsContained(m.Source, optMission.Source) Then
                            Free = False : Exit For
                        End If
                    End If
                Next
                If Free Then

                    mPendingReadBufferMissions.Add(m)
                    NewMission = New ReadBufferMission

                    url = CalvoRix.Common.Network.Source.Parse(m.Source)

                    ' m is marked before the loop below so that loop does not link m to itself.
                    m.IDOfOptimizedMission = NewMission.ID
                    m.IsOptimized = True : m.ToUpdate = False
                    'cerco chi può entrare nella missione appena aggiunta
                    For Each ReadMission As ReadBufferMission In mReadBufferMissions
                        If Not ReadMission.IsOptimized And ReadMission.ToUpdate = True Then
                            Dim toadd As CalvoRix.Common.Network.Source = CalvoRix.Common.Network.Source.Parse(ReadMission.Source)
                            If CalvoRix.Common.Network.Source.Optimizable(url, toadd) Then
                                ' The merged request sends url as it stands after all Link calls.
                                CalvoRix.Common.Network.Source.Link(url, toadd)
                                mPendingReadBufferMissions.Add(ReadMission)
                                ReadMission.IsOptimized = True : ReadMission.ToUpdate = False : ReadMission.IDOfOptimizedMission = NewMission.ID

                            End If
                        End If
                    Next
                    NewMission.Source = url.ToString
                    NewMission.RequestTime = Now
                    mOptimizedReadBufferMissions.Add(NewMission)
                    SendReadBufferMission(NewMission)
                End If
            End If

        Next


        ' Timed-out reads surface as answered but invalid. TimedOut is reset so this is done only
        ' once.
        For Each m As CalvoRix.Common.Network.ClientMission In mMissions
            If TypeName(m) = "ReadBufferMission" And m.TimedOut Then
                m.Responsed = True
                m.Invalid = True
                m.TimedOut = False

            End If
        Next
        Finally
            If mMessagesLocker.IsWriterLockHeld Then mMessagesLocker.ReleaseWriterLock()
            mMissionsLocker.ReleaseWriterLock()
        End Try


    End Sub
    Private Sub AppendReadBufferMission(ByVal Mission As ReadBufferMission)


        Mission.Requested = True
        Mission.RequestTime = Now
        Mission.Responsed = False
        Mission.Invalid = False
        ' Source is rebuilt from the Tag on every request.
        Mission.Source = CType(Mission.Tag, CalvoRix.Client.SystemStructure.Tag).Source.ToString
        Mission.IsOptimized = False
        CType(Mission.Tag, CalvoRix.Client.SystemStructure.Tag).TimeRequest = Now

        mReadBufferMissions.Add(Mission)

    End Sub
    Private Sub SendReadBufferMission(ByVal Mission As ReadBufferMission)

        Dim url As CalvoRix.Common.Network.Source = CalvoRix.Common.Network.Source.Parse(Mission.Source)

        ' For a blacklisted header, the mission is completed as invalid and timed out without
        ' being sent.
        If AllarmEngine.BlackList.Contains(CInt(url.Header)) Then
            Mission.Requested = True : Mission.Responsed = True : Mission.ToUpdate = False : Mission.Invalid = True : Mission.TimeOfResponse = Now : Mission.TimeStamp = Now : Mission.TimedOut = True : Exit Sub
        End If

        Dim bufmessage As CalvoRix.Common.Network.TCPMessage
        Dim p As CalvoRix.Common.Network.TCPReadBuffer
        p = New CalvoRix.Common.Network.TCPReadBuffer(Mission, CalvoRix.Common.Network.TCPMessage.TypeOfClients.CLIENT)

        bufmessage = p

        Mission.Requested = True : Mission.Responsed = False : Mission.ToUpdate = False : Mission.Invalid = False : Mission.IDOfRequest = p.ID

        ' Buffers are sized to url.Length bytes. The copy offsets in OnPolling assume one byte per
        ' address.
        Mission.Buffer = New Byte(url.Length - 1) {}
        p.Buffer = New Byte(url.Length - 1) {}
        AllarmEngine.SendMessage(bufmessage)
    End Sub

    Private Sub SendWriteBufferMission(ByVal Mission As WriteBufferMission)
        Dim p As CalvoRix.Common.Network.TCPWriteBuffer
        p = New CalvoRix.Common.Network.TCPWriteBuffer(Mission, CalvoRix.Common.Network.TCPMessage.TypeOfClients.CLIENT)
        Mission.Requested = True : Mission.Responsed = False : Mission.ToUpdate = False : Mission.IDOfRequest = p.ID

        AllarmEngine.SendMessage(p)

    End Sub
    Private Sub SendWriteBitMission(ByVal Mission As WriteBitMission)
        Dim p As CalvoRix.Common.Network.TCPWriteBit
        p = New CalvoRix.Common.Network.TCPWriteBit(Mission, CalvoRix.Common.Network.TCPMessage.TypeOfClients.CLIENT)
        Mission.Requested = True : Mission.Responsed = False : Mission.ToUpdate = False : Mission.IDOfRequest = p.ID

        AllarmEngine.SendMessage(p)


    End Sub
    Private Sub SendSpecialMission(ByVal Mission As SpecialMission)
        Dim p As CalvoRix.Common.Network.TCPSpecial
        Dim url As CalvoRix.Common.Network.Source = CalvoRix.Common.Network.Source.Parse(Mission.Source)

        ' Blacklisted headers are completed as invalid without sending, as for reads.
        If AllarmEngine.BlackList.Contains(CInt(url.Header)) Then
            Mission.Requested = True : Mission.Responsed = True : Mission.ToUpdate = False : Mission.Invalid = True : Mission.TimeOfResponse = Now : Mission.TimedOut = True : Exit Sub
        End If

        p = New CalvoRix.Common.Network.TCPSpecial(Mission, CalvoRix.Common.Network.TCPMessage.TypeOfClients.CLIENT)
        Mission.Requested = True : Mission.Responsed = False : Mission.ToUpdate = False : Mission.IDOfRequest = p.ID

        AllarmEngine.SendMessage(p)

    End Sub

End Class
End Namespace
