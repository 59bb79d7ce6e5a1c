Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports CalvoRix.Common.Network
Imports CalvoRix.Common.Resources
Imports CalvoRix.IO
Imports CalvoRix.Server.Network
Imports CalvoRix.Server.Serializer
Imports CalvoRix.Client.Access
Imports CalvoRix.IO.drivers
Imports System.Text.RegularExpressions
Imports System.Collections.Specialized


Namespace Server
''' <summary>
''' Every member is Shared, so the class holds no per-instance state and acts as one engine for the
''' whole process.
''' </summary>
Public Class ServerEngine


  ''' <summary>
  ''' Registry of ordinary clients keyed by connection ID. It is written under the ClientsLocker
  ''' writer lock and iterated by the senders under the reader lock.
  ''' </summary>
  Public Shared Clients As Network.Clients = New Network.Clients
  ''' <summary>
  ''' Set by Close. Once set, DisconnectClient stops raising ClientDisconnected;
  ''' ServerAllarmDisconnected is still raised.
  ''' </summary>
  Public Shared Closing As [Boolean] = False
  ''' <summary>
  ''' Guards both Clients and ServerAllarm. Every acquisition in this class passes -1, which means
  ''' wait without a timeout.
  ''' </summary>
  Public Shared ClientsLocker As New ReaderWriterLock
  '
  Public Shared ServerConfiguration As ServerConfiguration = New ServerConfiguration
  ''' <summary>
  ''' One mission list is shared by the router thread and by every started device, which receive it
  ''' through SetMissions. onClientDisconnected locks it with Monitor while it purges a client's
  ''' missions.
  ''' </summary>
  Private Shared mMissions As CalvoRix.Common.Network.Missions = New CalvoRix.Common.Network.Missions
  Private Shared mMessages As CalvoRix.Common.Network.ListMessages = New CalvoRix.Common.Network.ListMessages()
  ''' <summary>
  ''' Passed both to the TCP server and to the router thread, so their access to received messages
  ''' is serialized on this one lock.
  ''' </summary>
  Private Shared mMessagesLocker As New ReaderWriterLock
  ''' <summary>
  ''' Held for the whole of each system open and close, and during InitDevices and Close, so device
  ''' connect and disconnect sequences never interleave.
  ''' </summary>
  Private Shared mDevicesLocker As New ReaderWriterLock

  ''' <summary>
  ''' Host name of this node, or an empty string if the DNS lookup in Initialize failed. It is
  ''' stamped as Node on the events built here.
  ''' </summary>
  Private Shared mName As String
  Private Shared mTCPServer As TCPIPServer
  '
  Private Shared mRouterThread As RouterThread
  '
  Public Shared ServerAllarm As Network.Client
  ''' <summary>
  ''' Created only in Initialize, so AddEventToStore needs Initialize to have run first.
  ''' </summary>
  Private Shared mEventsStore As EventsStore
  '
  Public Shared Event ClientConnected(ByVal Client As Network.Client)
  Public Shared Event ClientDisconnected(ByVal Client As Network.Client)
  Public Shared Event ServerAllarmConnected(ByVal Client As Network.Client)
  Public Shared Event ServerAllarmDisconnected(ByVal Client As Network.Client)
  Public Shared Event MessageReceived(ByVal TCPMessage As CalvoRix.Common.Network.TCPMessage)
  Public Shared Event MessageSent(ByVal TCPMessage As CalvoRix.Common.Network.TCPMessage)
  Public Shared Event EventReceived(ByVal [Event] As CalvoRix.Common.Network.[Event])
  Public Shared Event OpenSystem(ByVal SystemName As String)
  Public Shared Event CloseSystem(ByVal SystemName As String)



  Public Shared Function Name() As String
    Return mName
  End Function

  ''' <summary>
  ''' Reads ServerAllarm without taking ClientsLocker, so the answer can change right after it is
  ''' returned.
  ''' </summary>
  Public Shared Function IsServerAllarmConnect() As Boolean
    If ServerAllarm Is Nothing Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Needs ServerConfiguration to be loaded first. All four callbacks are assigned before Start and
  ''' Listen, so handlers are already in place when connections begin to arrive.
  ''' </summary>
  Public Shared Sub Listen()
    '
    ' IL SERVER IN ASCOLTO
    '
    mTCPServer = New TCPIPServer(ServerConfiguration.ListenPort, ServerConfiguration.ServerIP)
    ' InitDevices later gives the router thread the server's MessagesReceived together with this
    ' same locker.
    mTCPServer.SetMessagesLocker(mMessages, mMessagesLocker)
    mTCPServer.ClientConnected = New TCPIPServer.ConnectionDelegate(AddressOf onClientConnected)
    mTCPServer.ClientDisconnected = New TCPIPServer.DisconnectionDelegate(AddressOf onClientDisconnected)
    mTCPServer.MessageReceived = New TCPIPBase.TCPMessageReceivedDelegate(AddressOf onMessageReceived)
    mTCPServer.EventReceived = New TCPIPBase.EventDelegate(AddressOf onEventReceived)
    mTCPServer.Start()
    mTCPServer.Listen()
  End Sub


  ''' <summary>
  ''' Builds a Client from the connection request. A CLIENT-type request is registered once per ID,
  ''' and any other type fills the single alarm-server slot. A connection over the license limit, or
  ''' a second alarm server, is disconnected only after the writer lock has been released.
  ''' </summary>
  Public Shared Sub onClientConnected(ByVal TCPRequest As Common.Network.TCPConnectionRequest, ByVal TCPResponse As Common.Network.TCPConnectionResponse)
    ' Records the connection to drop so that DisconnectClient, with its one-second sleep and its
    ' own locking, runs outside this method's writer lock.
    Dim OverClient As Network.Client = Nothing
    ClientsLocker.AcquireWriterLock(-1)
    Try
    Dim NewClient As New Network.Client
    NewClient.DNS = TCPRequest.ClientDNS
    NewClient.CurrentUserName = TCPRequest.ClientCurrentUserName
    NewClient.DateOfConnection = Date.Now()
    NewClient.ID = TCPRequest.ClientID
    NewClient.Connection = TCPRequest.Connection
    If TCPRequest.TypeOfClient = Common.Network.TCPMessage.TypeOfClients.CLIENT Then
      ' A duplicate ID is ignored silently: no event is raised and no disconnect happens, so that
      ' connection stays unregistered.
      If Not Clients.Contains(NewClient.ID) Then
        Clients.Add(NewClient)
        RaiseEvent ClientConnected(NewClient)
        ' The license check runs after the client has been added and ClientConnected raised. With
        ' MaxClients 5, the sixth client makes Count 6, which is greater than 5, so handlers see
        ' it connect and then disconnect.
        If Clients.Count > License.MaxClients Then
          OverClient = NewClient
        End If
      End If
    Else
      ' Any TypeOfClient other than CLIENT is treated as the alarm server. Only the first such
      ' connection is kept, and later ones are disconnected while the first stays.
      If ServerAllarm Is Nothing Then
        ServerAllarm = NewClient
        RaiseEvent ServerAllarmConnected(NewClient)
      Else
        OverClient = NewClient
      End If
    End If
    Finally
      ClientsLocker.ReleaseWriterLock()
    End Try
    If Not OverClient Is Nothing Then
      DisconnectClient(OverClient)
    End If
  End Sub

  Public Shared Sub DisconnectClients()
  End Sub

  ''' <summary>
  ''' Drops the connection and then removes the client by ID, either clearing ServerAllarm or
  ''' removing the entry from Clients. The writer lock is released before each event is raised, so
  ''' handlers can take ClientsLocker again.
  ''' </summary>
  Public Shared Sub DisconnectClient(ByVal Client As Network.Client)
    mTCPServer.DisconnectClient(Client)
    ' The one-second pause comes before the lock is taken, so other threads can still use Clients
    ' during it.
    System.Threading.Thread.Sleep(1000)
    ClientsLocker.AcquireWriterLock(-1)
    If Not ServerAllarm Is Nothing AndAlso ServerAllarm.ID = Client.ID Then
      ServerAllarm = Nothing
      ClientsLocker.ReleaseWriterLock()
      RaiseEvent ServerAllarmDisconnected(Client)
    Else
      Clients.Remove(Client.ID)
      ClientsLocker.ReleaseWriterLock()
      If Closing = False Then
        RaiseEvent ClientDisconnected(Client)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Called by the TCP server when a connection ends. For the alarm server it raises
  ''' ServerAllarmDisconnected and returns without touching missions. Otherwise it purges the
  ''' missions of that connection ID and unregisters the client. If the ID was never registered but
  ''' the socket is still connected (for example a duplicate ID rejected in onClientConnected), it
  ''' reports a synthetic "Intruder" client with Refused set.
  ''' </summary>
  Public Shared Sub onClientDisconnected(ByVal Connection As Common.Network.ConnectionBase)
    Dim Client As Network.Client
    Dim indexOfMission As Integer
    Dim Mission As ServerMission
    '
    ClientsLocker.AcquireWriterLock(-1)
    If Not ServerAllarm Is Nothing AndAlso ServerAllarm.ID = Connection.ID Then
      ClientsLocker.ReleaseWriterLock()
      ' The event is raised while ServerAllarm still holds the client, and the field is cleared
      ' afterwards outside the lock.
      RaiseEvent ServerAllarmDisconnected(ServerAllarm)
      ServerAllarm = Nothing
      Exit Sub
    End If
    ClientsLocker.ReleaseWriterLock()
    '
    ' rimuove tutte le missioni del client  ID
    '
    Monitor.Enter(mMissions)
    ' The index advances only when nothing was removed, because a removal shifts the next mission
    ' into the current slot. With missions A(5), B(5), C(7) and ID 5: A is removed at index 0, B
    ' is removed at index 0, C is kept and the index moves to 1, which ends the loop.
    indexOfMission = 0
    While indexOfMission <= mMissions.Count - 1
      Mission = mMissions.GetAt(indexOfMission)
      If Mission.IDOfClient = Connection.ID Then
        mMissions.Remove(Mission)
      Else
        indexOfMission += 1
      End If
    End While
    Monitor.Exit(mMissions)
    '
    Client = Clients.Item(Connection.ID)
    If Not Client Is Nothing Then
      ClientsLocker.AcquireWriterLock(-1)
      Clients.Remove(Client.ID)
      ClientsLocker.ReleaseWriterLock()
      Client.Refused = False
      RaiseEvent ClientDisconnected(Client)
    Else
      ' A connection that was never registered and whose socket is already closed produces no
      ' event at all.
      If Not Connection.Socket Is Nothing AndAlso Not Connection.Socket.Client Is Nothing AndAlso Connection.Socket.Client.Connected Then
        Client = New Network.Client
        Client.Connection = Connection
        Client.CurrentUserName = "Intruder"
        Client.DNS = Connection.HostName
        Client.DateOfConnection = Date.Now
        Client.Refused = True
        RaiseEvent ClientDisconnected(Client)
      End If
    End If
  End Sub


  Public Shared Sub onMessageReceived(ByVal TCPMessage As CalvoRix.Common.Network.TCPMessage)
    RaiseEvent MessageReceived(TCPMessage)
  End Sub


  '
  ' === SERVER CONFIGURATION MANAGMENT  ===
  '
  Public Shared Sub LoadServerConfiguration()
    ' Uses the configuration file name supplied by FileResources.
    LoadServerConfiguration(FileResources.FileName(FileResources.FileNames.ServerConfigurationFile))
  End Sub
  ''' <summary>
  ''' Deserializes the XML configuration, replacing the whole ServerConfiguration object. A missing
  ''' file is replaced by a default configuration that is also written to disk. Any other exception
  ''' propagates, and the stream is closed in Finally in every case.
  ''' </summary>
  Public Shared Sub LoadServerConfiguration(ByVal file As String)
    Dim serializer As XmlServerConfigurationSerializer
    Dim fs As FileStream = Nothing
    Try
      fs = New FileStream(file, FileMode.Open, FileAccess.Read)
      serializer = New XmlServerConfigurationSerializer()
      ServerConfiguration = serializer.Deserialize(fs)
    Catch e As FileNotFoundException
      CreateDefaultServerConfigurationFile(file)
    Finally
      If Not fs Is Nothing Then
        fs.Close()
      End If
    End Try
  End Sub

  Public Shared Sub SaveServerConfiguration()
    SaveServerConfiguration(FileResources.FileName(FileResources.FileNames.ServerConfigurationFile))
  End Sub
  ''' <summary>
  ''' FileMode.Create truncates an existing file or creates a new one. The stream is opened before
  ''' the Try, so a failure to open it propagates without any Close being needed.
  ''' </summary>
  Public Shared Sub SaveServerConfiguration(ByVal file As String)
    Dim serializer As XmlServerConfigurationSerializer
    Dim fs As FileStream
    fs = New FileStream(file, FileMode.Create)
    Try
      serializer = New XmlServerConfigurationSerializer()
      serializer.Serialize(fs, ServerConfiguration)
    Finally
      fs.Close()
    End Try
  End Sub

  ''' <summary>
  ''' Defaults are port 13, host "localhost" and empty device and driver lists. They are saved at
  ''' once so the next load finds the file.
  ''' </summary>
  Private Shared Sub CreateDefaultServerConfigurationFile(ByVal file As String)
    ServerConfiguration = New ServerConfiguration
    ServerConfiguration.ListenPort = 13
    ServerConfiguration.ServerIP = "localhost"
    ServerConfiguration.Devices = New CalvoRix.IO.Devices()
    ServerConfiguration.Drivers = New CalvoRix.IO.drivers.Drivers()
    SaveServerConfiguration(file)
  End Sub


  ''' <summary>
  ''' Each recipient gets its own TCPEvent, because CreateTCPMessage is called again for every
  ''' Connection. The sender is skipped by object reference (Is), not by ID. Node and UserName are
  ''' copied explicitly here, unlike in SendEventToAll. The alarm server is not in Clients, so it
  ''' never receives these messages.
  ''' </summary>
  Public Shared Sub SendEventToAllExcept(ByVal ExceptClient As Network.Client, ByVal newEvent As CalvoRix.Common.Network.[Event])
    Dim TCPEvent As TCPEvent
    '
    ClientsLocker.AcquireReaderLock(-1)
    For Each Client As Network.Client In Clients
      If Not Client Is ExceptClient Then
        TCPEvent = newEvent.CreateTCPMessage()
        TCPEvent.Node = newEvent.Node
        TCPEvent.UserName = newEvent.UserName
        TCPEvent.Connection = Client.Connection
        mTCPServer.SendMessage(TCPEvent)
      End If
    Next
    ClientsLocker.ReleaseReaderLock()
  End Sub

  ''' <summary>
  ''' Sends to one client under the reader lock, in the same way as the broadcast senders.
  ''' </summary>
  Public Shared Sub SendEvent(ByVal Client As Network.Client, ByVal newEvent As CalvoRix.Common.Network.[Event])
    Dim TCPEvent As TCPEvent
    '
    ClientsLocker.AcquireReaderLock(-1)
    TCPEvent = newEvent.CreateTCPMessage()
    TCPEvent.Connection = Client.Connection
    mTCPServer.SendMessage(TCPEvent)
    ClientsLocker.ReleaseReaderLock()
  End Sub

  ''' <summary>
  ''' Reaches only the ordinary clients in Clients; the alarm server is sent to separately through
  ''' SendEventToServerAllarm.
  ''' </summary>
  Public Shared Sub SendEventToAll(ByVal newEvent As CalvoRix.Common.Network.[Event])
    Dim TCPEvent As TCPEvent
    '
    ClientsLocker.AcquireReaderLock(-1)
    For Each Client As Network.Client In Clients
      TCPEvent = newEvent.CreateTCPMessage()
      TCPEvent.Connection = Client.Connection
      mTCPServer.SendMessage(TCPEvent)
    Next
    ClientsLocker.ReleaseReaderLock()
  End Sub

  ''' <summary>
  ''' Returns before taking the lock when no alarm server is connected. Among the event senders,
  ''' only this one raises MessageSent.
  ''' </summary>
  Public Shared Sub SendEventToServerAllarm(ByVal newEvent As CalvoRix.Common.Network.Event)
    Dim TCPEvent As TCPEvent
    If IsServerAllarmConnect() = False Then
      Exit Sub
    End If
    ClientsLocker.AcquireReaderLock(-1)
    TCPEvent = newEvent.CreateTCPMessage()
    TCPEvent.Connection = ServerAllarm.Connection
    mTCPServer.SendMessage(TCPEvent)
    RaiseEvent MessageSent(TCPEvent)
    ClientsLocker.ReleaseReaderLock()
  End Sub

  ''' <summary>
  ''' The description is the OpenSystem resource text, a space, and the system name. UserName is
  ''' taken from the requesting client.
  ''' </summary>
  Private Shared Function CreateOpenSystemEvent(ByVal Client As Network.Client, ByVal SystemName As String) As CalvoRix.Common.Network.Event
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.OTHERS)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.INFO
    newEvent.Date = Now()
    newEvent.Notify = CalvoRix.Common.Network.Event.NotifyType.GENERIC
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.OpenSystem) + " " + SystemName
    newEvent.Node = Name()
    newEvent.SystemName = SystemName
    newEvent.UserName = Client.CurrentUserName
    Return newEvent
  End Function

  ''' <summary>
  ''' Picks the resource text from the mission error and appends the channel and PLC header. For
  ''' TIMEOUTOFFIELD with Channel 2 and header 7 the text ends in "-CH:2 PLC:7". The SIMULATEERROR
  ''' and default cases append "CH:2 PLC:7" without the hyphen. The event is raised locally first
  ''' and then sent to every client.
  ''' </summary>
  Public Shared Sub SendCommunicationError(ByVal Source As CalvoRix.Common.Network.Source, ByVal InvalidReason As Mission.MissionErrors)
    Dim newEvent As CalvoRix.Common.Network.Event
    '
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now
    newEvent.Description = ""
    Select Case InvalidReason
      Case Mission.MissionErrors.TIMEOUTOFFIELD
        newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.TimeoutCommunicationError) + "-CH:" + Source.Channel.ToString + " PLC:" + Source.header.ToString
      Case Mission.MissionErrors.WRONGCRC
        newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.CRCCommunicationError) + "-CH:" + Source.Channel.ToString + " PLC:" + Source.header.ToString
      Case Mission.MissionErrors.FAILED
        newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.FailedCommunicationError) + "-CH:" + Source.Channel.ToString + " PLC:" + Source.header.ToString
      Case Mission.MissionErrors.ACCESSERROR
        newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.AccessCommunicationError) + "-CH:" + Source.Channel.ToString + " PLC:" + Source.header.ToString
      Case Mission.MissionErrors.SIMULATEERROR
        newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.SimulateCommunicationError) + "CH:" + Source.Channel.ToString + " PLC:" + Source.header.ToString
      Case Else
        newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.UnknowCommunicationError) + "CH:" + Source.Channel.ToString + " PLC:" + Source.header.ToString
    End Select
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendCommunicationErrorReEnter(ByVal Source As Common.Network.Source)
    Dim newEvent As CalvoRix.Common.Network.Event
    '
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNINGINFO
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.CommunicationErrorReEnter) + "-CH:" + Source.Channel.ToString + " PLC:" + Source.header.ToString
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  ''' <summary>
  ''' This and the other Send* device notifiers below share one pattern: a COMMUNICATION-group event
  ''' stamped with this node's name, the IOServer user name and the current time, raised locally and
  ''' then sent to all clients. They differ only in Type and in the text appended, such as the
  ''' telephone number and the last modem response.
  ''' </summary>
  Public Shared Sub SendRemoteConnecting(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.INFO
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.RemoteConnecting) + Device.TelephoneNumber
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendRemoteBadInitialized(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.RemoteBadInitialized) + Device.TelephoneNumber
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendRemoteBusy(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.RemoteBusy) + Device.TelephoneNumber
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendNoRemoteAddress(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.NoRemoteAddress)
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  ''' <summary>
  ''' Acknowledges the requester first with a COMINITIALIZED event carrying the system name in
  ''' Argument. It then tells the alarm server through a SYSTEMOPEN event, and finally raises the
  ''' open-system INFO event and broadcasts it to all clients.
  ''' </summary>
  Public Shared Sub SendCanOpenSystem(ByVal Client As Network.Client, ByVal SystemName As String)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.OTHERS)
    newEvent.Argument = SystemName
    '
    ' send the request ack
    '
    newEvent.Notify = CalvoRix.Common.Network.Event.NotifyType.COMINITIALIZED
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    SendEvent(Client, newEvent)
    '
    ' create e open ssystem event
    '
    LoadSystemAlarmServer(SystemName)
    newEvent = CreateOpenSystemEvent(Client, SystemName)
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  ''' <summary>
  ''' On failure only the requester is told, through COMINITIALIZEDFAILED. Nothing is broadcast and
  ''' the alarm server is not notified.
  ''' </summary>
  Public Shared Sub SendCannotOpenSystem(ByVal Client As Network.Client, ByVal SystemName As String)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.OTHERS)
    newEvent.Argument = SystemName
    newEvent.Notify = CalvoRix.Common.Network.Event.NotifyType.COMINITIALIZEDFAILED
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    SendEvent(Client, newEvent)
  End Sub

  Public Shared Sub SendRemoteNoDialTone(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    ' The last modem response is appended in parentheses after the text.
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.RemoteNoDialTone) + " (" + Device.LastModemResponse + ")"
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendDeviceBusy(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.DeviceBusy)
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendDeviceConnectingProgress(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.DeviceConnectingProgress) + " " + Device.LastModemResponse
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendRemoteConnectedOk(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.INFO
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.RemoteConnectOK) + Device.TelephoneNumber + " " + Device.LastModemResponse
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendRemoteConnectedFailed(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.RemoteConnectFailed) + Device.TelephoneNumber + " " + Device.LastModemResponse
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendRemoteNoCarrier(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.RemoteNoCarrier) + Device.TelephoneNumber + " " + Device.LastModemResponse
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendRemoteBreak(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    ' This is the only device notifier that sets a Notify type, COMBREAK, on its event.
    newEvent.Notify = CalvoRix.Common.Network.Event.NotifyType.COMBREAK
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.RemoteConnectBreak) + Device.TelephoneNumber + " " + Device.LastModemResponse
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub
  Public Shared Sub SendRemoteImpossibleBreak(ByVal Device As CalvoRix.IO.Device)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.COMMUNICATION)
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.WARNING
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    newEvent.Date = DateAndTime.Now()
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.RemoteConnectImpossibleBreak) + Device.TelephoneNumber
    RaiseEvent EventReceived(newEvent)
    SendEventToAll(newEvent)
  End Sub

  ''' <summary>
  ''' ConnectToRemoteDelegate is used for the second asynchronous hop into ThreadOnOpenSystem.
  ''' OpenSystemDelegate, with the same signature, is used by onEventReceived to reach OnOpenSystem.
  ''' </summary>
  Private Delegate Sub ConnectToRemoteDelegate(ByVal Client As CalvoRix.Server.Network.Client, ByVal name As String, ByVal argument As String)
  Private Delegate Sub OpenSystemDelegate(ByVal Client As CalvoRix.Server.Network.Client, ByVal name As String, ByVal argument As String)
  ''' <summary>
  ''' Already runs on a pool thread, because onEventReceived reaches it through BeginInvoke. It
  ''' queues the real work one more time, so it returns at once.
  ''' </summary>
  Private Shared Sub OnOpenSystem(ByVal Client As CalvoRix.Server.Network.Client, ByVal SystemName As String, ByVal Argument As String)
    Dim X As New ConnectToRemoteDelegate(AddressOf ThreadOnOpenSystem)
    X.BeginInvoke(Client, SystemName, Argument, Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' Parses Argument for one &lt;Number:...&gt; tag and any number of &lt;CH:n&gt; tags. For
  ''' "&lt;Number:0123#&gt;&lt;CH:1&gt;&lt;CH:3&gt;" this gives constNumber "0123#" and channels "1"
  ''' and "3". Under the devices writer lock it connects each configured device that serves a
  ''' requested channel. The requester then gets the success acknowledgement only if no handled
  ''' failure response occurred.
  ''' </summary>
  Private Shared Sub ThreadOnOpenSystem(ByVal Client As CalvoRix.Server.Network.Client, ByVal SystemName As String, ByVal Argument As String)
    Dim Current As Integer
    Dim NumberOfDevices As Int32
    Dim Device As CalvoRix.IO.Device
    Dim DevicesConnected As CalvoRix.IO.Devices
    Dim RemoteThreadList As ArrayList
    Dim Match As Match
    Dim MatchCollectionDriversNumber As MatchCollection
    Dim Success As Boolean = True
    Dim RegularExpressionNrDriver As Regex
    Dim RegularExpressionNumber As Regex
    Dim driver As String
    Dim DriverAddresses As New StringCollection
    Dim constNumber As String = ""
    Dim MatchNumber As Match
    '
    '
    '
    mDevicesLocker.AcquireWriterLock(-1)
    Try
    '
    RegularExpressionNumber = New Regex("\<Number\:(?<Data>[0-9,#*@LABCD]*)\>")
    ' Channel text that is all digits but exceeds the Int32 range makes Integer.Parse throw later.
    ' The Finally still releases the lock, but no acknowledgement is sent.
    RegularExpressionNrDriver = New Regex("\<CH\:(?<Data>\d+)\>")
    MatchNumber = RegularExpressionNumber.Match(Argument)
    MatchCollectionDriversNumber = RegularExpressionNrDriver.Matches(Argument)
    If MatchNumber.Success Then
      constNumber = MatchNumber.Groups("Data").Value
    End If
    For Each Match In MatchCollectionDriversNumber
      DriverAddresses.Add(Match.Groups("Data").Value)
    Next
    '
    ' prebuild the remote threads list
    '
    NumberOfDevices = ServerConfiguration.Devices.Count
    RemoteThreadList = New ArrayList
    '
    ' Set all devices Break = false 
    '
    DevicesConnected = New CalvoRix.IO.Devices
    ' The first pass clears Break on every device that serves a requested channel before any
    ' connect is attempted.
    For Current = 0 To NumberOfDevices - 1
      Device = ServerConfiguration.Devices.GetAt(Current)
      For Each driver In DriverAddresses
        If Device.ContainsDriver(Integer.Parse(driver)) Then
          Device.Break = False
        End If
      Next
    Next
    '
    ' Connect to remote
    '
    For Current = 0 To NumberOfDevices - 1
      Device = ServerConfiguration.Devices.GetAt(Current)
      For Each driver In DriverAddresses
        ' RemoteThreadList makes sure a device serving several requested channels is connected
        ' only once.
        If RemoteThreadList.Contains(Device) = False Then
          If Device.ContainsDriver(Integer.Parse(driver)) Then
            RemoteThreadList.Add(Device)
            Select Case Device.Connect(constNumber)
              'case con la progress deve rimanere in aspetto
              Case IO.Device.ConnectResponse.BADCONFIGURATION
                SendRemoteBadInitialized(Device)
                Success = False
                ' Exit For leaves the channel loop, and the Success check below also ends the
                ' device loop, so no further devices are tried. Devices connected earlier in this
                ' call stay connected, and their Clients counter is not raised.
                Exit For
              Case IO.Device.ConnectResponse.ALREADYOPEN
                SendDeviceBusy(Device)
                Success = False
                Exit For
              Case IO.Device.ConnectResponse.NOREMOTEADDRESS
                SendNoRemoteAddress(Device)
                Success = False
                Exit For
              Case IO.Device.ConnectResponse.REMOTECONNECTIONINPROGRESS
                SendDeviceBusy(Device)
                Success = False
                Exit For
              ' REMOTEBREAK fails the open without sending any notification of its own.
              Case IO.Device.ConnectResponse.REMOTEBREAK
                Success = False
                Exit For
              Case IO.Device.ConnectResponse.REMOTEBUSY
                SendRemoteBusy(Device)
                Success = False
                Exit For
              Case IO.Device.ConnectResponse.REMOTENOCARRIER
                SendRemoteNoCarrier(Device)
                Success = False
                Exit For
              Case IO.Device.ConnectResponse.REMOTENODIALTONE
                SendRemoteNoDialTone(Device)
                Success = False
                Exit For
              Case IO.Device.ConnectResponse.REMOTETIMEOUT
                SendRemoteConnectedFailed(Device)
                Success = False
                Exit For
              Case IO.Device.ConnectResponse.CONNECT
                'aggiungi il device
                DevicesConnected.Add(Device)
              ' Any other response leaves Success unchanged and does not add the device to
              ' DevicesConnected.
              Case Else
            End Select
          End If
        End If
      Next
      If Success = False Then
        Exit For
      End If
    Next
    ' The per-device Clients counter is incremented only when the whole open succeeded.
    If Success Then
      For Each Device In DevicesConnected
        Device.Clients += 1
      Next
      SendCanOpenSystem(Client, SystemName)
    Else
      SendCannotOpenSystem(Client, SystemName)
    End If
    DevicesConnected.Clear()
    DevicesConnected = Nothing
    Finally
      mDevicesLocker.ReleaseWriterLock()
    End Try
  End Sub

  ''' <summary>
  ''' Tells the alarm server, if one is connected, that a system was opened. Nothing is raised
  ''' locally or sent to the ordinary clients.
  ''' </summary>
  Private Shared Sub LoadSystemAlarmServer(ByVal SystemName As String)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.NONE)
    newEvent.Notify = CalvoRix.Common.Network.Event.NotifyType.SYSTEMOPEN
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.INFO
    newEvent.Argument = SystemName
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    SendEventToServerAllarm(newEvent)
  End Sub
  ''' <summary>
  ''' The event is constructed in group NONE and then moved to OTHERS. It goes to the alarm server
  ''' and is raised locally, but is not broadcast to the clients.
  ''' </summary>
  Private Shared Sub CloseSystemAlarmServer(ByVal SystemName As String)
    Dim newEvent As CalvoRix.Common.Network.Event
    newEvent = New CalvoRix.Common.Network.Event(CalvoRix.Common.Network.Event.EventGroup.NONE)
    newEvent.Notify = CalvoRix.Common.Network.Event.NotifyType.SYSTEMCLOSE
    newEvent.Type = CalvoRix.Common.Network.Event.TypeOfEvent.INFO
    newEvent.Group = CalvoRix.Common.Network.Event.EventGroup.OTHERS
    newEvent.Argument = SystemName
    newEvent.Description = CalvoRix.Common.Resources.StringResources.StringEvent(CalvoRix.Common.Resources.StringResources.StringEvents.CloseSystem) + " " + SystemName
    newEvent.Node = Name()
    newEvent.UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IOServer)
    SendEventToServerAllarm(newEvent)
    RaiseEvent EventReceived(newEvent)
  End Sub
  '
  ' === MANAGE EVENTS RECEIVED ===
  '
  Private Delegate Sub CloseSystemDelegate(ByVal name As String, ByVal argument As String)
  ''' <summary>
  ''' Notifies the alarm server and then disconnects, under the devices writer lock, each configured
  ''' device that serves a requested &lt;CH:n&gt; channel, once per device. Remote devices are first
  ''' flagged Break on both the device and its modem, and are reported through SendRemoteBreak or
  ''' SendRemoteImpossibleBreak. A local device that disconnects successfully produces no event.
  ''' </summary>
  Private Shared Sub OnCloseSystem(ByVal SystemName As String, ByVal Argument As String)
    CloseSystemAlarmServer(SystemName)
    '
    ' Close all devices

    Dim Match As Match
    Dim MatchCollectionDriversNumber As MatchCollection
    '
    Dim Success As Boolean = True
    Dim RegularExpressionNrDriver As Regex
    Dim driver As String
    Dim DriverAddresses As New StringCollection
    Dim MatchNumber As Match
    Dim Current As Integer
    Dim Device As CalvoRix.IO.Device
    Dim devices As ArrayList
    Dim NumberOfDevices As Integer
    '
    '
    '
    RegularExpressionNrDriver = New Regex("\<CH\:(?<Data>\d+)\>")
    MatchCollectionDriversNumber = RegularExpressionNrDriver.Matches(Argument)
    For Each Match In MatchCollectionDriversNumber
      DriverAddresses.Add(Match.Groups("Data").Value)
    Next
    '
    mDevicesLocker.AcquireWriterLock(-1)
    Try
    '
    ' cerca tutti i devices richiesti
    '
    NumberOfDevices = ServerConfiguration.Devices.Count
    devices = New ArrayList

    For Current = 0 To NumberOfDevices - 1
      Device = ServerConfiguration.Devices.GetAt(Current)
      For Each driver In DriverAddresses
        If Not devices.Contains(Device) Then
          If Device.ContainsDriver(Integer.Parse(driver)) Then
            devices.Add(Device)
            If Device.RemoteConnection Then
              Device.Break = True
              Device.Modem.Break = True
              ' The 200 ms pause runs with the devices lock held, once for each remote device,
              ' before Disconnect is called.
              Thread.Sleep(200)
            End If
            If Device.Disconnect() Then
              If Device.RemoteConnection Then
                SendRemoteBreak(Device)
              End If
            Else
              SendRemoteImpossibleBreak(Device)
            End If
          End If
        End If
      Next
    Next
    Finally
      mDevicesLocker.ReleaseWriterLock()
    End Try
  End Sub
  ''' <summary>
  ''' Sets Break on matching devices, and on their modems when present, without taking the devices
  ''' lock. It then runs OnCloseSystem on the same thread to flag remote devices again and
  ''' disconnect them.
  ''' </summary>
  Private Shared Sub OnBreakCommunication(ByVal SystemName As String, ByVal Argument As String)
    Dim Match As Match
    Dim MatchCollectionDriversNumber As MatchCollection
    Dim Success As Boolean = True
    Dim RegularExpressionNrDriver As Regex
    Dim driver As String
    Dim DriverAddresses As New StringCollection
    Dim MatchNumber As Match
    Dim Current As Integer
    Dim Device As CalvoRix.IO.Device
    Dim Devices As CalvoRix.IO.Devices
    Dim RemoteThreadList As ArrayList
    Dim NumberOfDevices As Integer
    '
    RegularExpressionNrDriver = New Regex("\<CH\:(?<Data>\d+)\>")
    MatchCollectionDriversNumber = RegularExpressionNrDriver.Matches(Argument)
    For Each Match In MatchCollectionDriversNumber
      DriverAddresses.Add(Match.Groups("Data").Value)
    Next
    '
    ' prebuild the remote threads list
    '
    NumberOfDevices = ServerConfiguration.Devices.Count
    Devices = New CalvoRix.IO.Devices
    RemoteThreadList = New ArrayList

    For Current = 0 To NumberOfDevices - 1
      Device = ServerConfiguration.Devices.GetAt(Current)
      For Each driver In DriverAddresses
        If Not RemoteThreadList.Contains(Device) Then
          If Device.ContainsDriver(Integer.Parse(driver)) Then
            RemoteThreadList.Add(Device)
            Device.Break = True
            If Not Device.Modem Is Nothing Then
              Device.Modem.Break = True
            End If
          End If
        End If
      Next
    Next
    OnCloseSystem(SystemName, Argument)
  End Sub


  ''' <summary>
  ''' Dispatches an incoming event by Notify type. LOGIN and LOGOUT set or clear the user name of
  ''' the client found by connection ID. SYSTEMOPEN, SYSTEMCLOSE and COMBREAK start their handlers
  ''' asynchronously and raise the matching event right away, before the device work has finished.
  ''' If Broadcast is set, the event is then relayed to the other clients.
  ''' </summary>
  Public Shared Sub onEventReceived(ByVal [Event] As CalvoRix.Common.Network.Event)
    Dim dynamicClient As Network.Client
    Dim OpenSystem As OpenSystemDelegate
    Dim CloseSystem As CloseSystemDelegate
    Dim ConnectionID As Integer = [Event].ConnectionID
    '

    Select Case [Event].Notify
      Case CalvoRix.Common.Network.Event.NotifyType.GENERIC
        RaiseEvent EventReceived([Event])
      Case CalvoRix.Common.Network.Event.NotifyType.LOGIN
        dynamicClient = Clients(ConnectionID)
        dynamicClient.CurrentUserName = [Event].UserName
        RaiseEvent EventReceived([Event])
      Case CalvoRix.Common.Network.Event.NotifyType.LOGOUT
        dynamicClient = Clients(ConnectionID)
        dynamicClient.CurrentUserName = ""
        RaiseEvent EventReceived([Event])
      Case CalvoRix.Common.Network.Event.NotifyType.SYSTEMOPEN
        OpenSystem = New OpenSystemDelegate(AddressOf OnOpenSystem)
        Dim parameters As Object() = New Object(2) {}
        dynamicClient = Clients(ConnectionID)


        parameters(0) = dynamicClient
        parameters(1) = [Event].SystemName
        parameters(2) = [Event].Argument
        ' OpenSystem is raised as soon as the work is queued, so it reports the request, not the
        ' result; the outcome arrives later as an acknowledgement event.
        OpenSystem.BeginInvoke(dynamicClient, [Event].SystemName, [Event].Argument, Nothing, Nothing)
        RaiseEvent OpenSystem([Event].SystemName)
      Case CalvoRix.Common.Network.Event.NotifyType.SYSTEMCLOSE
        CloseSystem = New CloseSystemDelegate(AddressOf OnCloseSystem)
        CloseSystem.BeginInvoke([Event].SystemName, [Event].Argument, Nothing, Nothing)
        RaiseEvent CloseSystem([Event].SystemName)
      Case CalvoRix.Common.Network.Event.NotifyType.COMBREAK
        CloseSystem = New CloseSystemDelegate(AddressOf OnBreakCommunication)
        CloseSystem.BeginInvoke([Event].SystemName, [Event].Argument, Nothing, Nothing)
        RaiseEvent EventReceived([Event])
    End Select
    ' A Notify type with no Case here raises nothing locally but can still be relayed. An event
    ' from the alarm server goes to every client under the ServerAllarm user name; an event from a
    ' client goes to every client except its sender. Any exception during the relay is swallowed.
    If [Event].Broadcast Then
      Try
        If (Not ServerAllarm Is Nothing AndAlso ConnectionID = ServerAllarm.ID) Then
          [Event].UserName = CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.ServerAllarm)
          SendEventToAll([Event])
        Else
          dynamicClient = Clients(ConnectionID)
          SendEventToAllExcept(dynamicClient, [Event])
        End If
      Catch
      End Try
    End If
  End Sub

  Public Shared Sub AddEventToStore(ByVal newEvent As CalvoRix.Common.Network.Event)
    mEventsStore.Add(newEvent)
  End Sub

  ''' <summary>
  ''' Routes a mission response by IDOfClient, looking in Clients first and then at the alarm
  ''' server; an unknown ID drops the response. Each path releases the reader lock exactly once, and
  ''' the Catch releases it and swallows the error when sending or a MessageSent handler throws.
  ''' </summary>
  Public Shared Sub SendMissionResponse(ByVal TCPMissionResponse As CalvoRix.Common.Network.TCPMissionResponse)
    ClientsLocker.AcquireReaderLock(-1)
    Try
      If Clients.Contains(TCPMissionResponse.IDOfClient) Then
        TCPMissionResponse.Connection = Clients(TCPMissionResponse.IDOfClient).Connection
      ElseIf Not ServerAllarm Is Nothing AndAlso TCPMissionResponse.IDOfClient = ServerAllarm.ID Then
        TCPMissionResponse.Connection = ServerAllarm.Connection
      Else
        ClientsLocker.ReleaseReaderLock()
        Exit Sub
      End If
      mTCPServer.SendMessage(TCPMissionResponse)
      RaiseEvent MessageSent(TCPMissionResponse)
      ClientsLocker.ReleaseReaderLock()
    Catch
      ClientsLocker.ReleaseReaderLock()
    End Try
  End Sub

  ''' <summary>
  ''' Returns early if Listen never ran. Otherwise it disconnects each client with a 500 ms pause
  ''' under the writer lock, so four clients take about two seconds. It then closes the server,
  ''' stops and joins the router thread, and finally disconnects, closes, stops and joins every
  ''' device. The router step needs InitDevices to have run.
  ''' </summary>
  Public Shared Sub Close()
    '
    '
    ' stop router
    ' 
    ' close devices - brake all and close all
    '
    '
    ' stop listener
    '
    Closing = True
    If mTCPServer Is Nothing Then
      Exit Sub
    End If
    ClientsLocker.AcquireWriterLock(-1)
    For Each Client As Network.Client In Clients
      ' If the server reports these disconnections on another thread, onClientDisconnected waits
      ' at its writer lock until this loop releases it.
      mTCPServer.DisconnectClient(Client)
      System.Threading.Thread.Sleep(500)
    Next
    ClientsLocker.ReleaseWriterLock()
    mTCPServer.Close()

    '
    '
    ' stop routing thread
    '
    mRouterThread.Stop()
    mRouterThread.Join()

    '
    '
    ' stop device ed eventuale chiusura della comunicazione
    '
    mDevicesLocker.AcquireWriterLock(-1)
    ' Each device thread is joined while the devices lock is held, so a device thread that does
    ' not end keeps Close waiting here.
    For Each device As CalvoRix.IO.Device In ServerConfiguration.Devices
      device.Disconnect()
      device.IODevice.Close()
      device.Stop()
      device.Join()
    Next
    mDevicesLocker.ReleaseWriterLock()
    '
  End Sub

  ''' <summary>
  ''' Needs Listen to have run first, because the router is given mTCPServer.MessagesReceived. A
  ''' device is attached to every driver whose IODeviceName equals the device Name, and each such
  ''' driver gets that device's IODevice and Echo setting. Devices with at least one driver are
  ''' started, and the rest are removed from the configuration. The router thread starts only after
  ''' all devices have been started.
  ''' </summary>
  Public Shared Sub InitDevices()
    Dim Device As CalvoRix.IO.Device
    Dim DevicesOfClients As New CalvoRix.IO.Devices
    '
    ' init del routing thread
    '
    mRouterThread = New RouterThread(10)
    mRouterThread.SetThreadName("RouterThread")
    mRouterThread.SetMissions(mMissions)
    mRouterThread.SetMessagesLocker(mTCPServer.MessagesReceived, mMessagesLocker)

    '
    ' init delle code per device
    '
    '
    ' init dei devices  di IO
    '
    mDevicesLocker.AcquireWriterLock(-1)
    For Each Device In ServerConfiguration.Devices
      '
      ' cerca la porta corrispondente al device 
      ' e se la trova viene collegata al driver  definendo il percorso del message path 
      ' Se non viene trovato almeno 1 driver
      ' allora viene imposto: Device.doShutDownNow = true 
      '
      For Each driver As IO.Drivers.Driver In ServerConfiguration.Drivers
        ' If two devices share a name, a matching driver is attached to both, and the later
        ' device's IODevice and Echo overwrite the earlier ones.
        If Device.Name = driver.IODeviceName Then
          Device.AddDriver(driver)
          driver.IODriver.IODevice = Device.IODevice
          driver.IODriver.Echo = Device.Echo
        End If
      Next
      If Device.DriversCount() > 0 Then
        '
        ' start del device
        '
        Device.SetMissions(mMissions)
        Device.SetDevicesLocker(mDevicesLocker)
        Device.SetThreadName("Device: " & Device.Name)
        Device.Start()
      Else
        ' Removal is deferred until after the loop, so ServerConfiguration.Devices is not modified
        ' while it is being enumerated.
        DevicesOfClients.Add(Device)
      End If
    Next
    '
    ' Rimuove tutti i device facenti parte dei on Remote Clients
    '
    For Each Device In DevicesOfClients
      ' Removal is by Name from the live configuration, so a later SaveServerConfiguration writes
      ' the configuration without these devices.
      ServerConfiguration.Devices.Remove(Device.Name)
    Next
    mDevicesLocker.ReleaseWriterLock()

    mRouterThread.Start()
  End Sub

  ''' <summary>
  ''' Needs the configuration to be loaded first. The events file path is DataServerPath, a
  ''' backslash, and the FileResources events file name, so a DataServerPath that already ends in a
  ''' backslash yields a doubled separator.
  ''' </summary>
  Public Shared Sub Initialize()
    '
    ' Set the Name of this node
    '
    Try
      mName = System.Net.Dns.GetHostName()
    Catch
      mName = ""
    End Try

    '
    ' Init Events Store
    '
    mEventsStore = New EventsStore(ServerConfiguration.DataServerPath + "\" + FileResources.FileName(FileResources.FileNames.EventsFile))
  End Sub


End Class
End Namespace
