' Runs a process-wide alarm engine on top of a TCP link to an IO server. The XML configuration is
' loaded first, and Initialize then builds the shared missions and messages lists, their locks,
' the mission thread and three WinForms timers. ConnectToServer wires the TCPIPAllarm callbacks.
' SYSTEMOPEN and SYSTEMCLOSE events reference-count the systems kept in UpdatingSystems, and each
' open system has polling missions in mMissions. A 200 ms tick turns mission responses into alarm
' and warning events, a 5 s tick saves statuses and sends emails, and another 5 s tick gates SMS
' by time, reconnects, drives reports and sends queued SMS. Where both are taken, SystemLocker is
' acquired before MissionsLocker.
Imports System.IO
Imports CalvoRix.Common.Network
Imports CalvoRix.Common.Resources
Imports CalvoRix.Exceptions
Imports System.Net.Sockets
Imports CalvoRix.Client.AlarmServer
Imports CalvoRix.Client.Network
Imports CalvoRix.Client.Serializer
Imports CalvoRix.IO
Imports System.Net.Mail
Imports CalvoRix.Client.Reports
Imports System.Threading

Namespace Client
''' <summary>
''' Every member is Shared, so the process holds exactly one engine state, and any caller on any
''' thread sees the same collections, locks and configuration.
''' </summary>
Public Class AllarmEngine

    ''' <summary>
    ''' Handler signatures for the Shared events declared below; subscribers attach with AddHandler
    ''' and detach the same way, since Shared events have no instance to drop.
    ''' </summary>
    Public Delegate Sub MessageReceivedEventHandler(ByVal TCPMessage As TCPMessage)
    Public Delegate Sub MessageSentEventHandler(ByVal TCPMessage As TCPMessage)
    Public Delegate Sub EventHappensEventHandler(ByVal [Event] As [Event])
    Public Delegate Sub ServerConnectedEventHandler(ByVal Server As Network.Server)
    Public Delegate Sub ServerDisconnectedEventHandler()
    Public Delegate Sub UserLoginEventHandler(ByVal username As String)
    Public Delegate Sub UserLogoutEventHandler(ByVal username As String)
    Public Delegate Sub CannotOpenSystemEventHandler()
    Public Delegate Sub CanOpenSystemEventHandler(ByVal name As String)


    ''' <summary>
    ''' Open systems, looked up by name through the indexer; onEventReceived and
    ''' SaveOpenSystemsStatus change it only while holding the SystemLocker writer lock.
    ''' </summary>
    Public Shared UpdatingSystems As SystemAllarms = New SystemAllarms

    Public Shared Event MessageReceived As MessageReceivedEventHandler
    Public Shared Event MessageSent As MessageSentEventHandler
    Public Shared Event EventHappens As EventHappensEventHandler
    Public Shared Event ServerConnected As ServerConnectedEventHandler
    Public Shared Event ServerDisconnected As ServerDisconnectedEventHandler
    Public Shared Event UserLogin As UserLoginEventHandler
    Public Shared Event UserLogout As UserLogoutEventHandler
    Public Shared Event CannotOpenSystem As CannotOpenSystemEventHandler
    Public Shared Event CanOpenSystem As CanOpenSystemEventHandler

    ''' <summary>
    ''' Each Tick handler stops its own timer and restarts it at the end, so the interval counts
    ''' from the end of the previous pass. WinForms timers only tick on a thread that runs a message
    ''' loop.
    ''' </summary>
    Private Shared WithEvents mTimer As System.Windows.Forms.Timer
    Private Shared WithEvents mAlarmTimer As System.Windows.Forms.Timer
    Private Shared WithEvents mSMSSchedulerTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Its IODevice is attached and opened in Initialize, and Initialize is called on every server
    ''' connection.
    ''' </summary>
    Private Shared GSMModem As GSMModemDriver = New GSMModemDriver

    ''' <summary>
    ''' Stays Nothing until LoadAllarmConfiguration runs, and Initialize, StartServer,
    ''' ConnectToServer and Close all dereference it.
    ''' </summary>
    Public Shared AllarmConfiguration As AlarmServer.AllarmConfiguration

    ''' <summary>
    ''' Replaced by a new instance on each ConnectToServer call; Connected treats Nothing as
    ''' disconnected.
    ''' </summary>
    Protected Shared mTCPClient As TCPIPAllarm
    ''' <summary>
    ''' Created in Initialize and passed with MissionsLocker to the mission thread, so every access
    ''' here goes through that lock.
    ''' </summary>
    Protected Shared mMissions As Missions
    Protected Shared mMessages As ListMessages
    ''' <summary>
    ''' UpdatingSystem and UpdatingReport together name the one report being collected. ManageReport
    ''' sets and clears them, ReadOk and ReadTimeout fill the report, and CloseSystem drops it when
    ''' its system closes.
    ''' </summary>
    Protected Shared UpdatingSystem As SystemAllarm
    Protected Shared UpdatingReport As HTMLReport
    Protected Shared mMissionThread As MissionAlarmThread
    ''' <summary>
    ''' Host name taken in Initialize, or empty when the lookup fails; used as the Node of the
    ''' events built here.
    ''' </summary>
    Private Shared mName As String = ""



    ''' <summary>
    ''' Shared by every open system. FillBlackList appends the parsed values, duplicates included,
    ''' and RemoveBlackList takes out one occurrence per value, so a value listed by two systems
    ''' survives until both have closed.
    ''' </summary>
    Public Shared BlackList As List(Of Integer) = New List(Of Integer)

    ''' <summary>
    ''' Recomputed on every SMS scheduler tick from the configured GSM start and stop times;
    ''' SaveOpenSystemsStatus skips change detection only when this and EMAILEnabled are both False.
    ''' </summary>
    Public Shared SMSEnabled As Boolean = True
    Public Shared EMAILEnabled As Boolean = True
    ''' <summary>
    ''' Pending SMS items. AddSMSAlarmNotify queues them, and the SMS scheduler removes a system's
    ''' items by ID once ThrowSMS returns True.
    ''' </summary>
    Public Shared SMSNotifications As SMSNotifications = New SMSNotifications


    ''' <summary>
    ''' Initialize replaces MissionsLocker and MessagesLocker with new instances, so they must not
    ''' be held when it runs. A ReaderWriterLock lets the thread holding the writer lock take it
    ''' again, and a reader request from that thread also counts as a writer re-entry, which the
    ''' nested calls below rely on.
    ''' </summary>
    Public Shared MissionsLocker As ReaderWriterLock = New ReaderWriterLock
    Public Shared MessagesLocker As ReaderWriterLock = New ReaderWriterLock
    Public Shared SystemLocker As ReaderWriterLock = New ReaderWriterLock


    ''' <summary>
    ''' Uses the configuration file name resolved by FileResources.
    ''' </summary>
    Public Shared Sub LoadAllarmConfiguration()
        LoadAllarmConfiguration(CalvoRix.Common.Resources.FileResources.FileName(CalvoRix.Common.Resources.FileResources.FileNames.AllarmConfigurationFile))
    End Sub

    ''' <summary>
    ''' If the file is missing, defaults are built and saved through the parameterless
    ''' SaveAllarmConfiguration, so they go to the default file name and not to file.
    ''' DirectoryNotFoundException and deserialization errors propagate to the caller.
    ''' </summary>
    Public Shared Sub LoadAllarmConfiguration(ByVal file As String)
        Dim FileStream As FileStream = Nothing
        Try
            FileStream = New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read)

            Dim X As XmlAllarmConfigurationSerializer = New XmlAllarmConfigurationSerializer()
            AllarmConfiguration = X.Deserialize(FileStream)

        Catch exc As FileNotFoundException
            ' The FileNotFoundException comes from the FileStream constructor, so FileStream is
            ' still Nothing and the Finally has nothing to close.
            CreateDefaultAllarmConfigurationFile()
        Finally
            If Not (FileStream Is Nothing) Then
                FileStream.Close()
            End If
        End Try
    End Sub

    Public Shared Sub SaveAllarmConfiguration()
        SaveAllarmConfiguration(CalvoRix.Common.Resources.FileResources.FileName(CalvoRix.Common.Resources.FileResources.FileNames.AllarmConfigurationFile))
    End Sub

    ''' <summary>
    ''' FileMode.Create truncates an existing file. The stream is opened outside the Try, so if the
    ''' constructor throws there is nothing to close and the exception reaches the caller.
    ''' </summary>
    Public Shared Sub SaveAllarmConfiguration(ByVal [file] As String)
        Dim myFileStream As FileStream = New FileStream(file, FileMode.Create, FileAccess.Write, FileShare.Read)
        Try
            Dim X As XmlAllarmConfigurationSerializer = New XmlAllarmConfigurationSerializer()
            X.Serialize(myFileStream, AllarmConfiguration)
        Finally
            myFileStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sets only these five fields, so every other setting, GSMEnabled among them, keeps whatever
    ''' the AllarmConfiguration constructor gives it; the result is written to disk at once.
    ''' </summary>
    Private Shared Sub CreateDefaultAllarmConfigurationFile()

        AllarmConfiguration = New AlarmServer.AllarmConfiguration()

        AllarmConfiguration.DataServerPath = CalvoRix.Common.Resources.FileResources.PathName(CalvoRix.Common.Resources.FileResources.PathNames.DataServerDefaultPath)
        ' Default listen port used by ConnectToServer, together with IOServerIP, when no
        ' configuration file exists yet.
        AllarmConfiguration.IOServerListenPort = 13
        AllarmConfiguration.IOServerIP = "localhost"
        AllarmConfiguration.IOServerName = "Server"
        AllarmConfiguration.IOServerPath = CalvoRix.Common.Resources.FileResources.PathName(CalvoRix.Common.Resources.FileResources.PathNames.IOServerDefaultPath)

        SaveAllarmConfiguration()
    End Sub

    ''' <summary>
    ''' Assigned as the TCPIPAllarm MessageReceived callback in ConnectToServer, so subscribers run
    ''' on whatever thread the client calls it from.
    ''' </summary>
    Public Shared Sub onMessageReceived(ByVal TCPMessage As TCPMessage)
        RaiseEvent MessageReceived(TCPMessage)

    End Sub

    ''' <summary>
    ''' Events are dropped silently when not connected, so an alarm, email or GSM event raised
    ''' during a disconnection is not sent later. BroadCast True is the only difference from
    ''' SendEventToServer.
    ''' </summary>
    Public Shared Sub SendEventToAll(ByVal newEvent As [Event])
        If (Not Connected()) Then
            Return
        End If
        Dim TcpEvent As TCPEvent = newEvent.CreateTCPMessage()
        TcpEvent.BroadCast = True
        TcpEvent.Connection = mTCPClient.ServerConnection()
        mTCPClient.SendMessage(TcpEvent)
    End Sub

    Public Shared Sub SendEventToServer(ByVal newEvent As [Event])
        If (Not Connected()) Then
            Return
        End If
        Dim TcpEvent As TCPEvent = newEvent.CreateTCPMessage()
        TcpEvent.BroadCast = False
        TcpEvent.Connection = mTCPClient.ServerConnection()
        mTCPClient.SendMessage(TcpEvent)
    End Sub

    ''' <summary>
    ''' The Node comes from ClientEngine.Name(), while the alarm events further down use this
    ''' class's own Name().
    ''' </summary>
    Private Shared Function CreateConnectToServerEvent(ByVal Server As Network.Server) As [Event]
        Dim Event1 As [Event] = New [Event](Common.Network.Event.EventGroup.OTHERS)
        Event1.Type = [Event].TypeOfEvent.INFO
        Event1.Date = Now
        Event1.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.ConnectToServer) & " " & Server.DNS
        Event1.Node = ClientEngine.Name()

        Return Event1
    End Function

    Private Shared Function CreateDisconnectToServerEvent() As [Event]
        Dim Event1 As [Event] = New [Event](Common.Network.Event.EventGroup.OTHERS)
        Event1.Type = [Event].TypeOfEvent.INFO
        Event1.Date = Now
        Event1.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.DisconnectToServer)
        Event1.Node = ClientEngine.Name()

        Return Event1
    End Function

    Private Shared Function CreateLoginEvent(ByVal UserName As String, ByVal Node As String) As [Event]
        Dim Event1 As [Event] = New [Event](Common.Network.Event.EventGroup.LOGIN)
        Event1.Type = [Event].TypeOfEvent.INFO
        Event1.Date = Now
        Event1.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.Login) & " " & UserName
        Event1.Node = Node
        Event1.UserName = UserName

        Return Event1
    End Function

    Private Shared Function CreateLogoutEvent(ByVal UserName As String, ByVal Node As String) As [Event]
        Dim Event1 As [Event] = New [Event](Common.Network.Event.EventGroup.LOGIN)
        Event1.Type = [Event].TypeOfEvent.INFO
        Event1.Date = Now
        Event1.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.Logout) & " " & UserName
        Event1.Node = Node
        Event1.UserName = UserName

        Return Event1
    End Function

    ''' <summary>
    ''' The system name goes into SystemName and the Description, the telephone number into
    ''' Argument, and Notify is SYSTEMOPEN.
    ''' </summary>
    Private Shared Function CreateOpenSystemEvent(ByVal System As CalvoRix.Client.SystemStructure.System, ByVal Node As String) As [Event]
        Dim Event1 As [Event] = New [Event](Common.Network.Event.EventGroup.OTHERS)
        Event1.Type = [Event].TypeOfEvent.INFO
        Event1.Date = Now
        Event1.Notify = [Event].NotifyType.SYSTEMOPEN
        Event1.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.OpenSystem) & " " & System.Name
        Event1.Node = Node
        Event1.Argument = System.TelephoneNumber
        Event1.SystemName = System.Name

        Return Event1
    End Function

    Private Shared Function CreateCloseSystemEvent(ByVal System As CalvoRix.Client.SystemStructure.System, ByVal Node As String) As [Event]
        Dim Event1 As [Event] = New [Event](Common.Network.Event.EventGroup.OTHERS)
        Event1.Type = [Event].TypeOfEvent.INFO
        Event1.Date = Now
        Event1.Notify = [Event].NotifyType.SYSTEMCLOSE
        Event1.SystemName = System.Name
        Event1.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.CloseSystem) & " " & System.Name
        Event1.Node = Node

        Return Event1
    End Function

    ''' <summary>
    ''' ToUpdate is set before the mission enters the shared list, so it is already flagged when the
    ''' mission thread can see it.
    ''' </summary>
    Public Shared Sub SendMission(ByVal m As ClientMission)
        m.ToUpdate = True
        AddMission(m)
    End Sub

    ''' <summary>
    ''' Tag is stored on the mission so RemoveMissions can find it by tag name and UpdateAllTags can
    ''' hand the response back to the tag.
    ''' </summary>
    Public Shared Sub SendWriteBufferMission(ByVal Tag As CalvoRix.Client.SystemStructure.Tag, ByVal Buffer() As Byte, ByVal OkCallBack As ClientMission.OkCallBack, ByVal TimeoutCallBack As ClientMission.TimeOutCallBack)
        Dim m As New Network.WriteBufferMission(Tag.Source, Buffer, OkCallBack, TimeoutCallBack)
        m.Tag = Tag
        m.ToUpdate = True
        AddMission(m)
    End Sub

    Public Shared Sub SendWriteBitMission(ByVal Tag As CalvoRix.Client.SystemStructure.Tag, ByVal NumberOfBit As Byte, ByVal BitStatus As Boolean, ByVal OkCallBack As ClientMission.OkCallBack, ByVal TimeoutCallBack As ClientMission.TimeOutCallBack)
        Dim m As New Network.WriteBitMission(Tag.Source, NumberOfBit, BitStatus, OkCallBack, TimeoutCallBack)
        m.Tag = Tag
        m.ToUpdate = True
        AddMission(m)
    End Sub

    ''' <summary>
    ''' A timeout of -1 waits forever. mMissions exists only after Initialize, so calling this
    ''' earlier fails on Nothing.
    ''' </summary>
    Public Shared Sub AddMission(ByVal Mission As Mission)
        MissionsLocker.AcquireWriterLock(-1)
        mMissions.add(Mission)
        MissionsLocker.ReleaseWriterLock()
    End Sub

    ''' <summary>
    ''' Missions are only flagged ToGarbage, so the list is not changed during enumeration. The For
    ''' Each variable is a ClientMission, so every entry must cast to it. Each name costs one full
    ''' pass over the missions.
    ''' </summary>
    Public Shared Sub RemoveMissions(ByVal TagsName As System.Collections.Specialized.StringCollection)
        Dim name As String
        Dim m As ClientMission
        MissionsLocker.AcquireWriterLock(-1)
        For Each name In TagsName
            For Each m In mMissions
                If (Not m.Tag Is Nothing) Then
                    If (m.Tag.Name = name) Then
                        m.ToGarbage = True
                    End If
                End If
            Next
        Next
        MissionsLocker.ReleaseWriterLock()
    End Sub

    ''' <summary>
    ''' AndAlso short-circuits, so this is False without error before the first ConnectToServer.
    ''' </summary>
    Public Shared ReadOnly Property Connected() As Boolean
        Get
            Return ((Not (mTCPClient) Is Nothing) AndAlso mTCPClient.Connected)
        End Get
    End Property

    Public Shared Function Name() As String
        Return mName
    End Function

    ''' <summary>
    ''' The working directory is set to IOServerPath, so the server resolves relative paths from its
    ''' own folder. Dispose releases only this handle and leaves the started process running. The
    ''' result is True or an exception.
    ''' </summary>
    Public Shared Function StartServer() As Boolean
        Try
            Dim myProcess As Process = New Process()
            myProcess.StartInfo.FileName = System.IO.Path.Combine(AllarmConfiguration.IOServerPath, CalvoRix.Common.Resources.FileResources.FileName(CalvoRix.Common.Resources.FileResources.FileNames.Server))
            myProcess.StartInfo.WorkingDirectory = AllarmConfiguration.IOServerPath
            myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
            myProcess.EnableRaisingEvents = False
            myProcess.Start()
            myProcess.Dispose()
            Return True

        Catch exec As Exception
            Throw exec
        End Try
    End Function

    ''' <summary>
    ''' Each call builds a new client. The messages list and its lock are set before Start, and all
    ''' four callbacks are assigned before the connect call. Only NotResolveServerException closes
    ''' the new client before being rethrown; any other exception propagates with the client left as
    ''' created. The SMS scheduler calls this every tick while disconnected.
    ''' </summary>
    Public Shared Sub ConnectToServer()
        Try
            mTCPClient = New TCPIPAllarm(AllarmConfiguration.IOServerListenPort, AllarmConfiguration.IOServerIP)
            mTCPClient.SetMessagesLocker(mMessages, MessagesLocker)
            mTCPClient.Start()
            mTCPClient.MessageReceived = AddressOf onMessageReceived
            mTCPClient.ServerConnected = AddressOf OnServerConnected
            mTCPClient.EventReceived = AddressOf onEventReceived
            mTCPClient.ServerDisconnected = AddressOf OnServerDisconnected
            mTCPClient.ConnectToServer()

        Catch exc As NotResolveServerException
            mTCPClient.Close()
            Throw exc
        End Try
    End Sub

    ''' <summary>
    ''' Raises EventHappens locally, but not ServerDisconnected, which comes only through the
    ''' OnServerDisconnected callback. mTCPClient must already exist.
    ''' </summary>
    Public Shared Sub DisconnectToServer()
        mTCPClient.DisconnectToServer()
        RaiseEvent EventHappens(CreateDisconnectToServerEvent())
    End Sub

    Private Shared Sub OnServerDisconnected()
        RaiseEvent ServerDisconnected()
        RaiseEvent EventHappens(CreateDisconnectToServerEvent())
    End Sub

    ''' <summary>
    ''' Runs on every connection, reconnections included, so the modem is initialized again each
    ''' time. mGSMOk follows the latest attempt and gates ThrowSMS. The GSM events are raised after
    ''' connecting, when SendEventToAll can send them.
    ''' </summary>
    Private Shared Sub OnServerConnected(ByVal Server As Network.Server)
        RaiseEvent ServerConnected(Server)
        RaiseEvent EventHappens(CreateConnectToServerEvent(Server))

        ' Initialize sets GSMEnabled to False when the serial device could not be opened, and this
        ' block is then skipped.
        If (AllarmConfiguration.GSMEnabled) Then
            If (GSMModem.Initialize()) Then
                ThrowGSMOK()
                mGSMOk = True
            Else
                ThrowGSMFailed()
                mGSMOk = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the configuration directory is missing. A missing file becomes
    ''' SystemNotExistsException, and any other failure, parse errors included, becomes
    ''' SystemCorruptsException without the original exception.
    ''' </summary>
    Public Shared Function LoadSystem(ByVal name As String) As CalvoRix.Client.SystemStructure.System
        Dim System1 As CalvoRix.Client.SystemStructure.System = Nothing
        Dim myUrl As String = SystemAllarm.ConfigurationURLByName(name)
        Dim directory As DirectoryInfo = New DirectoryInfo(myUrl)
        ' Exit Function here returns the default value, Nothing, which OpenSystem checks.
        If (Not directory.Exists()) Then Exit Function
        Dim FileStream As FileStream = Nothing
        Try
            FileStream = New FileStream(SystemAllarm.ConfigurationFileByName(name), FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim X As XmlSystemSerializer = New XmlSystemSerializer()
            System1 = XmlSystemSerializer.Deserialize(FileStream, True)

        Catch exc As FileNotFoundException
            Throw New SystemNotExistsException()

        Catch exc1 As Exception
            Throw New SystemCorruptsException()

        Finally
            If Not FileStream Is Nothing Then
                FileStream.Close()
            End If
        End Try
        Return System1
    End Function

    ''' <summary>
    ''' Parses a comma list of hexadecimal Int16 values. For example "1A,FF" adds 26 and 255, and
    ''' "FFFF" adds -1 because base-16 conversion to Int16 keeps the sign bit. An entry that does
    ''' not parse throws a FormatException, and the entries before it stay added.
    ''' </summary>
    Public Shared Sub FillBlackList(ByVal black As String)
        ' Or does not short-circuit, but VB's = treats Nothing as an empty string, so a Nothing
        ' argument reaches Clear without error. An empty argument empties the whole shared list,
        ' not only this system's entries.
        If (black Is Nothing Or black = "") Then
            BlackList.Clear()
            Exit Sub
        End If
        Dim array() As String = black.Split(New Char() {","c})
        Dim i As Integer
        For i = 0 To array.Length - 1
            BlackList.Add(Convert.ToInt16(array(i), 16))
        Next
    End Sub

    ''' <summary>
    ''' Mirrors FillBlackList: each listed value removes one matching occurrence. CloseSystem calls
    ''' it, so closing a system with an empty black list clears the entries of every other system
    ''' too.
    ''' </summary>
    Public Shared Sub RemoveBlackList(ByVal black As String)
        If (black Is Nothing Or black = "") Then
            BlackList.Clear()
            Exit Sub
        End If
        Dim array() As String = black.Split(New Char() {","c})
        Dim i As Integer
        For i = 0 To array.Length - 1
            If (BlackList.Contains(Convert.ToInt16(array(i), 16))) Then
                BlackList.Remove(Convert.ToInt16(array(i), 16))
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns Nothing when the configuration directory is missing. A status file that is missing
    ''' or cannot be read gives the statuses of a new SystemAllarm instead, so the caller cannot
    ''' tell a failure from an empty history.
    ''' </summary>
    Public Shared Function LoadSystemStatus(ByVal name As String) As AlarmServer.AlarmStatuses
        Dim System1 As SystemAllarm = Nothing
        Dim myUrl As String = SystemAllarm.ConfigurationURLByName(name)
        Dim directory As DirectoryInfo = New DirectoryInfo(myUrl)
        If (Not directory.Exists()) Then Exit Function
        Dim FileStream As FileStream = Nothing
        Try
            FileStream = New FileStream(SystemAllarm.StatusFileByName(name), FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim X As XmlAlarmSystemSerializer = New XmlAlarmSystemSerializer()
            System1 = XmlAlarmSystemSerializer.Deserialize(FileStream)
        Catch exc As FileNotFoundException
            System1 = New SystemAllarm()
        Catch exc As Exception
            System1 = New SystemAllarm()
        Finally
            If Not FileStream Is Nothing Then
                FileStream.Close()
            End If
        End Try
        Return System1.AlarmStatuses
    End Function

    ''' <summary>
    ''' Returns without writing when the system or its configuration directory is missing. Any error
    ''' during serialization or copying is swallowed, so a failed save leaves the previous status
    ''' file and the caller is not told.
    ''' </summary>
    Public Shared Sub SaveSystemStatus(ByRef systemtosave As SystemAllarm)
        If (systemtosave Is Nothing) Then Exit Sub
        Dim myUrl As String = SystemAllarm.ConfigurationURLByName(systemtosave.Name)
        Dim directory As DirectoryInfo = New DirectoryInfo(myUrl)
        If (Not directory.Exists()) Then Exit Sub
        ' Serializes into a sibling file whose name has a trailing "$", copies it over StatusFile
        ' with overwrite, and then deletes it.
        Dim fileStream As FileStream = New FileStream(systemtosave.StatusFile & "$", FileMode.Create, FileAccess.Write, FileShare.Read)
        Dim XmlAllarmSystemSerializer As XmlAlarmSystemSerializer = New XmlAlarmSystemSerializer()
        Try
            XmlAllarmSystemSerializer.Serialize(fileStream, systemtosave)
            Dim file As FileInfo = New FileInfo(systemtosave.StatusFile & "$")
            file.CopyTo(systemtosave.StatusFile, True)
            ' The stream still holds the temporary file open and does not share delete, so it is
            ' closed before Delete; the second Close in the Finally has no effect.
            fileStream.Close()
            file.Delete()
        Catch exc As Exception

        Finally
            fileStream.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Dispatches the notify events from TCPIPAllarm. Open and close counts are kept in
    ''' SystemAllarm.Clients. For example, two clients opening "Plant" give Clients 2; the first
    ''' close leaves 1 and the system stays loaded, and the second close reaches 0 and CloseSystem
    ''' unloads it.
    ''' </summary>
    Public Shared Sub onEventReceived(ByVal [Event] As [Event])
        Dim clientConnectionID As Integer = [Event].ConnectionID
        Select Case [Event].Notify
            Case Common.Network.Event.NotifyType.COMINITIALIZED
                RaiseEvent CanOpenSystem([Event].Argument)
            Case Common.Network.Event.NotifyType.COMINITIALIZEDFAILED
                RaiseEvent CannotOpenSystem()
            Case Common.Network.Event.NotifyType.SYSTEMOPEN
                ' The Argument is trimmed, so names are matched without surrounding spaces in both
                ' the open and close cases.
                Dim Systemname As String = [Event].Argument.Trim
                SystemLocker.AcquireWriterLock(-1)
                If (UpdatingSystems.Contains(Systemname) = False) Then
                    ' Only a system that ClientEngine knows is loaded. An unknown name changes
                    ' nothing, and a load failure ends in ThrowError without registering the
                    ' system.
                    If (ClientEngine.SystemExists(Systemname) = True) Then
                        Try
                            Dim System As SystemAllarm = OpenSystem(Systemname)
                            If (System Is Nothing = False) Then
                                System.Clients = 1
                            Else
                                ThrowError()
                            End If
                        Catch exc As Exception
                            ThrowError()
                        End Try
                    End If
                Else
                    UpdatingSystems(Systemname).Clients += 1
                End If
                SystemLocker.ReleaseWriterLock()
            Case Common.Network.Event.NotifyType.SYSTEMCLOSE
                Dim Systemname As String = [Event].Argument.Trim
                SystemLocker.AcquireWriterLock(-1)
                ' A name the indexer returns Nothing for is ignored, so a close for a system not
                ' open here does no harm. CloseSystem then re-enters SystemLocker through
                ' SaveOpenSystemsStatus on this same thread.
                Dim newSystemAllarm As SystemAllarm = UpdatingSystems(Systemname)
                If Not newSystemAllarm Is Nothing Then
                    newSystemAllarm.Clients -= 1
                    CloseSystem(newSystemAllarm)
                End If
                SystemLocker.ReleaseWriterLock()
        End Select
    End Sub

    ''' <summary>
    ''' MessageSent is raised only after a real send; when disconnected the message is dropped and
    ''' nothing is raised.
    ''' </summary>
    Public Shared Sub SendMessage(ByVal Message As TCPMessage)
        If (Connected()) Then
            Message.Connection = mTCPClient.ServerConnection
            mTCPClient.SendMessage(Message)
            RaiseEvent MessageSent(Message)
        End If
    End Sub

    ''' <summary>
    ''' Builds the runtime alarm state for a system. It makes one AlarmStatus per tag flagged
    ''' Allarm, restores persisted values by tag name, copies tags, signalations and black list,
    ''' loads reports, creates polling missions and registers the system. Any exception returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function OpenSystem(ByVal name As String) As AlarmServer.SystemAllarm
        Try
            Dim myNewSystem As CalvoRix.Client.SystemStructure.System = LoadSystem(name)
            If (myNewSystem Is Nothing) Then
                Return Nothing
            End If

            Dim statuses As AlarmStatuses = LoadSystemStatus(name)

            Dim newSystemAllarm As SystemAllarm = New SystemAllarm()

            newSystemAllarm.AlarmStatuses = New AlarmStatuses()
            Dim newAlarmStatus As AlarmStatus
            Dim currentAlarmStatus As AlarmStatus
            Dim currentTag As CalvoRix.Client.SystemStructure.Tag

            For Each currentTag In myNewSystem.Tags
                If currentTag.Allarm Then
                    newAlarmStatus = New AlarmStatus()
                    newAlarmStatus.TagName = currentTag.Name
                    newAlarmStatus.SMSNotify = currentTag.SMSAllarm
                    newAlarmStatus.EmailNotify = currentTag.EmailAllarm
                    newSystemAllarm.AlarmStatuses.Add(newAlarmStatus)
                End If
            Next

            ' Persisted flags and dates are matched by TagName, so a tag renamed in the
            ' configuration starts cleared. A tag with no saved entry starts with its alarm and
            ' notified flags False.
            If (Not statuses Is Nothing) Then
                For Each newAlarmStatus In newSystemAllarm.AlarmStatuses
                    currentAlarmStatus = statuses(newAlarmStatus.TagName)
                    If (Not currentAlarmStatus Is Nothing) Then
                        newAlarmStatus.Alarm = currentAlarmStatus.Alarm
                        newAlarmStatus.AlarmSMSNotified = currentAlarmStatus.AlarmSMSNotified
                        newAlarmStatus.AlarmEmailNotified = currentAlarmStatus.AlarmEmailNotified
                        newAlarmStatus.DateEmailNotification = currentAlarmStatus.DateEmailNotification
                        newAlarmStatus.DateNotification = currentAlarmStatus.DateNotification
                    Else
                        newAlarmStatus.Alarm = False
                        newAlarmStatus.AlarmSMSNotified = False
                        newAlarmStatus.AlarmEmailNotified = False
                    End If
                Next
            End If

            newSystemAllarm.Name = myNewSystem.Name
            newSystemAllarm.Tags = myNewSystem.Tags
            newSystemAllarm.Signalations = myNewSystem.Signalations
            ' FillBlackList adds this system's entries to the shared list; CloseSystem removes
            ' them through the stored BlackList string.
            FillBlackList(myNewSystem.BlackPLCList)
            newSystemAllarm.BlackList = myNewSystem.BlackPLCList
            HTMLReport.LoadReports(myNewSystem, newSystemAllarm)
            ' Polling missions use newSystemAllarm.ID, the same key GarbagePollingMissions removes
            ' by when the system closes.
            CreatePollingMissions(newSystemAllarm)
            UpdatingSystems.add(newSystemAllarm)
            myNewSystem = Nothing

            Dim currentAAlarmStatus As AlarmStatus
            ' The restored state is copied back onto the tags. A tag already alarmed and notified
            ' before a restart therefore has AlarmNotify True, and UpdateAllTags does not raise
            ' that alarm a second time.
            For Each currentAAlarmStatus In newSystemAllarm.AlarmStatuses
                Dim currentTagAsp As CalvoRix.Client.SystemStructure.Tag = newSystemAllarm.Tags(currentAAlarmStatus.TagName)
                currentTagAsp.AlarmNotify = currentAAlarmStatus.AlarmSMSNotified
                currentTagAsp.AlarmStatus = currentAAlarmStatus.Alarm
            Next
            Return newSystemAllarm
        Catch exc As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does nothing while Clients is above zero. At zero or below it removes the black list
    ''' entries, drops a pending report of this system so later ReadOk and ReadTimeout calls return
    ''' early, unregisters the system and discards its missions.
    ''' </summary>
    Public Shared Sub CloseSystem(ByVal System As SystemAllarm)
        If System.Clients <= 0 Then
            Monitor.Enter(System)
            RemoveBlackList(System.BlackList)
            If UpdatingReport IsNot Nothing AndAlso UpdatingSystem Is System Then
                UpdatingReport = Nothing
            End If
            Monitor.Exit(System)
            UpdatingSystems.remove(System.Name)
            GarbagePollingMissions(System.ID)
            ' The system has already left UpdatingSystems, so this save writes only the systems
            ' still open and not the last state of the one being closed.
            SaveOpenSystemsStatus()
        End If
    End Sub

    Public Shared Sub ThrowError()

    End Sub

    ''' <summary>
    ''' Every 5 s it persists alarm states, and through SaveOpenSystemsStatus it also queues SMS
    ''' items and sends the pending emails.
    ''' </summary>
    Private Shared Sub mAlarmTimer_Elapsed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mAlarmTimer.Tick
        mAlarmTimer.Stop()
        SaveOpenSystemsStatus()
        mAlarmTimer.Start()
    End Sub

    ''' <summary>
    ''' Runs under the SystemLocker writer lock in three steps. Live tag flags are first copied into
    ''' each AlarmStatus. They are then compared with the status file saved on the previous pass, to
    ''' queue SMS items and send emails. Finally every open system is saved, which makes this pass's
    ''' state the baseline for the next comparison.
    ''' </summary>
    Public Shared Sub SaveOpenSystemsStatus()

        SystemLocker.AcquireWriterLock(-1)

        For Each s As SystemAllarm In UpdatingSystems
            Dim currentTag As CalvoRix.Client.SystemStructure.Tag = Nothing

            For Each currentTag In s.Tags
                If (currentTag.Allarm = True) Then
                    Dim a As AlarmStatus = s.AlarmStatuses(currentTag.Name)
                    a.Alarm = currentTag.AlarmStatus
                    a.AlarmSMSNotified = currentTag.AlarmNotify
                End If
            Next

            ' SMS: an entry whose Alarm differs from the file, or with no file entry, is queued.
            ' Email: sent when Alarm differs, or when it is equal but the saved AlarmEmailNotified
            ' is False. A failed email is therefore retried every pass until one succeeds, and a
            ' tag with no file entry gets an email whatever its state.
            If (SMSEnabled = True Or EMAILEnabled = True) Then

                Dim currentAlarmStatuses As AlarmStatuses = LoadSystemStatus(s.Name)
                If (Not currentAlarmStatuses Is Nothing) Then
                    For Each newStatus As AlarmStatus In s.AlarmStatuses
                        If newStatus.SMSNotify = True Then
                            ' For example, a tag turning on reads Alarm False from the file and
                            ' True live, so an SMS is queued and an email sent. On the next pass
                            ' both are True, so nothing more is sent unless the email had failed.
                            Dim currentStatus As AlarmStatus = currentAlarmStatuses(newStatus.TagName)
                            If (Not currentStatus Is Nothing) Then
                                If (currentStatus.Alarm <> newStatus.Alarm) Then
                                    newStatus.AlarmEmailNotified = False
                                    AddSMSAlarmNotify(newStatus, s.Name)
                                End If
                            Else
                                newStatus.AlarmEmailNotified = False
                                AddSMSAlarmNotify(newStatus, s.Name)
                            End If
                        End If
                        If newStatus.EmailNotify = True Then
                            Dim currentStatus As AlarmStatus = currentAlarmStatuses(newStatus.TagName)
                            If (Not currentStatus Is Nothing) Then
                                If (currentStatus.Alarm <> newStatus.Alarm Or (currentStatus.Alarm = newStatus.Alarm And currentStatus.AlarmEmailNotified = False)) Then
                                    ' The AlarmEmailNotified that gets persisted is the one on
                                    ' newStatus, which SendAlarmEmail sets; this file copy is
                                    ' discarded after the pass.
                                    currentStatus.AlarmEmailNotified = False
                                    SendAlarmEmail(newStatus, s.Tags(newStatus.TagName), s.Name)
                                End If
                            Else
                                SendAlarmEmail(newStatus, s.Tags(newStatus.TagName), s.Name)
                            End If
                        End If
                    Next
                End If
            End If

        Next

        ' Saving happens after all comparisons, so each LoadSystemStatus above read the state from
        ' the previous pass.
        For Each s As SystemAllarm In UpdatingSystems
            SaveSystemStatus(s)
        Next

        SystemLocker.ReleaseWriterLock()

    End Sub

    ''' <summary>
    ''' Recipients are the signalations marked IsEmail. With none it returns early, leaving
    ''' AlarmEmailNotified unchanged so the next pass tries again. Any failure, including an unknown
    ''' system name or a malformed address, goes to the Catch, which marks the email as not sent and
    ''' broadcasts a warning.
    ''' </summary>
    Public Shared Sub SendAlarmEmail(ByRef p As AlarmStatus, ByVal tag As CalvoRix.Client.SystemStructure.Tag, ByVal systemname As String)
        Try
            Dim MailMessage As MailMessage = New MailMessage()
            p.EmailRecipents = ""
            Dim alarmSystem As SystemAllarm = UpdatingSystems(systemname)
            p.System = systemname
            Dim currentSignalation As CalvoRix.Client.SystemStructure.Signalation = Nothing
            For Each currentSignalation In alarmSystem.Signalations
                If (currentSignalation.IsEmail) Then
                    MailMessage.To.Add(currentSignalation.Address)
                    p.EmailRecipents += currentSignalation.Address & " "
                End If
            Next
            If (MailMessage.To.Count() = 0) Then Exit Sub
            Dim MailAddress As MailAddress = New MailAddress(AllarmConfiguration.SenderEmail, "CalvoRix.NET")
            MailMessage.From = New MailAddress(AllarmConfiguration.SenderEmail)
            MailMessage.BodyEncoding = System.Text.Encoding.UTF32
            MailMessage.Body = "CalvoRix.NET Alarm Dispatcher" & vbCrLf
            MailMessage.Body += "-------------------------------------------------" & vbCrLf
            MailMessage.Body += "Sistema:" & alarmSystem.Name & vbCrLf
            MailMessage.Body += "Descrizione Allarme:" & tag.Description & vbCrLf
            MailMessage.Body += "Variabile:" & tag.Name() & vbCrLf

            ' Priority and subject are set only for digital tags. ThrowAllarm 1 takes AlarmStatus
            ' True as the alarm case, with high priority and logic state 1; any other value takes
            ' AlarmStatus False as the alarm case, with logic state 0. The opposite state gets the
            ' normal-priority return text.
            If (TypeOf tag Is CalvoRix.Client.SystemStructure.DigitalTag) Then
                If (CType(tag, CalvoRix.Client.SystemStructure.DigitalTag).ThrowAllarm = 1) Then
                    If (tag.AlarmStatus = True) Then
                        MailMessage.Priority = MailPriority.High
                        MailMessage.Subject = "Allarme - " & alarmSystem.Name & " (" & tag.Description & ")"
                        MailMessage.Body += "Stato: Allarme " & vbCrLf
                        MailMessage.Body += "Stato Logico: 1" & vbCrLf
                    Else
                        MailMessage.Priority = MailPriority.Normal
                        MailMessage.Subject = "Rientro Allarme - " & alarmSystem.Name & " (" & tag.Description & ")"
                        MailMessage.Body += "Stato: Allarme Rientrato" & vbCrLf
                        MailMessage.Body += "Stato Logico: 0" & vbCrLf
                    End If
                Else
                    If (tag.AlarmStatus = False) Then
                        MailMessage.Priority = MailPriority.High
                        MailMessage.Subject = "Allarme - " & alarmSystem.Name & " (" & tag.Description & ")"
                        MailMessage.Body += "Stato: Allarme" & vbCrLf
                        MailMessage.Body += "Stato Logico: 0" & vbCrLf
                    Else
                        MailMessage.Priority = MailPriority.Normal
                        MailMessage.Subject = "Rientro Allarme - " & alarmSystem.Name & " (" & tag.Description & ")"
                        MailMessage.Body += "Stato: Allarme Rientrato" & vbCrLf
                        MailMessage.Body += "Stato Logico: 1" & vbCrLf
                    End If
                End If
            End If
            MailMessage.Body += "-------------------------------------------------" & vbCrLf
            MailMessage.Body += System.DateTime.Now.ToShortDateString() & "  "
            MailMessage.Body += System.DateTime.Now.ToLongTimeString() & vbCrLf & vbCrLf
            MailMessage.Body += "-------------------------------------------------" & vbCrLf
            MailMessage.Body += "Non rispondere a questa email" & vbCrLf
            MailMessage.Body += System.Windows.Forms.Application.ProductName & vbCrLf
            MailMessage.Body += System.Windows.Forms.Application.CompanyName & vbCrLf
            MailMessage.Body += "-------------------------------------------------" & vbCrLf
            ' Port 25 with a 20000 ms timeout. The send is synchronous and runs under the
            ' SystemLocker writer lock taken by SaveOpenSystemsStatus, so other lock users wait
            ' while it runs.
            Dim mailSmtp As SmtpClient = New SmtpClient(AllarmConfiguration.SMTPServer, 25)
            ' The default network credentials are used only when both the user name and the
            ' password are empty; otherwise both are sent as given.
            If (AllarmConfiguration.UserName = "" And AllarmConfiguration.Password = "") Then
                mailSmtp.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials()
            Else
                mailSmtp.Credentials = New System.Net.NetworkCredential(AllarmConfiguration.UserName, AllarmConfiguration.Password)
            End If
            mailSmtp.DeliveryMethod = SmtpDeliveryMethod.Network
            mailSmtp.Timeout = 20000
            mailSmtp.Host = AllarmConfiguration.SMTPServer
            mailSmtp.Send(MailMessage)
            ' Set only after Send returns, and persisted at the end of SaveOpenSystemsStatus; that
            ' is what stops the retry.
            p.AlarmEmailNotified = True
            p.DateEmailNotification = System.DateTime.Now

            Dim clientEvent As CalvoRix.Common.Network.Event = New Common.Network.Event(Common.Network.Event.EventGroup.OTHERS)
            clientEvent.Type = Common.Network.Event.TypeOfEvent.INFO
            clientEvent.Date = Now
            clientEvent.Node = Name()
            clientEvent.SystemName = p.System
            clientEvent.Description = "Email di notifica allarmi inviata verso indirizzo/i " + p.EmailRecipents

            SendEventToAll(clientEvent)

        Catch exc As Exception

            p.AlarmEmailNotified = False
            p.DateEmailNotification = System.DateTime.Now

            Dim clientEvent1 As CalvoRix.Common.Network.Event = New Common.Network.Event(Common.Network.Event.EventGroup.OTHERS)
            clientEvent1.Type = Common.Network.Event.TypeOfEvent.WARNING
            clientEvent1.Date = Now
            clientEvent1.Node = Name()
            clientEvent1.SystemName = p.System
            clientEvent1.Description = "Errore invio email di notifica allarmi. " & exc.Message

            SendEventToAll(clientEvent1)

        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Sends a filled report to a semicolon-separated list, so "a@x;b@y" gives two recipients. A
    ''' trailing ";" produces an empty entry that MailAddressCollection rejects, which ends in the
    ''' Catch. The subject uses UpdatingSystem, which ManageReport has set when it calls this.
    ''' </summary>
    Public Shared Sub SendReportEmail(ByVal report As HTMLReport, ByVal recipients As String)
        Dim MailMessage As MailMessage
        Dim i As Integer

        Try

            Dim rec() As String = recipients.Split(";"c)
            MailMessage = New MailMessage()
            MailMessage.IsBodyHtml = True
            MailMessage.BodyEncoding = System.Text.Encoding.UTF32

            For i = 0 To rec.Count - 1
                MailMessage.To.Add(rec(i))
            Next

            Dim MailAddress As MailAddress = New MailAddress(AllarmConfiguration.SenderEmail, "CalvoRix.NET")
            MailMessage.From = New MailAddress(AllarmConfiguration.SenderEmail)
            MailMessage.BodyEncoding = System.Text.Encoding.Unicode
            MailMessage.Subject = UpdatingSystem.Name & "(Report:" & report.Name & ")"
            MailMessage.Body = report.FilledHtml

            Dim mailSmtp As SmtpClient = New SmtpClient(AllarmConfiguration.SMTPServer, 25)

            If (AllarmConfiguration.UserName = "" And AllarmConfiguration.Password = "") Then
                mailSmtp.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials()
            Else
                mailSmtp.Credentials = New System.Net.NetworkCredential(AllarmConfiguration.UserName, AllarmConfiguration.Password)
            End If

            mailSmtp.DeliveryMethod = SmtpDeliveryMethod.Network
            mailSmtp.Timeout = 20000
            mailSmtp.Host = AllarmConfiguration.SMTPServer
            mailSmtp.Send(MailMessage)
            ' Delivered and LastDeliver drive the once-a-day rule in ManageReport. Failure leaves
            ' Delivered False, so the next completed fill after the deliver time tries again.
            report.Delivered = True
            report.LastDeliver = System.DateTime.Now

            Dim clientEvent As CalvoRix.Common.Network.Event = New Common.Network.Event(Common.Network.Event.EventGroup.OTHERS)
            clientEvent.Type = Common.Network.Event.TypeOfEvent.INFO
            clientEvent.Date = Now
            clientEvent.Node = Name()
            clientEvent.SystemName = UpdatingSystem.Name
            clientEvent.Description = "Email report inviata verso indirizzo/i " + recipients
            SendEventToAll(clientEvent)

        Catch exc As Exception

            report.Delivered = False

            Dim clientEvent1 As CalvoRix.Common.Network.Event = New Common.Network.Event(Common.Network.Event.EventGroup.OTHERS)
            clientEvent1.Type = Common.Network.Event.TypeOfEvent.WARNING
            clientEvent1.Date = Now
            clientEvent1.Node = Name()
            clientEvent1.SystemName = UpdatingSystem.Name
            clientEvent1.Description = "Errore invio email di notifica report. " & exc.Message
            SendEventToAll(clientEvent1)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Queues one SMS item holding the alarm state and the tag description at call time. It is
    ''' called under the SystemLocker writer lock, and the reader request is then counted as a
    ''' writer re-entry.
    ''' </summary>
    Public Shared Sub AddSMSAlarmNotify(ByVal status As AlarmStatus, ByVal systemname As String)

        SystemLocker.AcquireReaderLock(-1)

        Dim m As SMSAlarmNotify = New SMSAlarmNotify()
        Dim s As SystemAllarm = UpdatingSystems(systemname)
        m.SystemName = systemname
        m.Alarm = status.Alarm
        m.Description = s.Tags(status.TagName).Description
        SMSNotifications.Add(m)

        SystemLocker.ReleaseReaderLock()
    End Sub


    ''' <summary>
    ''' The TCP client is disconnected and closed only while connected. The mission thread is
    ''' stopped and joined, so this blocks until that thread ends. AllarmConfiguration must be
    ''' loaded, since GSMEnabled is read.
    ''' </summary>
    Public Shared Sub Close()
        If Connected() Then
            If (Not mTCPClient Is Nothing) Then
                mTCPClient.DisconnectToServer()
                mTCPClient.Close()
            End If
        End If

        If Not mMissionThread Is Nothing Then
            mMissionThread.Stop()
            mMissionThread.Join()
        End If

        If AllarmConfiguration.GSMEnabled Then
            If Not GSMModem.IODevice Is Nothing Then
                GSMModem.IODevice.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Must run after LoadAllarmConfiguration and before AddMission or ConnectToServer, which use
    ''' the lists and locks created here. It must also run on a thread with a message loop, because
    ''' the WinForms timers tick there.
    ''' </summary>
    Public Shared Sub Initialize()
        Try
            mName = System.Net.Dns.GetHostName()
        Catch
            mName = ""
        End Try
        If AllarmConfiguration.GSMEnabled Then
            Try
                Dim SerialDevice As SerialDevice = New SerialDevice()
                GSMModem.IODevice = SerialDevice
                GSMModem.IODevice.Configure(AllarmConfiguration.GSMConfiguration)
                GSMModem.IODevice.Open()
            Catch
                ' A serial open failure turns GSM off for the session, so OnServerConnected and
                ' Close skip the modem afterwards.
                AllarmConfiguration.GSMEnabled = False
            End Try
        End If

        mTimer = New System.Windows.Forms.Timer
        mTimer.Enabled = True
        mTimer.Interval = 200

        ClientEngine.Type = ClientEngine.TypeOfClientEngine.ServerAllarm
        ClientEngine.ClientConfiguration = New ClientConfiguration()
        ClientEngine.ClientConfiguration.DataServerPath = AllarmConfiguration.DataServerPath

        ' New locks and lists are handed to the mission thread below; ConnectToServer later passes
        ' the same mMessages and MessagesLocker to the TCP client.
        MissionsLocker = New ReaderWriterLock
        MessagesLocker = New ReaderWriterLock
        mMissions = New Missions
        mMessages = New ListMessages

        mMissionThread = New MissionAlarmThread(20)
        mMissionThread.SetThreadName("Mission Thread")
        mMissionThread.SetMissionsLocker(mMissions, MissionsLocker)
        mMissionThread.SetMessagesLocker(mMessages, MessagesLocker)
        mMissionThread.Start()

        mAlarmTimer = New System.Windows.Forms.Timer
        mAlarmTimer.Interval = 5000
        mAlarmTimer.Start()

        mSMSSchedulerTimer = New System.Windows.Forms.Timer
        mSMSSchedulerTimer.Interval = 5000
        mSMSSchedulerTimer.Start()

    End Sub


    ''' <summary>
    ''' Runs UpdateAllTags every 200 ms on the UI thread; UpdateAllTags also stops and restarts the
    ''' timer itself.
    ''' </summary>
    Private Shared Sub mTimer_Elapsed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTimer.Tick
        mTimer.Stop()
        UpdateAllTags()
        mTimer.Start()
    End Sub

    ''' <summary>
    ''' Creates one polling mission per tag that has a source. Each carries the system ID for
    ''' GarbagePollingMissions and starts Invalid, and UpdateAllTags ignores a mission while Invalid
    ''' stays True.
    ''' </summary>
    Public Shared Sub CreatePollingMissions(ByVal System As SystemAllarm)
        Dim Tags As SystemStructure.Tags = System.Tags
        Dim Tag As SystemStructure.Tag
        Dim Mission As ClientMission

        For Each Tag In Tags
            If (Tag.HasSource() = True) Then
                Mission = Tag.CreatePollingMission()
                If Not Mission Is Nothing Then
                    Mission.SystemID = System.ID
                    Mission.ToUpdate = True
                    Mission.Polling = True
                    Mission.Invalid = True
                    AddMission(Mission)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Matches are collected first and removed afterwards, because removing during the For Each
    ''' would change the list being enumerated. Every mission with that SystemID goes, whatever its
    ''' kind.
    ''' </summary>
    Public Shared Sub GarbagePollingMissions(ByVal SystemID As Integer)
        MissionsLocker.AcquireWriterLock(-1)
        Dim m As ClientMission
        Dim ms As Missions = New Missions
        For Each m In mMissions
            If (m.SystemID = SystemID) Then
                ms.Add(m)
            End If
        Next

        For Each m In ms
            mMissions.Remove(m)
        Next
        MissionsLocker.ReleaseWriterLock()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread every 200 ms and evaluates only missions with a new response
    ''' (UpdateData and Responsed). Clearing UpdateData makes each response count once. The
    ''' MissionsLocker writer lock is held for the whole pass, inside the SystemLocker writer lock
    ''' that ThrowAlarm and AlarmReenter take again: the order onEventReceived takes them in.
    ''' </summary>
    Private Shared Sub UpdateAllTags()

        Dim alarm As Boolean = False
        Dim Mission As ClientMission
        Dim Tag As SystemStructure.Tag
        Dim warning As Boolean = False
        mTimer.Stop()


        SystemLocker.AcquireWriterLock(-1)
        MissionsLocker.AcquireWriterLock(-1)
        For Each Mission In mMissions
            If Not Mission.Invalid And Not Mission.Tag Is Nothing Then
                If Mission.UpdateData And Mission.Responsed Then
                    Mission.UpdateData = False
                    ' The tag takes in the mission's response before its Value is examined below.
                    CType(Mission.Tag, SystemStructure.Tag).GetMission(Mission)
                    Tag = CType(Mission.Tag, SystemStructure.Tag)
                    alarm = False
                    warning = False


                    If (TypeOf (Tag) Is SystemStructure.DigitalTag) Then
                        Dim digitag As SystemStructure.DigitalTag = CType(Tag, SystemStructure.DigitalTag)
                        digitag.AlarmDescription = digitag.Description
                        ' ThrowAllarm 0 raises the alarm when Value is False; any other value
                        ' raises it when Value is True.
                        If digitag.ThrowAllarm = 0 Then
                            If (digitag.Value = False) Then
                                alarm = True
                            End If
                            digitag.AlarmDescription = StringResources.StringName(StringResources.StringNames.Alarm1To0)
                        Else
                            If (digitag.Value = True) Then
                                alarm = True
                            End If
                            digitag.AlarmDescription = StringResources.StringName(StringResources.StringNames.Alarm0To1)
                        End If
                    End If

                    If (TypeOf (Tag) Is SystemStructure.NumericTag) Then
                        Dim numerictag As SystemStructure.NumericTag = CType(Tag, SystemStructure.NumericTag)
                        numerictag.CalcFormula()
                        Dim value As Double = numerictag.Value
                        ' Thresholds count only when Max is greater than Min, so equal values such
                        ' as 0 and 0 disable the check. For example, with Min 10 and Max 50, a
                        ' value of 55 gives an alarm described as "...55>50", and 5 gives
                        ' "...5<10". Readings that are out of range are skipped.
                        If numerictag.AllarmThresholdMaxValue > numerictag.AllarmThresholdMinValue Then
                            If Not numerictag.IsOutOfRange() Then
                                If (value > numerictag.AllarmThresholdMaxValue) Then
                                    alarm = True
                                    numerictag.AlarmDescription = StringResources.StringName(StringResources.StringNames.AlarmMax) & " " & value.ToString() & ">" & numerictag.AllarmThresholdMaxValue
                                End If
                                If (value < numerictag.AllarmThresholdMinValue) Then
                                    alarm = True
                                    numerictag.AlarmDescription = StringResources.StringName(StringResources.StringNames.AlarmMin) & " " & value.ToString() & "<" & numerictag.AllarmThresholdMinValue
                                End If
                            End If
                        End If
                    End If

                    ' Edge-triggered: ThrowAlarm runs only on entry into alarm, and AlarmReenter
                    ' only on leaving while AlarmNotify is True, clearing it. A steady alarm
                    ' therefore produces one event, not one per poll.
                    If (alarm) Then
                        If Not Tag.AlarmNotify Then
                            ThrowAlarm(Tag)
                            Tag.AlarmNotify = True
                        End If
                    Else
                        If (Tag.AlarmNotify = True) Then
                            AlarmReenter(Tag)
                        End If
                    End If

                    ' Warnings are evaluated only while the tag is not in alarm, and a warning
                    ' active when the alarm started keeps WarningNotify True until a later poll
                    ' outside alarm.
                    If (TypeOf (Tag) Is SystemStructure.NumericTag) Then
                        If Not Tag.AlarmNotify Then
                            Dim numerictag As SystemStructure.NumericTag = CType(Tag, SystemStructure.NumericTag)
                            numerictag.CalcFormula()
                            Dim value As Double = numerictag.Value

                            ' The same Max greater than Min rule as the alarm thresholds; warnings
                            ' are also edge-triggered, through WarningNotify.
                            If numerictag.WarningThresholdMaxValue > numerictag.WarningThresholdMinValue Then
                                If Not numerictag.IsOutOfRange() Then
                                    If (value > numerictag.WarningThresholdMaxValue) Then
                                        warning = True
                                        numerictag.WarningDescription = StringResources.StringName(StringResources.StringNames.WarningMax) & " " & value.ToString() & ">" & numerictag.WarningThresholdMaxValue
                                    End If
                                    If (value < numerictag.WarningThresholdMinValue) Then
                                        warning = True
                                        numerictag.WarningDescription = StringResources.StringName(StringResources.StringNames.WarningMin) & " " & value.ToString() & "<" & numerictag.WarningThresholdMinValue
                                    End If
                                    If (warning) Then
                                        If Not Tag.WarningNotify Then
                                            ThrowWarning(Tag)
                                            Tag.WarningNotify = True
                                        End If
                                    Else
                                        If (Tag.WarningNotify) Then
                                            WarningReenter(Tag)
                                            Tag.WarningNotify = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        MissionsLocker.ReleaseWriterLock()
        SystemLocker.ReleaseWriterLock()
        GC.Collect()
        mTimer.Start()
    End Sub

    ''' <summary>
    ''' Broadcasts the warning with the WarningDescription just built. Nothing is saved and no SMS
    ''' or email follows from warnings.
    ''' </summary>
    Private Shared Sub ThrowWarning(ByVal Tag As SystemStructure.Tag)
        Dim Event1 As [Event] = New [Event](Common.Network.Event.EventGroup.ALARM)
        Event1.Type = [Event].TypeOfEvent.WARNING
        Event1.Date = Now
        Event1.Node = Name()
        Event1.Description = Tag.WarningDescription & ": " & Tag.Description & " (" & Tag.Name & ") "
        SendEventToAll(Event1)
    End Sub

    ''' <summary>
    ''' Broadcasts an INFO event for a modem that initialized, and ThrowGSMFailed a WARNING event
    ''' for one that did not.
    ''' </summary>
    Private Shared Sub ThrowGSMOK()
        Dim Event2 As [Event] = New [Event](Common.Network.Event.EventGroup.COMMUNICATION)
        Event2.Type = [Event].TypeOfEvent.INFO
        Event2.Date = Now
        Event2.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.ServerAllarm)
        Event2.Node = Name()
        Event2.Description = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.GSMModemOK)
        SendEventToAll(Event2)
    End Sub

    Private Shared Sub ThrowGSMFailed()
        Dim Event2 As [Event] = New [Event](Common.Network.Event.EventGroup.COMMUNICATION)
        Event2.Type = [Event].TypeOfEvent.WARNING
        Event2.Date = Now
        Event2.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.ServerAllarm)
        Event2.Node = Name()
        Event2.Description = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.GSMModemFailed)
        SendEventToAll(Event2)
    End Sub


    ''' <summary>
    ''' Broadcasts the end of a warning; the caller clears WarningNotify.
    ''' </summary>
    Private Shared Sub WarningReenter(ByVal Tag As SystemStructure.Tag)
        Dim Event2 As [Event] = New [Event](Common.Network.Event.EventGroup.ALARM)
        Event2.Type = [Event].TypeOfEvent.WARNINGINFO
        Event2.Date = Now
        Event2.Node = Name()
        Event2.Description = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.WarningReenter) & "-" & Tag.WarningDescription & ": " & Tag.Description & " (" & Tag.Name & ")"
        SendEventToAll(Event2)
    End Sub

    ''' <summary>
    ''' AlarmStatus is set before the save, so SaveOpenSystemsStatus sees the new state at once and
    ''' queues the SMS and email without waiting for the 5 s tick. The caller sets AlarmNotify only
    ''' after this returns, so this save records AlarmSMSNotified False and the next one records
    ''' True.
    ''' </summary>
    Private Shared Sub ThrowAlarm(ByVal Tag As SystemStructure.Tag)

        Dim Event2 As [Event] = New [Event](Common.Network.Event.EventGroup.ALARM)
        Tag.AlarmStatus = True
        Event2.Type = [Event].TypeOfEvent.ALARM
        Event2.Date = Now
        Event2.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.ServerAllarm)
        Event2.Node = Name()
        Event2.Description = Tag.AlarmDescription & ": " & Tag.Description & " (" & Tag.Name & ")"
        SendEventToAll(Event2)
        SaveOpenSystemsStatus()

    End Sub

    ''' <summary>
    ''' AlarmStatus and AlarmNotify are cleared before the save, so the persisted status already
    ''' shows the alarm ended and the return SMS and email are produced in this same pass.
    ''' </summary>
    Private Shared Sub AlarmReenter(ByVal Tag As SystemStructure.Tag)
        Dim Event2 As [Event] = New [Event](Common.Network.Event.EventGroup.ALARM)
        Tag.AlarmStatus = False
        Event2.Type = [Event].TypeOfEvent.WARNINGINFO
        Event2.Date = Now
        Event2.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.ServerAllarm)
        Event2.Node = Name()
        Tag.AlarmNotify = False
        Event2.Description = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.AllarmReenter) & "-" & Tag.AlarmDescription & ": " & Tag.Description & " (" & Tag.Name & ")"
        SendEventToAll(Event2)
        SaveOpenSystemsStatus()
    End Sub

    ''' <summary>
    ''' False until a server connection has initialized the modem; while it is False, ThrowSMS
    ''' returns False and queued SMS items stay in the queue.
    ''' </summary>
    Private Shared mGSMOk As Boolean = False

    ''' <summary>
    ''' Sends the text to every GSM-number signalation and broadcasts an event for each send that
    ''' succeeds. It returns True whenever the modem is marked OK, even when a send fails or there
    ''' are no numbers, and the caller then drops the queued items anyway.
    ''' </summary>
    Private Shared Function ThrowSMS(ByVal sms As String, ByVal s As SystemAllarm) As Boolean
        If mGSMOk Then
            Dim signalation As SystemStructure.Signalation
            For Each signalation In s.Signalations
                If signalation.IsGSMNumber() Then
                    If (GSMModem.SendSMS(signalation.Address, sms) = True) Then
                        Dim Event2 As [Event] = New [Event](Common.Network.Event.EventGroup.ALARM)
                        Event2.Type = [Event].TypeOfEvent.WARNINGINFO
                        Event2.Date = Now
                        Event2.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.ServerAllarm)
                        Event2.Node = Name()
                        Event2.Description = "SMS-> " & signalation.Address & " :" & sms
                        SendEventToAll(Event2)
                        GSMModem.Attention()
                    End If
                End If
            Next
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Sub UpdateAllUnsourceTags()

    End Sub

    Private Shared Sub mSMSSchedulerTimer_Elapsed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mSMSSchedulerTimer.Tick
        mSMSSchedulerTimer.Stop()

        ' Only the hour and minute are kept, mapped onto 2000-01-01. With configured times on that
        ' date, start 08:00 and stop 20:00, 19:59 enables SMS and 20:01 disables it. Both bounds
        ' must hold, so a window crossing midnight never matches.
        Dim now1 As DateTime = New System.DateTime(2000, 1, 1, Now.Hour, Now.Minute, 0, 0)

        If (now1 >= AllarmConfiguration.GSMStartTime And now1 <= AllarmConfiguration.GSMStopTime) Then
            SMSEnabled = True
        Else
            SMSEnabled = False
        End If

        ' Reconnects on every tick while disconnected; errors are swallowed, and the next tick
        ' tries again.
        If (Not Connected) Then
            Try
                ConnectToServer()
            Catch exc As Exception

            Finally
            End Try
        End If

        If EMAILEnabled Then
            For Each s As SystemAllarm In UpdatingSystems
                ManageReport(s)
            Next
        End If

        ' Builds one message per system: a header, the name cut to 20 characters, then numbered
        ' lines. For example, two queued items give "1)" and "2)", each with a state line and a
        ' description cut to 20. Only SMSAlarmNotify items are listed and removed, although any
        ' item of the system triggers a send.
        If SMSEnabled Then
            Dim tempNotifies As New SMSNotifications
            Dim i As Integer
            Dim Notify As SMSNotify
            Dim msg As String
            Dim doSMs As Boolean
            Dim s As SystemAllarm
            Dim falarm As SMSAlarmNotify
            ' The SystemLocker reader lock is held while the SMS are sent, so writers such as
            ' onEventReceived and UpdateAllTags wait until all systems are done.
            SystemLocker.AcquireReaderLock(-1)
            For Each s In UpdatingSystems
                msg = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.SMSAlarmHeader) & vbCrLf
                msg = msg & Utility.StringConverter.CutDescription(20, s.Name) & (vbCrLf)
                Dim systemname As String = s.Name
                doSMs = False
                i = 1
                For Each Notify In SMSNotifications
                    If Notify.SystemName = systemname Then
                        doSMs = True
                        If TypeOf Notify Is SMSAlarmNotify Then
                            falarm = Notify
                            If falarm.Alarm Then
                                msg = msg & i.ToString() & ")" & CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.SMSAlarmVerified) & vbCrLf
                            Else
                                msg = msg & i.ToString() & ")" & CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.SMSAlarmReenter) & vbCrLf
                            End If
                            msg = msg & Utility.StringConverter.CutDescription(20, Notify.Description) & vbCrLf
                            tempNotifies.Add(Notify)
                            i = i + 1
                        End If
                    End If
                Next
                If doSMs Then
                    If (ThrowSMS(msg, s)) Then
                        For Each Notify In tempNotifies
                            SMSNotifications.remove(Notify.ID)
                        Next
                    End If
                End If
            Next
            SystemLocker.ReleaseReaderLock()
        End If
        mSMSSchedulerTimer.Start()
    End Sub

    ''' <summary>
    ''' Handles at most one report at a time through UpdatingReport and UpdatingSystem. The call
    ''' for the pending report's system first finishes it; a call for another system leaves it
    ''' pending and starts none. It is filled, and possibly sent, only if every HTMLTag
    ''' has been marked Updated, and it is released either way. Reads that have not all answered by
    ''' the next 5 s tick are dropped, and the report waits for its next UpdateTime.
    ''' </summary>
    Public Shared Sub ManageReport(ByVal s As SystemAllarm)
        If (UpdatingReport IsNot Nothing) Then
            ' A call for another system returns here, so no second report starts while one is
            ' pending.
            If UpdatingSystem IsNot s Then Exit Sub
            Dim allok As Boolean = True
            Dim rtag As HTMLTag
            For Each rtag In UpdatingReport.HTMLTags
                If (rtag.Updated = False) Then
                    allok = False
                    Exit For
                End If
            Next
            If (allok) Then
                ' Flags are reset before filling, so the next cycle must read every tag again
                ' before the report can be filled.
                For Each rtag In UpdatingReport.HTMLTags
                    rtag.Updated = False
                Next
                UpdatingReport.FillReport()
                UpdatingReport.LastUpdate = System.DateTime.Now
                If Not UpdatingReport.Recipients = "" Then
                    ' Only the "EVERYDAY" schedule, in any letter case, sends mail. For example,
                    ' with DeliverTime "07:30", the first fill at 07:30 or later on a day with
                    ' Delivered False sends. A fill where LastDeliver is on another day of the
                    ' month only resets Delivered, so the sending happens on a later fill.
                    If (UpdatingReport.DeliverDate.ToUpper() = "EVERYDAY") Then
                        Dim deliver As DateTime = DateTime.Parse(UpdatingReport.DeliverTime)
                        If ((Not UpdatingReport.Delivered And (DateTime.Now().Hour > deliver.Hour Or (DateTime.Now().Hour = deliver.Hour And DateTime.Now().Minute >= deliver.Minute)))) Then
                            SendReportEmail(UpdatingReport, UpdatingReport.Recipients)
                        ElseIf UpdatingReport.LastDeliver.Day <> Now.Day() Then
                            UpdatingReport.Delivered = False
                        End If
                    End If
                End If
            End If
            UpdatingReport.Updating = False
            UpdatingReport = Nothing
            UpdatingSystem = Nothing
        End If

        Dim Report As HTMLReport
        ' Starts at most one report, the first in s.HTMLReports order that is idle and whose
        ' UpdateTime in seconds has passed since LastUpdate.
        For Each Report In s.HTMLReports
            If (Report.Updating = False) Then
                If (System.DateTime.Now.Subtract(Report.LastUpdate).TotalSeconds > Report.UpdateTime) Then
                    Report.Updating = True
                    UpdatingReport = Report
                    UpdatingSystem = s
                    Dim Tags As New System.Collections.Specialized.StringCollection
                    Dim htmltag As HTMLTag
                    Dim systag As SystemStructure.Tag
                    ' One read per distinct tag name, and ReadOk fills every HTMLTag with that
                    ' name. An HTMLTag naming no tag of the system gets no read and never becomes
                    ' Updated, so that report is never filled.
                    For Each htmltag In Report.HTMLTags
                        systag = Report.System.Tags(htmltag.Tag)
                        If (Not systag Is Nothing) Then
                            If (Not Tags.Contains(systag.Name)) Then
                                Tags.Add(systag.Name)
                                SendMission(systag.CreateReadMission(AddressOf ReadOk, AddressOf ReadTimeout))
                            End If
                        End If
                    Next
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Completion callback for report reads. It does nothing once the report has been released, and
    ''' it marks matching HTMLTags Updated under a monitor on the report's system.
    ''' </summary>
    Protected Shared Sub ReadOk(ByVal Mission As ClientMission)
        If (UpdatingReport Is Nothing) Then Return
        Monitor.Enter(UpdatingReport.System)
        If TypeOf Mission.Tag Is SystemStructure.DigitalTag Then
            CType(Mission.Tag, SystemStructure.DigitalTag).GetMission(Mission)
            Dim reportTag As HTMLTag
            For Each reportTag In UpdatingReport.HTMLTags
                If reportTag.Tag = CType(Mission.Tag, SystemStructure.DigitalTag).Name Then
                    reportTag.Value = CType(Mission.Tag, SystemStructure.DigitalTag).Value
                    reportTag.Updated = True
                End If
            Next
        End If

        If TypeOf Mission.Tag Is SystemStructure.NumericTag Then
            CType(Mission.Tag, SystemStructure.NumericTag).GetMission(Mission)
            Dim reportTag As HTMLTag
            For Each reportTag In UpdatingReport.HTMLTags
                If reportTag.Tag = CType(Mission.Tag, SystemStructure.NumericTag).Name Then
                    ' Without a formula, the raw BinaryValue is stored, formatted through
                    ' "{0:Format}" when a Format is given; for example Format "0.00" turns 12.345
                    ' into "12.35".
                    If reportTag.Formula = "" Then
                        If reportTag.Format = "" Then
                            reportTag.Value = CType(Mission.Tag, SystemStructure.NumericTag).BinaryValue
                        Else
                            reportTag.Value = String.Format("{0:" & reportTag.Format & "}", CType(Mission.Tag, SystemStructure.NumericTag).BinaryValue)
                        End If
                    Else
                        ' The report's formula replaces the tag's own Formula, and it stays
                        ' replaced after this call, for any later use of that tag.
                        CType(Mission.Tag, SystemStructure.NumericTag).Formula = New CalvoRix.Lib.Formula(reportTag.Formula)
                        CType(Mission.Tag, SystemStructure.NumericTag).CalcFormula()
                        If reportTag.Format = "" Then
                            reportTag.Value = CType(Mission.Tag, SystemStructure.NumericTag).Value
                        Else
                            reportTag.Value = String.Format("{0:" & reportTag.Format & "}", CType(Mission.Tag, SystemStructure.NumericTag).Value)
                        End If
                    End If
                    reportTag.Updated = True
                End If
            Next
        End If
        Monitor.Exit(UpdatingReport.System)
    End Sub

    ''' <summary>
    ''' Returns when the report has already been released, as ReadOk does. Only digital tags get a
    ''' "-" placeholder on timeout. A numeric tag that times out stays not Updated, so that report
    ''' is not filled on this cycle.
    ''' </summary>
    Protected Shared Sub ReadTimeout(ByVal Mission As ClientMission)
        If (UpdatingReport Is Nothing) Then Return
        If TypeOf Mission.Tag Is SystemStructure.DigitalTag Then
            CType(Mission.Tag, SystemStructure.DigitalTag).GetMission(Mission)
            Dim reportTag As HTMLTag
            For Each reportTag In UpdatingReport.HTMLTags
                If reportTag.Tag = CType(Mission.Tag, SystemStructure.DigitalTag).Name Then
                    reportTag.Value = "-"
                    reportTag.Updated = True
                End If
            Next
        End If
    End Sub

End Class
End Namespace
