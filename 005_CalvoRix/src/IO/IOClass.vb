' Keeps a named collection of communication devices. For each device it also keeps the field
' drivers keyed by channel, the modem dialing state and a polling loop that serves network
' missions. Connect opens the underlying communication device, optionally configures the modem and
' dials; Disconnect counts clients down and, at zero, purges this device's missions, hangs up and
' closes. OnPolling runs on the polling thread: it claims one pending mission whose source channel
' has a driver here, releases the missions list while the driver talks to the field, then writes
' the result back to the matching mission. The missions list has to be supplied through
' SetMissions before Disconnect or polling lock it, and both take the device monitor first and the
' missions list second.
Imports System.Threading
Imports CalvoRix.IO.Drivers
Namespace IO
''' <summary>
''' Device list with unique names; lookups scan linearly and return the first device whose Name
''' equals the key.
''' </summary>
Public Class Devices
    Inherits System.Collections.CollectionBase

    Public ReadOnly Property GetAt(ByVal i As Integer) As Device
        Get
            ' Locks on the Devices type object, so all Devices instances share this one lock; the
            ' other members here take no lock.
            SyncLock GetType(Devices)
                GetAt = CType(InnerList.Item(i), Device)
            End SyncLock
        End Get
    End Property

    Public Sub Remove(ByVal Name As String)
        ' A name not in the list makes Item return Nothing, and removing Nothing leaves the inner
        ' list unchanged.
        InnerList.Remove(Me(Name))
    End Sub

    ''' <summary>
    ''' A repeated name raises DeviceAlreadyExistsException instead of adding a second entry; a
    ''' Nothing value fails when its Name is read.
    ''' </summary>
    Public Sub Add(ByRef value As Device)
        If Contains(value.Name) = False Then
            InnerList.Add(value)
        Else
            Throw New Global.CalvoRix.Exceptions.DeviceAlreadyExistsException()
        End If
    End Sub

    ''' <summary>
    ''' True only when Item finds a device with this name.
    ''' </summary>
    Public Function Contains(ByRef Name As String) As Boolean
        Return InnerList.Contains(Me(Name))
    End Function

    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As Device
        Get
            For Each Device As Device In Me
                If Device.Name = Name Then
                    Return Device
                End If
            Next
            Return Nothing
        End Get
    End Property
End Class

''' <summary>
''' One communication channel served by the polling thread; it owns the drivers attached by channel
''' and the optional modem used for dialed connections.
''' </summary>
Public Class Device
    Inherits Common.Threading.PollingThread
    Private mName As String
    ''' <summary>
    ''' Disconnect decrements this and tears the device down only when it reaches zero or below,
    ''' clamping it back to 0.
    ''' </summary>
    Public Clients As Integer = 0

    Private mOpen As Boolean = False
    Private mBreak As Boolean = False
    ''' <summary>
    ''' Number last dialed by ConnectRemote; while a remote link is up, Connect compares a new
    ''' request against it.
    ''' </summary>
    Private mNumber As String = ""
    Private mIODevice As IComunicationDevice
    Private mDevicesLocker As ReaderWriterLock
    ''' <summary>
    ''' Missions list given through SetMissions; the list object itself is also the monitor that
    ''' guards it.
    ''' </summary>
    Private mMissions As Common.Network.Missions
    ''' <summary>
    ''' Set after a modem CONNECT and cleared by Close, a successful hang-up or the periodic modem
    ''' attention check.
    ''' </summary>
    Private mRemoteConnected As Boolean = False

    Public Event ConnectedToRemote()
    Public Modem As ModemDriver
    Public LastModemResponse As String
    Public RemoteConnection As Boolean
    Public RemoteConfiguration As String
    Public Configuration As String = ""
    ''' <summary>
    ''' Copied onto the communication device each time Open actually opens it, so changes made while
    ''' the device is open take effect on the next open.
    ''' </summary>
    Public ReceiveTimeout As Integer = 250
    Public ReceiveDelayTimeout As Integer = 100
    Public SendDelayTimeout As Integer = 100
    Public Echo As Boolean
    Public TelephoneNumber As String
    Private mDrivers As New Drivers.Drivers
    ''' <summary>
    ''' Guards mDrivers; every accessor below takes the writer lock with an infinite wait, reads
    ''' included.
    ''' </summary>
    Private mDriverLocker As New ReaderWriterLock

    ''' <summary>
    ''' Guards mBreak for the Break setter and the first check in Connect.
    ''' </summary>
    Private mBreakLocker As New ReaderWriterLock

    Public Sub AddDriver(ByVal Driver As Drivers.Driver)
        mDriverLocker.AcquireWriterLock(-1)
        ' Channels are unique per device, so Drivers.Add throws ChannelAlreadyExistsException for
        ' a repeated channel.
        mDrivers.Add(Driver)
        mDriverLocker.ReleaseWriterLock()
    End Sub

    Public Function DriversCount() As Integer
        mDriverLocker.AcquireWriterLock(-1)
        DriversCount = mDrivers.Count
        mDriverLocker.ReleaseWriterLock()
    End Function

    ''' <summary>
    ''' Returns Nothing when no driver sits on the channel; OnPolling and Disconnect use this to
    ''' decide whether a mission belongs to this device.
    ''' </summary>
    Public Function GetDriver(ByVal channel As Integer) As Drivers.Driver
        mDriverLocker.AcquireWriterLock(-1)
        GetDriver = mDrivers(channel)
        mDriverLocker.ReleaseWriterLock()
    End Function

    Public Function ContainsDriver(ByVal channel As Integer) As Boolean
        mDriverLocker.AcquireWriterLock(-1)
        ContainsDriver = mDrivers.Contains(channel)
        mDriverLocker.ReleaseWriterLock()
    End Function

    ''' <summary>
    ''' Setting True makes the next Connect return REMOTEBREAK before opening anything. If it is set
    ''' while dialing, a successful dial is also reported as REMOTEBREAK.
    ''' </summary>
    Public WriteOnly Property Break() As Boolean
        Set(ByVal Value As Boolean)
            mBreakLocker.AcquireWriterLock(-1)
            mBreak = Value
            mBreakLocker.ReleaseWriterLock()
        End Set
    End Property

    ''' <summary>
    ''' Only a SerialDevice has a properties form; any other device, or none, yields Nothing.
    ''' </summary>
    Public Function GetConfigurationForm() As CalvoRix.IO.UserInterfaces.UIDevicesProperties
        If mIODevice IsNot Nothing Then
            If TypeOf (mIODevice) Is SerialDevice Then
                Return New UserInterfaces.UISerialDeviceProperties()
            End If
        End If
        Return Nothing
    End Function

    Public Property IODevice() As IComunicationDevice
        Get
            Return mIODevice
        End Get
        Set(ByVal Value As IComunicationDevice)
            mIODevice = Value
        End Set
    End Property


    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return mOpen
        End Get
    End Property

    Public ReadOnly Property IsRemoteConnected() As Boolean
        Get
            Return mRemoteConnected
        End Get
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Sub SetMissions(ByVal Missions As Common.Network.Missions)
        mMissions = Missions
    End Sub

    Public Sub SetDevicesLocker(ByVal Locker As ReaderWriterLock)
        mDevicesLocker = Locker
    End Sub

    Public Enum ConnectResponse
        CONNECT
        BADCONFIGURATION
        ALREADYOPEN
        NOREMOTEADDRESS
        REMOTECONNECTIONINPROGRESS
        REMOTEBREAK
        REMOTENOCARRIER
        REMOTENODIALTONE
        REMOTEBUSY
        REMOTETIMEOUT
    End Enum

    ''' <summary>
    ''' Result of Open; ALREADYOPEN is returned for any exception raised while opening the device.
    ''' </summary>
    Private Enum OpenResponse
        OPEN
        ALREADYOPEN
        NOREMOTEADDRESS
    End Enum

    ''' <summary>
    ''' An exception from the device's Close is swallowed, and then the open and remote flags keep
    ''' their previous values; LastModemResponse is cleared either way.
    ''' </summary>
    Public Sub Close()
        LastModemResponse = ""
        Try
            mIODevice.Close()
            mRemoteConnected = False
            mOpen = False
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A closed device gets Configuration and the three timeouts applied first, so they are set
    ''' even when NOREMOTEADDRESS is returned. A device that is already open returns OPEN untouched.
    ''' </summary>
    Private Function Open() As OpenResponse
        If IsOpen = False Then
            mIODevice.Configure(Configuration)
            mIODevice.ReceiveTimeOut = ReceiveTimeout
            mIODevice.ReceiveDelayTimeOut = ReceiveDelayTimeout
            mIODevice.SendDelayTimeOut = SendDelayTimeout
            Try
                ' A dialed connection needs a number; an empty TelephoneNumber stops here, before
                ' the port is opened.
                If RemoteConnection And TelephoneNumber = "" Then
                    Return OpenResponse.NOREMOTEADDRESS
                End If
                mIODevice.Open()
                mOpen = True
                Return OpenResponse.OPEN
            Catch
                mOpen = False
                Return OpenResponse.ALREADYOPEN
            End Try
        Else
            Return OpenResponse.OPEN
        End If
    End Function

    ''' <summary>
    ''' Creates the modem on first use, binds it to the current communication device and clears its
    ''' break flag. It then sends RemoteConfiguration when that is not empty, and returns False only
    ''' if that AT command fails.
    ''' </summary>
    Private Function ConfigureRemoteConnection() As Boolean
        If RemoteConnection Then
            Echo = False
            If Modem Is Nothing Then
                Modem = New ModemDriver()
            End If
            Modem.IODevice = mIODevice
            Modem.Break = False
            If RemoteConfiguration <> "" Then
                If Modem.SendATCommand(RemoteConfiguration) = False Then
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns -1 when the connection is not remote; Connect only calls it for remote connections,
    ''' after ConfigureRemoteConnection succeeded.
    ''' </summary>
    Private Function ConnectRemote(ByVal TelephoneNumber As String) As ModemDriver.TypeOfResponse
        If RemoteConnection = False Then
            Return -1
        End If
        ' The server is notified before dialing starts; mNumber then records the number so a later
        ' Connect can tell a repeat request from a different one.
        Server.ServerEngine.SendRemoteConnecting(Me)
        mNumber = TelephoneNumber
        Modem.CallNumber(TelephoneNumber)
        Dim Response As ModemDriver.ModemResponse = Modem.WaitForResponse()
        LastModemResponse = Response.ResponseString
        Return Response.TypeOfResponse
    End Function

    ''' <summary>
    ''' Every return path releases the device monitor taken below. Example: with RemoteConnection
    ''' False, opening a closed device returns CONNECT without touching the modem. With
    ''' RemoteConnection True and a link already up, the same number returns CONNECT and a different
    ''' number returns REMOTECONNECTIONINPROGRESS.
    ''' </summary>
    Public Function Connect(ByVal TelephoneNumber As String) As ConnectResponse
        mBreakLocker.AcquireWriterLock(-1)
        If mBreak Then
            mBreakLocker.ReleaseWriterLock()
            Return ConnectResponse.REMOTEBREAK
        Else
            mBreakLocker.ReleaseWriterLock()
        End If
        ' Serializes Connect against Disconnect and OnPolling, which lock the same object.
        Monitor.Enter(Me)
        Me.TelephoneNumber = TelephoneNumber
        Select Case Open()
            Case OpenResponse.ALREADYOPEN
                Monitor.Exit(Me)
                Return ConnectResponse.ALREADYOPEN
            Case OpenResponse.NOREMOTEADDRESS
                Monitor.Exit(Me)
                Return ConnectResponse.NOREMOTEADDRESS
            Case OpenResponse.OPEN
                If IsRemoteConnected Then
                    If TelephoneNumber = mNumber Then
                        Monitor.Exit(Me)
                        Return ConnectResponse.CONNECT
                    Else
                        Monitor.Exit(Me)
                        Return ConnectResponse.REMOTECONNECTIONINPROGRESS
                    End If
                Else
                    If RemoteConnection Then
                        If Not ConfigureRemoteConnection() Then
                            Monitor.Exit(Me)
                            Return ConnectResponse.BADCONFIGURATION
                        End If
                    Else
                        Monitor.Exit(Me)
                        Return ConnectResponse.CONNECT
                    End If
                End If
        End Select
        ' Reached only for a remote connection that is open, not yet connected and configured.
        ' Each modem response maps onto a ConnectResponse, and any unlisted response counts as
        ' REMOTENOCARRIER.
        Select Case ConnectRemote(TelephoneNumber)
            Case ModemDriver.TypeOfResponse.BREAK
                Monitor.Exit(Me)
                Return ConnectResponse.REMOTEBREAK
            Case ModemDriver.TypeOfResponse.BUSY
                Monitor.Exit(Me)
                Return ConnectResponse.REMOTEBUSY
            Case ModemDriver.TypeOfResponse.NOCARRIER
                Monitor.Exit(Me)
                Return ConnectResponse.REMOTENOCARRIER
            Case ModemDriver.TypeOfResponse.NODIALTONE
                Monitor.Exit(Me)
                Return ConnectResponse.REMOTENODIALTONE
            Case ModemDriver.TypeOfResponse.TIMEOUT
                Monitor.Exit(Me)
                Return ConnectResponse.REMOTETIMEOUT
            Case ModemDriver.TypeOfResponse.CONNECT
                If RemoteConnection Then
                    mRemoteConnected = True
                End If
                Monitor.Exit(Me)
                ' mBreak is read again after the monitor is released, so a break set during
                ' dialing yields REMOTEBREAK even though mRemoteConnected is already True.
                If mBreak Then
                    Return ConnectResponse.REMOTEBREAK
                Else
                    Return ConnectResponse.CONNECT
                End If
            Case Else
                Monitor.Exit(Me)
                Return ConnectResponse.REMOTENOCARRIER
        End Select
    End Function

    ''' <summary>
    ''' Releases one client. Example: Clients 2 becomes 1 and True is returned with nothing closed.
    ''' At zero the device is torn down, and False comes back only when the modem hang-up fails; the
    ''' device is closed in that case too.
    ''' </summary>
    Public Function Disconnect() As Boolean
        Monitor.Enter(Me)
        Clients -= 1
        If Clients <= 0 Then
            Clients = 0
            ' Missions whose source channel has a driver on this device are gathered first and
            ' removed in a second loop, because the list cannot change while it is being
            ' enumerated.
            Monitor.Enter(mMissions)
            Dim Deleted As New Common.Network.Missions
            For Each mission As Common.Network.Mission In mMissions
                If GetDriver(Common.Network.Source.Parse(mission.Source).Channel) IsNot Nothing Then
                    Deleted.Add(mission)
                End If
            Next
            For Each mission As Common.Network.Mission In Deleted
                mMissions.Remove(mission)
            Next
            Monitor.Exit(mMissions)
            If IsRemoteConnected Then
                If DisconnectRemote() Then
                    Close()
                    Monitor.Exit(Me)
                    Return True
                Else
                    Close()
                    Monitor.Exit(Me)
                    Return False
                End If
            Else
                Close()
                Monitor.Exit(Me)
                Return True
            End If
        Else
            Monitor.Exit(Me)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Uses the modem set up by ConfigureRemoteConnection; a failed EndCall leaves the link marked
    ''' as connected.
    ''' </summary>
    Public Function DisconnectRemote() As Boolean
        LastModemResponse = ""
        If Modem.EndCall() Then
            mRemoteConnected = False
            Return True
        Else
            mRemoteConnected = True
            Return False
        End If
    End Function

    ''' <summary>
    ''' The polling interval is handed to the base polling thread.
    ''' </summary>
    Public Sub New(ByVal PollingTimeToAssign As Integer)
        MyBase.New(PollingTimeToAssign)
    End Sub

    ''' <summary>
    ''' Serves at most one mission per call. Bit writes, buffer writes and special missions take
    ''' priority, and the read pass runs only when none of them is pending.
    ''' </summary>
    Public Overrides Sub OnPolling()
        ' Static, so it keeps its value across polls; it starts at DateTime.MinValue, which makes
        ' the first modem check run on the first poll of a remote link.
        Static LastModemCheck As DateTime
        If Not IsOpen Then Return
        Dim Driver As Drivers.Driver = Nothing
        Dim Found As Boolean
        Dim ServerMission As Common.Network.ServerMission
        Dim Request As String
        Dim ID As Integer
        Dim Bit As Boolean
        Dim BitNumber As Byte
        Dim BufferToSend As Byte()
        Dim ClientID As Integer
        Dim Source As New Common.Network.Source
        Request = ""
        BufferToSend = Nothing
        Dim Invalid As Boolean = False
        Dim InvalidMision As Common.Network.Mission.MissionErrors = Common.Network.Mission.MissionErrors.NONE
        Dim SpecialCode As Byte

        Dim Request_Found As Boolean = False
        Invalid = False
        ' Device monitor first, then the missions list, the same order Disconnect uses.
        Monitor.Enter(Me)
        Monitor.Enter(mMissions)
        ' The count is taken once under the lock; an empty list releases both locks and returns.
        Dim MissionsCount As Integer = mMissions.Count
        If MissionsCount = 0 Then
            Monitor.Exit(mMissions)
            Monitor.Exit(Me)
            Exit Sub
        End If
        Dim i As Integer = 0
        Found = False
        While i < MissionsCount
            ServerMission = CType(mMissions.GetAt(i), Common.Network.ServerMission)
            i = i + 1

            ' A candidate has not been handed to the IO or answered, and its source channel has a
            ' driver here. Candidates of other types, such as reads, fall through the Select
            ' without being taken.
            If ServerMission.RequestToIO = False And ServerMission.Responsed = False And Not Request_Found Then
                Driver = GetDriver(Common.Network.Source.Parse(ServerMission.Source).Channel)
                If Not Driver Is Nothing Then
                    Select Case TypeName(ServerMission)

                        Case "WriteBitMission"
                            Dim WriteBitMission As Server.Network.WriteBitMission = CType(ServerMission, Server.Network.WriteBitMission)

                            BitNumber = WriteBitMission.NumberOfBit
                            Bit = WriteBitMission.BitStatus
                            Request = TypeName(ServerMission)
                            ID = ServerMission.ID
                            ClientID = ServerMission.IDOfClient
                            Source = Common.Network.Source.Parse(ServerMission.Source)
                            ' Requested and RequestToIO mark the mission as claimed so later polls
                            ' skip it; Responsed stays False until the result is written back
                            ' below.
                            ServerMission.Requested = True
                            ServerMission.RequestToIO = True
                            ServerMission.Responsed = False
                            Request_Found = True
                            Exit While

                        Case "WriteBufferMission"
                            Dim WriteBufferMission As Server.Network.WriteBufferMission = CType(ServerMission, Server.Network.WriteBufferMission)

                            Request = TypeName(ServerMission)
                            ID = ServerMission.ID
                            ClientID = ServerMission.IDOfClient
                            Source = Common.Network.Source.Parse(ServerMission.Source)
                            ServerMission.Requested = True
                            ServerMission.RequestToIO = True
                            ServerMission.Responsed = False
                            ' The driver works on a copy, detached from the mission's own array.
                            BufferToSend = CType(WriteBufferMission.Buffer.Clone(), Byte())
                            Request_Found = True
                            Exit While

                        Case "SpecialMission"
                            Dim SpecialMission As Server.Network.SpecialMission = CType(ServerMission, Server.Network.SpecialMission)

                            Request = TypeName(ServerMission)
                            ID = ServerMission.ID
                            ClientID = ServerMission.IDOfClient
                            Source = Common.Network.Source.Parse(ServerMission.Source)
                            ServerMission.Requested = True
                            ServerMission.RequestToIO = True
                            ServerMission.Responsed = False
                            SpecialCode = CType(SpecialMission.Code, Byte)
                            BufferToSend = CType(SpecialMission.BufferToSend.Clone(), Byte())
                            Request_Found = True
                            Exit While
                    End Select
                End If
            End If
        End While
        i = 0
        Found = False
        If Request_Found = False Then
            ' Scans from index 0 for the first pending ReadBufferMission with a driver here,
            ' stopping on a hit or after MissionsCount entries; the count is at least 1, so the
            ' first GetAt is in range. Example: three missions with no pending read give i = 1, 2,
            ' 3, and the loop ends at 3.
            While Found = False
                ServerMission = CType(mMissions.GetAt(i), Common.Network.ServerMission)
                i = i + 1
                If TypeOf (ServerMission) Is Server.Network.ReadBufferMission Then
                    If ServerMission.RequestToIO = False And ServerMission.Responsed = False Then
                        Driver = GetDriver(Common.Network.Source.Parse(ServerMission.Source).Channel)
                        If Not Driver Is Nothing Then
                            Dim ReadBufferMission As Server.Network.ReadBufferMission = CType(ServerMission, Server.Network.ReadBufferMission)

                            Request = TypeName(ServerMission)
                            ID = ServerMission.ID
                            ClientID = ServerMission.IDOfClient


                            ServerMission.Requested = True
                            ServerMission.RequestToIO = True
                            ServerMission.Responsed = False

                            ' The read is time-stamped when it is claimed, not when the field
                            ' answers.
                            ReadBufferMission.TimeStamp = Now

                            Source = Common.Network.Source.Parse(ServerMission.Source)

                            ' The mission's own buffer array goes to the driver without copying,
                            ' and a clone of it is stored back as the result afterwards.
                            BufferToSend = ReadBufferMission.Buffer
                            Found = True
                        Else
                            Found = False
                        End If
                    End If
                End If
                If i = MissionsCount Then
                    Found = True
                End If
            End While
        End If
        ' The missions list is released during the field exchange so other threads can use it,
        ' while the device monitor stays held.
        Monitor.Exit(mMissions)
        Thread.Sleep(10)
        If Not Driver Is Nothing Then
            Select Case Request
                Case "ReadBufferMission"

                    Dim Success As Boolean = False
                    Dim I1 As Integer = 0
                    ' CRC errors add 1 and wait 250 ms, and other errors add 2, so repeated CRC
                    ' errors allow four attempts and repeated timeouts two. Example: a CRC error
                    ' then timeouts runs attempts at 0, 1 and 3, then stops at 5.
                    While I1 <= 3
                        Success = Driver.IODriver.ReadBuffer(Source.Header, Source.FromAddress, Source.ToAddress, BufferToSend)
                        If Success Then
                            Exit While
                        Else
                            If Driver.IODriver.LastError = CalvoRix.IO.Drivers.IIODriver.Errors.CRCERROR Then
                                I1 += 1
                                Thread.Sleep(250)
                            Else
                                I1 += 2
                            End If
                        End If
                    End While
                    If Success Then
                        Invalid = False
                    Else
                        Invalid = True
                        ' Errors not listed here, FAILED included, are reported as NONE although
                        ' the mission is marked invalid.
                        Select Case Driver.IODriver.LastError
                            Case IIODriver.Errors.CRCERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.WRONGCRC
                            Case IIODriver.Errors.ILLEGALACCESS
                                InvalidMision = Common.Network.Mission.MissionErrors.ACCESSERROR
                            Case IIODriver.Errors.TIMEOUTERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.TIMEOUTOFFIELD
                            Case IIODriver.Errors.SIMULATEERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.SIMULATEERROR
                            Case Else
                                InvalidMision = Common.Network.Mission.MissionErrors.NONE
                        End Select
                    End If
                Case "WriteBitMission"
                    If Driver.IODriver.WriteBit(Source.Header, Source.FromAddress, Bit, BitNumber) Then
                        Invalid = False
                    Else
                        Invalid = True
                        ' Errors not listed leave InvalidMision at its initial NONE.
                        Select Case Driver.IODriver.LastError
                            Case IIODriver.Errors.CRCERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.WRONGCRC
                            Case IIODriver.Errors.ILLEGALACCESS
                                InvalidMision = Common.Network.Mission.MissionErrors.ACCESSERROR
                            Case IIODriver.Errors.TIMEOUTERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.TIMEOUTOFFIELD
                            Case IIODriver.Errors.FAILED
                                InvalidMision = Common.Network.Mission.MissionErrors.FAILED
                            Case IIODriver.Errors.SIMULATEERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.SIMULATEERROR
                        End Select
                    End If
                Case "WriteBufferMission"
                    If Driver.IODriver.WriteBuffer(Source.Header, Source.FromAddress, BufferToSend) Then
                        Invalid = False
                    Else
                        Invalid = True
                        Select Case Driver.IODriver.LastError
                            Case IIODriver.Errors.CRCERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.WRONGCRC
                            Case IIODriver.Errors.ILLEGALACCESS
                                InvalidMision = Common.Network.Mission.MissionErrors.ACCESSERROR
                            Case IIODriver.Errors.TIMEOUTERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.TIMEOUTOFFIELD
                            Case IIODriver.Errors.FAILED
                                InvalidMision = Common.Network.Mission.MissionErrors.FAILED
                            Case IIODriver.Errors.SIMULATEERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.SIMULATEERROR
                        End Select
                    End If
                Case "SpecialMission"
                    Dim tempBuffer As Byte() = Nothing
                    ' On success the reply buffer replaces BufferToSend. On failure BufferToSend
                    ' still holds the request copy, and that copy is what gets stored as
                    ' BufferReceived.
                    If Driver.IODriver.Special(Source.Header, SpecialCode, BufferToSend, tempBuffer) Then
                        Invalid = False
                        BufferToSend = CType(tempBuffer.Clone, Byte())
                    Else
                        Invalid = True
                        Select Case Driver.IODriver.LastError
                            Case IIODriver.Errors.CRCERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.WRONGCRC
                            Case IIODriver.Errors.ILLEGALACCESS
                                InvalidMision = Common.Network.Mission.MissionErrors.ACCESSERROR
                            Case IIODriver.Errors.TIMEOUTERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.TIMEOUTOFFIELD
                            Case IIODriver.Errors.FAILED
                                InvalidMision = Common.Network.Mission.MissionErrors.FAILED
                            Case IIODriver.Errors.SIMULATEERROR
                                InvalidMision = Common.Network.Mission.MissionErrors.SIMULATEERROR
                        End Select
                    End If
            End Select
        End If
        Monitor.Enter(mMissions)
        ' The claimed mission is found again by its ID together with its client ID, since the list
        ' may have changed while unlocked; each entry matching both is updated.
        For Each mission As Common.Network.ServerMission In mMissions
            If mission.ID = ID AndAlso ClientID = mission.IDOfClient Then


                mission.Responsed = True
                mission.TimeOfResponse = Now
                mission.Invalid = Invalid
                mission.InvalidReason = InvalidMision

                Select Case Request
                    Case "ReadBufferMission"
                        Dim ReadBufferMission As Server.Network.ReadBufferMission = CType(mission, Server.Network.ReadBufferMission)
                        ' A clone is stored, so the mission does not share its array with the
                        ' buffer the driver used.
                        ReadBufferMission.Buffer = CType(BufferToSend.Clone(), Byte())
                    Case "WriteBitMission"
                    Case "WriteBufferMission"
                    Case "SpecialMission"
                        Dim SpecialMission As Server.Network.SpecialMission = CType(mission, Server.Network.SpecialMission)
                        ' Write missions only receive the status fields set above, while a special
                        ' mission also gets the reply bytes.
                        SpecialMission.BufferReceived = CType(BufferToSend.Clone(), Byte())
                End Select
                mission.Responsed = True
            End If
        Next

        ' On a remote link the modem is checked once more than 20 seconds have passed since the
        ' last check. If it raises attention, the server is told of the break and the device is
        ' closed; the timer resets either way.
        If IsRemoteConnected Then
            If Now.Subtract(LastModemCheck).TotalSeconds > 20 Then
                If Modem.Attention Then
                    Server.ServerEngine.SendRemoteBreak(Me)
                    mRemoteConnected = False
                    Close()
                End If
                LastModemCheck = Now
            End If
        End If
        Monitor.Exit(mMissions)
        Monitor.Exit(Me)
    End Sub

End Class
End Namespace
