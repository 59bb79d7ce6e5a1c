' Server-side polling step that turns queued client mission requests into server missions and
' sends back their results. Each OnPolling pass holds the monitor on the missions list throughout,
' and holds the shared writer lock only while it drains the incoming queue. A read request whose
' range lies inside a live, valid read mission of another client is answered at once from that
' mission's buffer, and every other request becomes a new mission. Missions that have responded
' then report or clear communication errors per channel and header, and get their response sent.
' Most are then dropped, but read missions stay as a cache until 1.5 s after their response.
' SetMissions and SetMessagesLocker must be called before the first poll.
Namespace Server.Network


    Public Class RouterThread
        Inherits CalvoRix.Common.Threading.PollingThread
        Private mMessagesLocker As System.Threading.ReaderWriterLock
        Private mMissions As Common.Network.Missions
        Private mMessages As Common.Network.ListMessages
        Public Sub SetMissions(ByVal Missions As Common.Network.Missions)
            mMissions = Missions
        End Sub
        Public Sub SetMessagesLocker(ByVal Messages As Common.Network.ListMessages, ByVal Locker As System.Threading.ReaderWriterLock)
            mMessagesLocker = Locker
            mMessages = Messages
        End Sub
        Private mLastInvalidMissionDate As DateTime = Now
        ''' <summary>
        ''' Channel-and-header keys that currently have a communication error reported. A key is
        ''' added on the first invalid response and removed on the next valid one, so each error and
        ''' each recovery is sent only once.
        ''' </summary>
        Private mInvalidHeaderResponse As New ArrayList

        Public Sub New(ByVal PollingTimeToAssign As Integer)
            MyBase.New(PollingTimeToAssign)
        End Sub
        Public Overrides Sub OnPolling()
            Dim x As Integer
            Dim iCount As Integer
            Dim Mission As Common.Network.Mission
            Dim ServerMission As Common.Network.ServerMission
            Dim ReadBufferMission As Network.ReadBufferMission
            Dim ServerReadBufferMission As Network.ReadBufferMission
            Dim WriteBufferMission As Network.WriteBufferMission
            Dim WriteBitMission As Network.WriteBitMission
            Dim SpecialMission As Server.Network.SpecialMission
            Dim TCPMessage As Common.Network.TCPMessage
            Dim TCPMission As Common.Network.TCPMission
            Dim TCPReadBuffer As Common.Network.TCPReadBuffer
            Dim TCPReadBufferResponse As Common.Network.TCPMissionResponse
            Dim TCPMissionResponse As Common.Network.TCPMissionResponse
            Dim TCPWriteBitResponse As Common.Network.TCPMissionResponse
            Dim TCPWriteBufferResponse As Common.Network.TCPMissionResponse
            Dim TCPSpecialResponse As Common.Network.TCPMissionResponse
            Dim SourceOfMission As Common.Network.Source
            Dim SourceOfObject As Common.Network.Source
            Dim diff As Double
            Dim Handled As Boolean

            ' The missions monitor covers the whole pass, including the response sends and their
            ' pauses. The Finally block releases both locks even when a step throws.
            System.Threading.Monitor.Enter(mMissions)
            Try
            x = 0
            mMessagesLocker.AcquireWriterLock(System.Threading.Timeout.Infinite)
            Dim mUnhandled As New Common.Network.ListMessages
            Handled = False

            ' The count is read once. Messages that arrive after the lock is taken can't be added
            ' anyway, because the writer lock is held until the drain ends.
            iCount = mMessages.Count
            While x < iCount
                Handled = False
                ' Every queued message must be a TCPMission or a subclass, otherwise this cast
                ' throws and the pass ends in the Finally block.
                TCPMission = CType(mMessages.GetAt(x), Common.Network.TCPMission)

                'un clientServer ha chiesto di leggere dati già letti
                'NON li cerco nelle missioni : altrimenti si accoderebbe
                'vado a prenderli direttamente dal server

                For Each ServerMission In mMissions
                    If Not ServerMission.Invalid Then
                        If ServerMission.Aliving Then
                            If TypeOf TCPMission Is Common.Network.TCPReadBuffer Then
                                TCPReadBuffer = CType(TCPMission, CalvoRix.Common.Network.TCPReadBuffer)
                                ' A request isn't served from a mission created for the same
                                ' connection. Only missions that belong to other clients are
                                ' searched.
                                If ServerMission.IDOfClient <> TCPMission.Connection.ID Then
                                    If Common.Network.Source.IsContained(TCPReadBuffer.Source, ServerMission.Source) Then

                                        Mission = TCPReadBuffer.CreateMission()
                                        ReadBufferMission = CType(Mission, Network.ReadBufferMission)
                                        ServerReadBufferMission = CType(ServerMission, Network.ReadBufferMission)
                                        SourceOfMission = Common.Network.Source.Parse(ReadBufferMission.Source)
                                        SourceOfObject = Common.Network.Source.Parse(ServerReadBufferMission.Source)
                                        ' Position of the request's first address inside the
                                        ' cached buffer. Example: cached range &H100..&H1FF,
                                        ' requested &H110..&H11F, so CopyOffset is 16 and the
                                        ' length is 16. The buffer must hold at least 32 elements.
                                        Dim CopyOffset As Long = SourceOfMission.FromAddress - SourceOfObject.FromAddress

                                        ' If the slice doesn't fit in the cached buffer, the scan
                                        ' continues with the next mission. When none fits, the
                                        ' request becomes a new mission below.
                                        If SourceOfMission.Length > 0 AndAlso CopyOffset >= 0 AndAlso _
                                           ServerReadBufferMission.Buffer IsNot Nothing AndAlso _
                                           CopyOffset + SourceOfMission.Length <= ServerReadBufferMission.Buffer.Length Then
                                            ReDim ReadBufferMission.Buffer(SourceOfMission.Length - 1)
                                            Array.Copy(ServerReadBufferMission.Buffer, CopyOffset, ReadBufferMission.Buffer, 0, ReadBufferMission.Buffer.Length)
                                            ReadBufferMission.Responsed = True
                                            ReadBufferMission.Invalid = False
                                            ReadBufferMission.TimeStamp = Now()
                                            'Mettere in risposta
                                            TCPMissionResponse = ReadBufferMission.CreateTCPMissionResponse
                                            ServerEngine.SendMissionResponse(TCPMissionResponse)
                                            Handled = True
                                            ' Leaves the For Each at the first mission that could
                                            ' answer, so a request is served only once.
                                            GoTo AfterLoop
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
AfterLoop:

                ' Every drained message is collected here, answered or not, so the whole batch
                ' leaves the queue after the loop.
                mUnhandled.Add(TCPMission)
                ' Requests that no live mission could answer become a new mission appended to the
                ' list. It is processed in later steps once it has responded.
                If Not Handled Then
                    'Vado a crearmi la missione
                    ServerMission = TCPMission.CreateMission
                    mMissions.AddLast(ServerMission)
                End If
                x = x + 1
            End While

            For Each TCPMessage In mUnhandled
                ' Removal happens after the loop so that the GetAt indices stay valid during the
                ' scan.
                mMessages.Remove(TCPMessage)
            Next

            ' The queue is released before the mission work, so the network side can keep queueing
            ' messages while the missions monitor is still held.
            mMessagesLocker.ReleaseWriterLock()

            ' Recovery pass: a valid response for a channel and header marked in error clears the
            ' mark and sends the re-enter notice once. Read missions are checked here only before
            ' step 7 marks them Aliving, which happens on the pass of their first response.
            For Each ServerMission In mMissions
                If ServerMission.Responsed AndAlso Not ServerMission.Invalid And Not ServerMission.Aliving Then
                    SourceOfObject = Common.Network.Source.Parse(ServerMission.Source)
                    ' The key is decimal text joined with &: channel 1 and header &H2A give
                    ' "1.42". This is not the hex form of Source.ToString.
                    If mInvalidHeaderResponse.Contains(SourceOfObject.Channel & "." & SourceOfObject.Header) Then
                        mInvalidHeaderResponse.Remove(SourceOfObject.Channel & "." & SourceOfObject.Header)
                        ServerEngine.SendCommunicationErrorReEnter(SourceOfObject)
                    End If
                End If
            Next

            For Each ServerMission In mMissions
                SourceOfObject = Common.Network.Source.Parse(ServerMission.Source)
                ' The first invalid response for a key sends the error with its reason. Later ones
                ' for the same key are silent until a valid response clears the key.
                If ServerMission.Responsed AndAlso ServerMission.Invalid AndAlso Not ServerMission.Aliving Then
                    If Not mInvalidHeaderResponse.Contains(SourceOfObject.Channel & "." & SourceOfObject.Header) Then
                        mInvalidHeaderResponse.Add(SourceOfObject.Channel & "." & SourceOfObject.Header)
                        ServerEngine.SendCommunicationError(SourceOfObject, ServerMission.InvalidReason)
                    End If
                End If

                If ServerMission.Responsed Then
                    ' The subclass name selects the response path. Any mission type not listed
                    ' here stays in the list untouched.
                    Select Case TypeName(ServerMission)
                        Case "SpecialMission"
                            SpecialMission = CType(ServerMission, Network.SpecialMission)
                            TCPSpecialResponse = SpecialMission.CreateTCPMissionResponse
                            ServerEngine.SendMissionResponse(TCPSpecialResponse)
                            SpecialMission.ToGarbage = True
                            ' Each send is followed by a 10 ms pause while the missions monitor is
                            ' held, so other users of the list wait too.
                            Threading.Thread.Sleep(10)
                        Case "WriteBitMission"
                            WriteBitMission = CType(ServerMission, Network.WriteBitMission)
                            TCPWriteBitResponse = WriteBitMission.CreateTCPMissionResponse
                            ServerEngine.SendMissionResponse(TCPWriteBitResponse)
                            WriteBitMission.ToGarbage = True
                            Threading.Thread.Sleep(10)
                        Case "WriteBufferMission"
                            WriteBufferMission = CType(ServerMission, Network.WriteBufferMission)
                            TCPWriteBufferResponse = WriteBufferMission.CreateTCPMissionResponse
                            ServerEngine.SendMissionResponse(TCPWriteBufferResponse)
                            WriteBufferMission.ToGarbage = True
                            Threading.Thread.Sleep(10)
                        Case "ReadBufferMission"
                            ReadBufferMission = CType(ServerMission, Network.ReadBufferMission)
                            TCPReadBufferResponse = ReadBufferMission.CreateTCPMissionResponse
                            ' A read mission sends its response only on the pass where it first
                            ' responds. After that it is kept Aliving as a cache for other
                            ' clients' requests.
                            If Not ReadBufferMission.Aliving Then
                                ServerEngine.SendMissionResponse(TCPReadBufferResponse)
                                Threading.Thread.Sleep(10)
                            End If
                            ReadBufferMission.Aliving = True
                            Dim ActualTime As DateTime = Now()
                            diff = ActualTime.Subtract(ReadBufferMission.TimeOfResponse).TotalMilliseconds

                            ' Example: a response at 12:00:00.000 polled at 12:00:01.600 gives
                            ' 1600 ms, which is over 1500, so the mission is discarded.
                            If diff > 1500 Then
                                ReadBufferMission.ToGarbage = True
                            End If
                    End Select
                End If
            Next

            ' Removal is collected first, because removing from mMissions while enumerating it
            ' would disturb the enumeration.
            Dim DeleteList As New Common.Network.Missions

            For Each Mission In mMissions
                If Mission.ToGarbage Then
                    DeleteList.Add(Mission)
                End If
            Next

            For Each Mission In DeleteList
                mMissions.Remove(Mission)
            Next

            Finally
                ' An exception while the queue was being drained would leave the writer lock held.
                ' Releasing it only when held avoids releasing a lock that was already let go
                ' after the drain.
                If mMessagesLocker.IsWriterLockHeld Then mMessagesLocker.ReleaseWriterLock()
                System.Threading.Monitor.Exit(mMissions)
            End Try
        End Sub
        '---------------------------------------------------------------------
    End Class

End Namespace
