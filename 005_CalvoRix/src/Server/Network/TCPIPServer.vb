Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports CalvoRix.Common.Network

Namespace Server.Network
Public Class TCPIPServer
    Inherits TCPIPBase
    'Delegates
    Public Delegate Sub DisconnectionDelegate(ByVal Connection As ConnectionBase)
    Public Delegate Sub ConnectionDelegate(ByVal TCPRequest As TCPConnectionRequest, ByVal TCPResponse As TCPConnectionResponse)
    'Events

    Public ClientDisconnected As DisconnectionDelegate
    Public ClientConnected As ConnectionDelegate

    Public Overrides ReadOnly Property Connected() As Boolean
        Get
            Return True
        End Get
    End Property
    Private mTCPListener As TcpListener
    Private mListenThread As Thread
    Public Shadows MessageReceived As TCPMessageReceivedDelegate
    Private mClientConnections As New Connections
    Public Sub New(ByVal ListenPort As Integer, ByVal ServerIP As String)
        MyBase.New()
        Me.mListenPort = ListenPort
        Me.mServerIP = ServerIP
        Me.mNetworkThread.SetThreadName("Server Network Thread")
    End Sub
    Public Sub Listen()
        mListenThread = New Thread(AddressOf DoListen)
        mListenThread.Name = "Listening Thread"
        mListenThread.Start()
    End Sub
    Public Overrides Sub Close()
        MyBase.Close()
        'No listener is made when the address is not valid
        If Not mTCPListener Is Nothing Then mTCPListener.Stop()
        Dim Connection As ClientConnection
        'Disconnect the listen thread and set it free !
        For Each Connection In mClientConnections
            Connection.Stop()
        Next
        mListenThread.Join()
    End Sub
    Public Sub DisconnectClient(ByVal Client As Client)
        Dim TCPDisconnect As New TCPDisconnect(TCPMessage.TypeOfClients.SERVER)
        TCPDisconnect.Connection = Client.Connection
        Me.SendMessage(TCPDisconnect)
    End Sub
    Private Sub DoListen()
        'Listen until it's not aborted
        Try
            If mServerIP.ToLower = "localhost" Then
                Dim AddressLocalHost As IPAddress = Dns.GetHostEntry("localhost").AddressList(0)
                mTCPListener = New TcpListener(AddressLocalHost, Me.mListenPort)
            ElseIf mServerIP.ToLower = "any" Then
                Dim AddressAny As IPAddress = IPAddress.Any
                mTCPListener = New TcpListener(AddressAny, Me.mListenPort)
            Else
                mTCPListener = New TcpListener(IPAddress.Parse(mServerIP), Me.mListenPort)
            End If

            mTCPListener.Start()
            While True
                'New client connected to the server
                Dim NewClientConnection As New ClientConnection(mTCPListener.AcceptTcpClient)
                NewClientConnection.Connected = True
                AddHandler NewClientConnection.MessageReceived, AddressOf Me.onMessageReceived
                AddHandler NewClientConnection.Disconnected, AddressOf Me.ondisconnectsocket
                mClientConnections.Add(NewClientConnection)
            End While
            'We are disposings ...return ....
        Catch ex As Exception
            'Close stops the listener once the network thread is gone; any other failure (a port in use, an address not valid) is shown
            If Not mNetworkThread Is Nothing Then Common.Resources.Messages.ShowMessageDialog(ex)
        End Try
    End Sub
    Protected Overrides Sub onMessageReceived(ByVal TCPMessage As TCPMessage)
        If Not MessageReceived Is Nothing Then
            MessageReceived(TCPMessage)
        End If
        'Recognize incoming messages
        Select Case TCPMessage.Type
            Case "TCPConnectionRequest"
                If CType(TCPMessage, Common.Network.TCPConnectionRequest).Password = ServerEngine.ServerConfiguration.NetPassword Then
                    TCPMessage.Connection.DateOfConnection = Now
                    TCPMessage.Connection.HostName = TCPMessage.Node
                    TCPMessage.Connection.ID = Client.GetNewID
                    CType(TCPMessage, Common.Network.TCPConnectionRequest).ClientID = TCPMessage.Connection.ID
                    If Not ClientConnected Is Nothing Then
                        ClientConnected(CType(TCPMessage, TCPConnectionRequest), Nothing)
                    End If

                    Dim TCPResponse As New TCPConnectionResponse(TCPMessage.TypeOfClients.SERVER)
                    TCPResponse.ID = TCPMessage.ID
                    TCPResponse.ConnectionAccepted = True
                    TCPMessage.Connection.Authorized = True
                    TCPResponse.ClientID = CType(TCPMessage, Common.Network.TCPConnectionRequest).ClientID
                    TCPMessage.Connection.SendMessage(TCPResponse)
                Else
                    Dim TCPResponse As New TCPConnectionResponse(TCPMessage.TypeOfClients.SERVER)
                    TCPResponse.ID = TCPMessage.ID
                    TCPResponse.ConnectionAccepted = False
                    TCPResponse.ClientID = CType(TCPMessage, Common.Network.TCPConnectionRequest).ClientID
                    TCPMessage.Connection.SendMessage(TCPResponse)
                    TCPMessage.Connection.Authorized = False
                End If
            Case "TCPDisconnect"
                If Not ClientDisconnected Is Nothing Then
                    ClientDisconnected(TCPMessage.Connection)
                End If
                TCPMessage.Connection.Stop()
            Case "TCPEvent"
                If TCPMessage.Connection.Authorized Then
                    Dim ReceivedEvent As TCPEvent = CType(TCPMessage, TCPEvent)
                    Dim newevent As New [Event](ReceivedEvent.EventGroup)
                    newevent.FillWithTCPMessage(ReceivedEvent)
                    If Not EventReceived Is Nothing Then
                        EventReceived(newevent)
                    End If
                End If
        End Select
        MyBase.onMessageReceived(TCPMessage)
    End Sub
    Public Sub ondisconnectsocket(ByVal connection As ConnectionBase)
        'If the server is connected to the client
        If Not Me.ClientDisconnected Is Nothing Then
            RemoveHandler connection.MessageReceived, AddressOf Me.onMessageReceived
            RemoveHandler connection.Disconnected, AddressOf Me.ondisconnectsocket
            Me.ClientDisconnected(connection)
        End If
        connection.Stop()
    End Sub
    Public Sub New()
        MyBase.New()
    End Sub
End Class
End Namespace
