Imports System.Net
Imports System.Net.Sockets
Imports CalvoRix.Common.Network
Imports CalvoRix.Server
Imports CalvoRix.Server.Network
Imports CalvoRixServer

Namespace CalvoRix
    ''' <summary>
    ''' The data server as its start runs it (LoadServerConfiguration, Initialize, Listen, InitDevices) on
    ''' loopback, with one serial line (a pseudo-terminal joined by socat to stubs/CalvoRixDevice) driven
    ''' by IPICIODriver on channel 1, and its window (which stores the events). The licence check (HKLM\SOFTWARE\board32, no key here) refuses
    ''' every client; clients of the mission tests are put in the state acceptance leaves behind it.
    ''' </summary>
    Public Class DataServerFixture
        Implements IDisposable

        Public Const PASSWORD As String = "net-password"
        Public Port As Integer
        Private mDir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
        Private mDevice, mSocat As Process
        Private mWindow As UIServer

        Private Shared Function FreePort() As Integer
            Dim l As New TcpListener(IPAddress.Loopback, 0)
            l.Start()
            FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
            l.Stop()
        End Function

        Public Sub New()
            Directory.CreateDirectory(mDir)
            Dim DevicePort As Integer = FreePort()
            mDevice = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(GetType(DataServerFixture).Assembly.Location), "CalvoRixDevice.exe") & """ device " & DevicePort) With {.UseShellExecute = False})
            Dim Limit As Date = Now.AddSeconds(30)
            Do
                Try
                    Using Probe As New TcpClient("127.0.0.1", DevicePort)
                    End Using
                    Exit Do
                Catch ex As SocketException When Now < Limit
                    Threading.Thread.Sleep(100)
                End Try
            Loop
            mSocat = Process.Start(New ProcessStartInfo("socat", "pty,link=" & mDir & "/COM1,raw,echo=0 tcp:127.0.0.1:" & DevicePort) With {.UseShellExecute = False})
            While Not File.Exists(mDir & "/COM1")
                Threading.Thread.Sleep(100)
            End While
            Environment.SetEnvironmentVariable("CALVORIX_COM1", mDir & "/COM1")

            Port = FreePort()
            Dim Config As New ServerConfiguration With {.ListenPort = Port, .ServerIP = "127.0.0.1", .NetPassword = PASSWORD, .DataServerPath = mDir}
            Config.Devices = New Global.CalvoRix.IO.Devices
            Config.Drivers = New Global.CalvoRix.IO.Drivers.Drivers
            Dim Line As New Global.CalvoRix.IO.Device(10) With {.Name = "Linea1", .Configuration = "COM1,9600,n,8,1", .IODevice = New Global.CalvoRix.IO.SerialDevice()}
            Config.Devices.Add(Line)
            Config.Drivers.Add(New Global.CalvoRix.IO.Drivers.Driver With {.Channel = 1, .IODeviceName = "Linea1", .IODriver = New Global.CalvoRix.IO.Drivers.IPICIODriver()})
            ServerEngine.ServerConfiguration = Config
            ServerEngine.SaveServerConfiguration(mDir & "/Server Configuration.acx")
            ServerEngine.LoadServerConfiguration(mDir & "/Server Configuration.acx")
            ServerEngine.Initialize()
            ServerEngine.Listen()
            ServerEngine.InitDevices()
            mWindow = New UIServer
            mWindow.Show()
            Threading.Thread.Sleep(500)
        End Sub

        ''' <summary>What TCPIPServer does once a client passes the licence check: the client is listed and authorized.</summary>
        Public Shared Sub Accept(ByVal Message As TCPMessage)
            If Message.Type = "TCPConnectionRequest" Then Exit Sub
            ServerEngine.ClientsLocker.AcquireWriterLock(-1)
            If Not ServerEngine.Clients.Contains(Message.Connection.ID) Then
                ServerEngine.Clients.Add(New Client With {.ID = Message.Connection.ID, .Connection = CType(Message.Connection, ClientConnection), .DNS = "test", .CurrentUserName = ""})
                Message.Connection.Authorized = True
            End If
            ServerEngine.ClientsLocker.ReleaseWriterLock()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mWindow.Close()
            ServerEngine.Close()
            For Each p As Process In New Process() {mSocat, mDevice}
                If Not p.HasExited Then p.Kill()
            Next
        End Sub
    End Class

    ''' <summary>A client on the server's own connection class, gathering what the server sends.</summary>
    Public Class TestClient
        Public Connection As ClientConnection
        Public Received As New List(Of TCPMessage)
        Public Closed As Boolean

        Public Sub New(ByVal Port As Integer)
            Connection = New ClientConnection(New TcpClient("127.0.0.1", Port))
            Connection.Connected = True
            AddHandler Connection.MessageReceived, Sub(m As TCPMessage)
                                                       SyncLock Received
                                                           Received.Add(m)
                                                       End SyncLock
                                                   End Sub
            AddHandler Connection.Disconnected, Sub(c As ConnectionBase) Closed = True
        End Sub

        Public Function Send(Of T As TCPMessage)(ByVal Message As TCPMessage) As T
            Connection.SendMessage(Message)
            Dim Limit As Date = Now.AddSeconds(10)
            While Now < Limit AndAlso Not Closed
                SyncLock Received
                    For Each m As TCPMessage In Received
                        If TypeOf m Is T AndAlso (m.ID = Message.ID OrElse TypeOf m Is TCPEvent) Then Received.Remove(m) : Return CType(m, T)
                    Next
                End SyncLock
                Threading.Thread.Sleep(20)
            End While
            Return Nothing
        End Function
    End Class

    Public Class DataServerTests
        Implements IClassFixture(Of DataServerFixture)

        Private mServer As DataServerFixture

        Public Sub New(ByVal Server As DataServerFixture)
            mServer = Server
        End Sub

        Private Shared Function Source(ByVal From As Integer, ByVal [To] As Integer) As String
            Return New Source With {.Channel = 1, .Header = 1, .FromAddress = From, .ToAddress = [To]}.ToString
        End Function

        Private Function OpenSystem() As TestClient
            AddHandler ServerEngine.MessageReceived, AddressOf DataServerFixture.Accept
            Dim Client As New TestClient(mServer.Port)
            Dim Open As New [Event]([Event].EventGroup.OTHERS) With {.Notify = [Event].NotifyType.SYSTEMOPEN, .SystemName = "Prova", .Argument = "<CH:1>"}
            Dim Reply As TCPEvent = Client.Send(Of TCPEvent)(Open.CreateTCPMessage())
            RemoveHandler ServerEngine.MessageReceived, AddressOf DataServerFixture.Accept
            Assert.Equal([Event].NotifyType.COMINITIALIZED, Reply.Notify)
            Return Client
        End Function

        <Fact>
        Public Sub ServesWritesReadsBitsAndSpecialsFromTheSerialDevice()
            Dim Client As TestClient = OpenSystem()
            Dim Write As New TCPWriteBuffer(TCPMessage.TypeOfClients.CLIENT) With {.Source = Source(16, 19), .Buffer = New Byte() {1, 2, 3, 4}}
            Assert.False(Client.Send(Of TCPWriteBufferResponse)(Write).Invalid)
            Dim Bit As New TCPWriteBit(TCPMessage.TypeOfClients.CLIENT) With {.Source = Source(17, 17), .NumberOfBit = 7, .BitStatus = True}
            Assert.False(Client.Send(Of TCPWriteBitResponse)(Bit).Invalid)
            Dim Read As New TCPReadBuffer(TCPMessage.TypeOfClients.CLIENT) With {.Source = Source(16, 19), .Buffer = New Byte(3) {}}
            Dim Answer As TCPReadBufferResponse = Client.Send(Of TCPReadBufferResponse)(Read)
            Assert.False(Answer.Invalid)
            Assert.Equal(New Byte() {1, 130, 3, 4}, Answer.Buffer)
            Dim Clock As New TCPSpecial(TCPMessage.TypeOfClients.CLIENT) With {.Source = Source(0, 0), .Code = 13, .BufferToSend = New Byte() {&H45, &H12, &H55, &H63, 25, 64}}
            Dim Special As TCPSpecialResponse = Client.Send(Of TCPSpecialResponse)(Clock)
            Assert.False(Special.Invalid)
            Assert.Equal(Clock.BufferToSend, Special.BufferReceived)
        End Sub

        ' An open whose channel number does not fit an Integer fails on the server, which then
        ' still answers the next open. It is sent by a client already let in.
        <Fact>
        Public Sub AnOpenWithAChannelNumberTooLargeToReadLeavesTheDevicesFreeForTheNextOpen()
            Dim Client As TestClient = OpenSystem()
            Client.Connection.SendMessage(New [Event]([Event].EventGroup.OTHERS) With {.Notify = [Event].NotifyType.SYSTEMOPEN, .SystemName = "Prova", .Argument = "<CH:99999999999>"}.CreateTCPMessage())
            Threading.Thread.Sleep(500)
            OpenSystem()
        End Sub

        <Fact>
        Public Sub AReadOutsideTheDeviceMemoryComesBackInvalid()
            Dim Client As TestClient = OpenSystem()
            Dim Read As New TCPReadBuffer(TCPMessage.TypeOfClients.CLIENT) With {.Source = Source(&HFFFF0, &HFFFFF), .Buffer = New Byte(15) {}}
            Assert.True(Client.Send(Of TCPReadBufferResponse)(Read).Invalid)
        End Sub

        <Fact>
        Public Sub RefusesAWrongPasswordAndTheLicenceRefusesTheRightOne()
            Dim Wrong As New TestClient(mServer.Port)
            Dim Refused As TCPConnectionResponse = Wrong.Send(Of TCPConnectionResponse)(New TCPConnectionRequest(TCPMessage.TypeOfClients.CLIENT, "wrong"))
            Assert.False(Refused.ConnectionAccepted)
            Dim Right As New TestClient(mServer.Port)
            Assert.Null(Right.Send(Of TCPConnectionResponse)(New TCPConnectionRequest(TCPMessage.TypeOfClients.CLIENT, DataServerFixture.PASSWORD)))
            Assert.True(Right.Closed)
        End Sub

        Private Shared Sub Pump(ByVal Done As Func(Of Boolean))
            Dim Limit As Date = Now.AddSeconds(10)
            While Not Done() AndAlso Now < Limit
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
        End Sub

        <Fact>
        Public Sub AnEventAClientSendsIsStoredOnce()
            AddHandler ServerEngine.MessageReceived, AddressOf DataServerFixture.Accept
            Dim Client As New TestClient(mServer.Port)
            Client.Connection.SendMessage(New [Event]([Event].EventGroup.LOGIN) With {.Notify = [Event].NotifyType.LOGIN, .Type = [Event].TypeOfEvent.INFO, _
                .[Date] = Now, .Description = "Login once", .Node = "test", .UserName = "once"}.CreateTCPMessage())
            Dim Log As New Global.CalvoRix.Common.UserInterfaces.UIEvents
            Dim Logins As Func(Of Integer) = Function()
                                                 Log.StoreFile = ServerEngine.ServerConfiguration.DataServerPath & "\" & Global.CalvoRix.Common.Resources.FileResources.FileName(Global.CalvoRix.Common.Resources.FileResources.FileNames.EventsFile)
                                                 Return CType(Log.Controls.Find("lswEvents", True)(0), ListView).Items.Cast(Of ListViewItem)().Count(Function(i) i.Text = "Login once")
                                             End Function
            Pump(Function() Logins() > 0)
            Threading.Thread.Sleep(500)
            RemoveHandler ServerEngine.MessageReceived, AddressOf DataServerFixture.Accept
            Assert.Equal(1, Logins())
            Log.Dispose()
        End Sub

        <Fact>
        Public Sub HmiOpensASystemAndItsRunTimePageReadsAndWritesTheDeviceValue()
            ' The licence check refuses every client here; the test begins behind it, accepting the
            ' HMI's connection as onClientConnected does once the licence allows one more client.
            Dim TCPServer As TCPIPServer = CType(GetType(ServerEngine).GetField("mTCPServer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), TCPIPServer)
            Dim Check As TCPIPServer.ConnectionDelegate = TCPServer.ClientConnected
            TCPServer.ClientConnected = Sub(Request, Response)
                                            ServerEngine.ClientsLocker.AcquireWriterLock(-1)
                                            ServerEngine.Clients.Add(New Client With {.ID = Request.ClientID, .Connection = CType(Request.Connection, ClientConnection), .DNS = Request.ClientDNS, .CurrentUserName = Request.ClientCurrentUserName})
                                            ServerEngine.ClientsLocker.ReleaseWriterLock()
                                        End Sub
            Try
                Dim Device As TestClient = OpenSystem()
                Device.Send(Of TCPWriteBufferResponse)(New TCPWriteBuffer(TCPMessage.TypeOfClients.CLIENT) With {.Source = Source(32, 33), .Buffer = New Byte() {42, 1}})

                Dim Dir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
                Directory.CreateDirectory(Dir)
                Global.CalvoRix.Client.ClientEngine.ClientConfiguration = New Global.CalvoRix.Client.ClientConfiguration With {
                    .DataServerPath = Dir, .IOServerIP = "127.0.0.1", .IOServerListenPort = mServer.Port, .NetPassword = DataServerFixture.PASSWORD}
                Dim Plant As New Global.CalvoRix.Client.SystemStructure.System With {.Name = "Linea", .TelephoneNumber = ""}
                Dim Level As New Global.CalvoRix.Client.SystemStructure.NumericTag With {.Name = "Livello"}
                Level.Source = New Source With {.Channel = 1, .Header = 1, .FromAddress = 32, .ToAddress = 33}
                Plant.Tags.Add(Level)
                Dim Home As New Global.CalvoRix.Client.SystemStructure.Page With {.Name = "Home"}
                Dim Gauge As New Global.CalvoRix.Client.SystemStructure.AnalogIcon With {.Name = "L1", .Font = New Font("Arial", 10), .SourceTags = New Specialized.StringCollection}
                Gauge.SourceTags.Add("Livello")
                Home.Icons.Add(Gauge)
                Plant.Pages.Add(Home)
                Global.CalvoRix.Client.ClientEngine.SaveSystem(Plant)

                Dim Opened As String = Nothing
                Global.CalvoRix.Client.ClientEngine.CanOpenSystem = Sub(Name) Opened = Name
                Global.CalvoRix.Client.ClientEngine.Security = New Global.CalvoRix.Client.Access.Security
                Global.CalvoRix.Client.ClientEngine.Initialize(Global.CalvoRix.Client.ClientEngine.TypeOfClientEngine.HMI)
                Global.CalvoRix.Client.ClientEngine.ConnectToServer()
                Global.CalvoRix.Client.ClientEngine.LoadSystemAndWait("Linea")
                Pump(Function() Opened IsNot Nothing)
                Assert.Equal("Linea", Opened)
                Global.CalvoRix.Client.ClientEngine.LoadSystem("Linea")
                Dim Page As Form = Global.CalvoRix.Client.ClientEngine.GetRunTimeUIPage("Home")
                Page.Show()
                Dim Tag As Global.CalvoRix.Client.SystemStructure.NumericTag = Global.CalvoRix.Client.ClientEngine.OpenSystem.Tags("Livello")
                Pump(Function() Not Tag.InvalidSource)
                Assert.Equal(298.0, CDbl(Tag.Value))
                Dim Written As Boolean
                Global.CalvoRix.Client.ClientEngine.SendWriteBufferMission(Tag, New Byte() {7, 0}, Sub(m) Written = True, Nothing)
                Pump(Function() Written AndAlso CDbl(Tag.Value) = 7.0)
                Page.Close()
                Assert.Equal(7.0, CDbl(Tag.Value))
            Finally
                Global.CalvoRix.Client.ClientEngine.Close()
                TCPServer.ClientConnected = Check
            End Try
        End Sub

        <Fact>
        Public Sub AlarmServerConnectsAndIsTakenAsTheServersAlarmServer()
            Dim Dir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Dir)
            Global.CalvoRix.Client.AllarmEngine.AllarmConfiguration = New Global.CalvoRix.Client.AlarmServer.AllarmConfiguration With {
                .IOServerIP = "127.0.0.1", .IOServerListenPort = mServer.Port, .NetPassword = DataServerFixture.PASSWORD, .DataServerPath = Dir}
            Global.CalvoRix.Client.AllarmEngine.Initialize()
            Global.CalvoRix.Client.AllarmEngine.ConnectToServer()
            Pump(Function() ServerEngine.IsServerAllarmConnect())
            Assert.True(ServerEngine.IsServerAllarmConnect())
            Global.CalvoRix.Client.AllarmEngine.Close()
            Pump(Function() Not ServerEngine.IsServerAllarmConnect())
            Assert.False(ServerEngine.IsServerAllarmConnect())
        End Sub

        <Fact>
        Public Sub ServerWindowListsARefusedClientByItsAddressAndDebugsTheNetwork()
            Dim Window As New UIServer
            Window.Show()
            Try
            CType(Window.Controls.OfType(Of Button)().First(), Button).PerformClick()
            Dim Debugging As Form = Application.OpenForms.OfType(Of Global.CalvoRix.Common.UserInterfaces.UINetworkDebugging)().First()
            Dim Received As ListBox = CType(Debugging.Controls.Find("lstTCPReceiveMessages", True)(0), ListBox)
            Dim Intruder As New TestClient(mServer.Port)
            Intruder.Send(Of TCPConnectionResponse)(New TCPConnectionRequest(TCPMessage.TypeOfClients.CLIENT, "wrong"))
            Dim Address As String = Intruder.Connection.Socket.Client.LocalEndPoint.ToString
            Intruder.Connection.SendMessage(New TCPDisconnect(TCPMessage.TypeOfClients.CLIENT))
            Dim Clients As ListView = Window.Controls.OfType(Of ListView)().First()
            Pump(Function() Clients.Items.Count > 0 AndAlso Received.Items.Count > 0)
            Assert.Contains(Clients.Items.Cast(Of ListViewItem)(), Function(i) i.SubItems(1).Text = Address AndAlso i.SubItems(4).Text = "Rifiutato")
            Assert.Contains(Received.Items.Cast(Of String)(), Function(Line) Line.Contains("TCPConnectionRequest"))
            Finally
                Window.Close()
            End Try
        End Sub

        ' A client that sends what the server can't read and hangs up: the server answers it, takes it
        ' as a refused client by its address, and goes on serving, also after clients that reset as they connect.
        <Fact>
        Public Sub AClientThatHangsUpIsTakenAsRefusedByItsAddress()
            Dim Gone As Network.Client = Nothing
            Dim Handler As ServerEngine.ClientDisconnectedEventHandler = Sub(c) Gone = c
            AddHandler ServerEngine.ClientDisconnected, Handler
            Try
                Dim Address As String
                Using Stranger As New TcpClient("127.0.0.1", mServer.Port)
                    Address = Stranger.Client.LocalEndPoint.ToString
                    Stranger.GetStream.Write(New Byte() {255, 255, 255, 255}, 0, 4)
                End Using
                Pump(Function() Gone IsNot Nothing)
                Assert.True(Gone.Refused)
                Assert.Equal(Address, Gone.DNS)
                For i As Integer = 1 To 20
                    Using Dropped As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp) With {.LingerState = New LingerOption(True, 0)}
                        Dropped.Connect(IPAddress.Loopback, mServer.Port)
                    End Using
                Next
                Dim Answered As New TestClient(mServer.Port)
                Assert.False(Answered.Send(Of TCPConnectionResponse)(New TCPConnectionRequest(TCPMessage.TypeOfClients.CLIENT, "wrong")).ConnectionAccepted)
                Answered.Connection.Stop()
            Finally
                RemoveHandler ServerEngine.ClientDisconnected, Handler
            End Try
        End Sub
    End Class

    Public Class NetworkThreadTests
        Private Shared Sub Answered(ByVal Request As TCPMessage, ByVal Response As TCPMessage)
        End Sub

        ' A message longer than a batch (8000) goes out alone, and one left for the next batch is
        ' listed as pending once, when it is sent.
        <Fact>
        Public Sub ALongMessageIsSentAloneAndEachMessageIsPendingOnce()
            Dim ToSend As New ListMessages, Pending As New ListMessages
            Dim Sender As New NetworkThread
            Sender.SetMessagesLocker(New ListMessages, ToSend, Pending, New Threading.ReaderWriterLock)
            Dim Connection As New ConnectionBase
            For Each Size As Integer In New Integer() {5000, 9000}
                ToSend.AddLast(New TCPSpecial(TCPMessage.TypeOfClients.CLIENT) With {.Source = "", .BufferToSend = New Byte(Size - 1) {}, .Connection = Connection, .CallBack = AddressOf Answered})
            Next
            Sender.OnPolling()
            Sender.OnPolling()
            Assert.Equal(0, ToSend.Count)
            Assert.Equal(2, Pending.Count)
        End Sub

        ' A message longer than one read (5000 bytes) comes whole, and so does the one sent after it.
        <Fact>
        Public Sub AMessageLongerThanOneReadArrivesWholeAndSoDoesTheNextOne()
            Dim Listener As New TcpListener(IPAddress.Loopback, 0)
            Listener.Start()
            Dim Receiver As New TestClient(CType(Listener.LocalEndpoint, IPEndPoint).Port)
            Dim Sender As New ClientConnection(Listener.AcceptTcpClient()) With {.Connected = True}
            Sender.SendMessage(New TCPSpecial(TCPMessage.TypeOfClients.CLIENT) With {.Source = "", .BufferToSend = New Byte(5999) {}})
            Sender.SendMessage(New TCPDisconnect(TCPMessage.TypeOfClients.CLIENT))
            Dim Limit As Date = Now.AddSeconds(10)
            While Receiver.Received.Count < 2 AndAlso Not Receiver.Closed AndAlso Now < Limit
                Threading.Thread.Sleep(20)
            End While
            Assert.Equal(6000, CType(Receiver.Received(0), TCPSpecial).BufferToSend.Length)
            Assert.IsType(Of TCPDisconnect)(Receiver.Received(1))
            Sender.Stop()
            Receiver.Connection.Stop()
            Listener.Stop()
        End Sub

        ''' <summary>Waits for the error box the server shows and closes it as a user would.</summary>
        Private Shared Sub CloseTheErrorBox()
            Dim Box As Form = Nothing
            Dim Limit As Date = Now.AddSeconds(30)
            While Box Is Nothing AndAlso Now < Limit
                Threading.Thread.Sleep(50)
                Box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(w) w.GetType().Name = "MessageBoxForm")
            End While
            Assert.NotNull(Box)
            Box.Invoke(New Action(AddressOf Box.Close))
        End Sub

        ' A server that cannot listen (here its address is a name, not an address) says so, and then closes as its start does at exit.
        <Fact>
        Public Sub AServerWhoseAddressIsNotValidSaysSoAndCloses()
            Dim Server As New TCPIPServer(13, "myhost")
            Server.SetMessagesLocker(New ListMessages, New Threading.ReaderWriterLock)
            Server.Start()
            Server.Listen()
            CloseTheErrorBox()
            Server.Close()
        End Sub
    End Class
End Namespace
