Imports CalvoRix.Common.Network
Imports System.Net
Imports System.Threading
Imports System.Net.Sockets

Namespace Client.Network
''' <summary>
''' Connessione tra Server e Client
''' </summary>
''' <remarks></remarks>
Public Class ServerConnection : Inherits ConnectionBase
    Public Sub New(ByVal TcpSocket As System.Net.Sockets.TcpClient)


        mTCPSocket = TcpSocket
        ' Nagle stays enabled, so small messages may be coalesced.
        mTCPSocket.NoDelay = False
        IsClientConnection = False
        mTCPSocket.ReceiveBufferSize = 5001
        mTCPSocket.SendBufferSize = 5001
        ' These timeouts govern synchronous socket calls and do not affect BeginRead.
        mTCPSocket.ReceiveTimeout = 10
        mTCPSocket.SendTimeout = 5
        ' Reading starts here, before the owner attaches MessageReceived. The connection request
        ' is sent only after that handler is attached.
        mTCPSocket.GetStream.BeginRead(mBuffer, 0, 5000, AddressOf DoRead, Nothing)

    End Sub

End Class

''' <summary>
''' Classe utilizzata per gestire le connessioni con il server tramite TCP/IP
''' </summary>
''' <remarks></remarks>
Public Class TCPIPClient : Inherits TCPIPBase

    Public Delegate Sub ConnectionDelegate(ByVal Server As Server)
    Public Delegate Sub DisconnectionDelegate()

    Public ServerConnected As ConnectionDelegate
    Public ServerDisconnected As DisconnectionDelegate
    Public DisconnectionRequestOfServer As TCPDisconnect.CallBackDelegate
    Public MessageReceived As TCPIPBase.TCPMessageReceivedDelegate

    Public WithEvents ServerConnection As ServerConnection

    Protected mHostName As String
    ' One connection attempt at a time.
    Protected mLockerConnection As New ReaderWriterLock

    Public Overrides ReadOnly Property Connected() As Boolean
        Get
            ' Reports False when no connection exists.
            Return ServerConnection IsNot Nothing AndAlso ServerConnection.Connected
        End Get
    End Property

    ''' <summary>
    '''     Inizializzazione del thread polling ed inserisce i puntatori della lista messaggi e mission sia all'interno del thread sia del TCPIPBase
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal ListenPort As Integer, ByVal HostName As String)
        mListenPort = ListenPort
        mHostName = HostName
        mNetworkThread.SetThreadName("Client Network Thread")

    End Sub

    ''' <summary>
    ''' Disconnette il Client dal Server
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub DisconnectToServer()
        If Not ServerConnection Is Nothing AndAlso ServerConnection.Connected Then

            Dim Disconnect As New TCPDisconnect(TCPMessage.TypeOfClients.CLIENT)
            Disconnect.Connection = ServerConnection
            SendMessage(CType(Disconnect, TCPMessage))


            ' Waits 200 ms between queuing the disconnect and stopping the connection, so the
            ' message can go out.
            Thread.Sleep(200)
            If Not ServerConnection Is Nothing Then
                ServerConnection.Stop()
            End If

            ' Setting the WithEvents field to Nothing detaches the Disconnected handler.
            ServerConnection = Nothing

            ' Close clears every delegate, so no further ServerConnected or ServerDisconnected
            ' callbacks fire.
            Close()

        End If

    End Sub
    ''' <summary>
    ''' Connette il Client al server
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub ConnectToServer()
        Try

            'verifico se è possibile fare connessioni client
            mLockerConnection.AcquireWriterLock(-1)
            Dim NewConnection As TcpClient
            Dim ConnectionRequest As TCPConnectionRequest

            Try
                NewConnection = New TcpClient
                ' Connect blocks. Only a SocketException is turned into NotResolveServerException;
                ' other exceptions propagate unchanged.
                NewConnection.Connect(mHostName, mListenPort)

                ServerConnection = New ServerConnection(NewConnection)
                ' Marked connected before the server accepts. Acceptance is reported later by
                ' onServerconnected.
                ServerConnection.Connected = True
                AddHandler ServerConnection.MessageReceived, AddressOf onMessageReceived

                ConnectionRequest = New TCPConnectionRequest(TCPMessage.TypeOfClients.CLIENT, ClientEngine.ClientConfiguration.NetPassword)

                ConnectionRequest.Connection = ServerConnection

                'La callback del messaggio di request connection
                ConnectionRequest.CallBack = AddressOf onServerconnected

                ' The TCPConnectionResponse reply is matched to this request and runs
                ' onServerconnected.
                SendMessage(CType(ConnectionRequest, TCPMessage))
            Catch ex As System.Net.Sockets.SocketException
                If ServerConnection IsNot Nothing Then ServerConnection.Connected = False
                Throw New CalvoRix.Exceptions.NotResolveServerException
            Finally

            End Try


        Finally
            mLockerConnection.ReleaseWriterLock()
        End Try
    End Sub

    Protected Sub onServerconnected(ByVal TCPRequest As TCPMessage, ByVal TCPResponse As TCPMessage)
        'Controlla la risposta del server per stabilire se la connessione è stata accettata
        If CType(TCPResponse, TCPConnectionResponse).ConnectionAccepted Then
            'Creo l'entry
            If Not ServerConnected Is Nothing Then
                Dim Server As New Server
                Server.Connection = CType(TCPRequest.Connection, ServerConnection)
                Server.DateOfConnection = Now
                Server.DNS = TCPRequest.Node
                ServerConnected.Invoke(Server)
            End If
        Else
            If Not ServerConnected Is Nothing Then
                ' A rejected connection is reported as Nothing, so subscribers must handle
                ' Nothing.
                ServerConnected.Invoke(Nothing)
            End If
        End If

    End Sub
    Public Overrides Sub Close()
        MyBase.Close()
        ServerConnected = Nothing
        ServerDisconnected = Nothing
        DisconnectionRequestOfServer = Nothing
        MessageReceived = Nothing
    End Sub
    Protected Overrides Sub onMessageReceived(ByVal TCPMessage As TCPMessage)
        ' MessageReceived sees every message before type-specific handling.
        If MessageReceived IsNot Nothing Then
            MessageReceived.Invoke(TCPMessage)
        End If
        Select Case TCPMessage.Type
            Case "TCPConnectionResponse"
                ' Finds the original connection request; its CallBack is onServerconnected.
                Dim response As TCPMessage = GetPendingMessage(TCPMessage)
                response.CallBack.Invoke(response, TCPMessage)

            Case "TCPDisconnect"
                ' Must run before DisconnectToServer, whose Close clears this delegate.
                If DisconnectionRequestOfServer IsNot Nothing Then
                    DisconnectionRequestOfServer.Invoke()
                End If
                DisconnectToServer()


            Case "TCPEvent"
                Dim event_ As CalvoRix.Common.Network.Event
                Dim tcpEvent As TCPEvent = CType(TCPMessage, TCPEvent)
                event_ = New CalvoRix.Common.Network.Event(tcpEvent.EventGroup)
                event_.FillWithTCPMessage(tcpEvent)
                If EventReceived IsNot Nothing Then
                    EventReceived.Invoke(event_)
                End If
        End Select
        ' The base class handles the message after the client-specific cases.
        MyBase.onMessageReceived(TCPMessage)
    End Sub

    Public Sub New()
    End Sub

    Private Sub ServerConnection_Disconnected(ByVal Connection As ConnectionBase) Handles ServerConnection.Disconnected
        If ServerDisconnected IsNot Nothing Then
            ServerDisconnected.Invoke()
        End If
    End Sub


End Class
End Namespace
