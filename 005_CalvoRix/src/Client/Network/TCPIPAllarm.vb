Imports CalvoRix.Common.Network
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets

Namespace Client.Network
''' <summary>
''' Classe per la gestione della connessione al server allarmi
''' </summary>
''' <remarks></remarks>
Public Class TCPIPAllarm : Inherits TCPIPClient
   

    Public Sub New(ByVal ListenPort As Integer, ByVal HostName As String)
        mListenPort = ListenPort
        mHostName = HostName
        mNetworkThread.SetThreadName("Allarm Network Thread")
    End Sub

    Public Overrides Sub DisconnectToServer()
        If Not ServerConnection Is Nothing AndAlso ServerConnection.Connected Then

            ' Identifies itself as SERVERALLARM. Unlike the base, this does not call Close, so
            ' delegates stay attached.
            Dim Disconnect As New TCPDisconnect(TCPMessage.TypeOfClients.SERVERALLARM)
            Disconnect.Connection = ServerConnection
            SendMessage(CType(Disconnect, TCPMessage))

            Thread.Sleep(200)
            ServerConnection.Stop()
            ServerConnection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as the base, but it uses the alarm server password and client type.
    ''' </summary>
    Public Overrides Sub ConnectToServer()
        Try

            'verifico se è possibile fare connessioni client
            mLockerConnection.AcquireWriterLock(-1)
            Dim NewConnection As TcpClient
            Dim ConnectionRequest As TCPConnectionRequest

            Try
                NewConnection = New TcpClient
                NewConnection.Connect(mHostName, mListenPort)

                ServerConnection = New ServerConnection(NewConnection)
                ServerConnection.Connected = True
                AddHandler ServerConnection.MessageReceived, AddressOf onMessageReceived

                ConnectionRequest = New TCPConnectionRequest(TCPMessage.TypeOfClients.SERVERALLARM, AllarmEngine.AllarmConfiguration.NetPassword)

                ConnectionRequest.Connection = ServerConnection

                'La callback del messaggio di request connection
                ConnectionRequest.CallBack = AddressOf onServerconnected

                SendMessage(CType(ConnectionRequest, TCPMessage))
            Catch ex As Exception
                ' Any failure, not only socket errors, becomes NotResolveServerException.
                ' ServerConnection.Connected is left as it was.
                Throw New CalvoRix.Exceptions.NotResolveServerException
            Finally

            End Try


        Finally
            mLockerConnection.ReleaseWriterLock()
        End Try
    End Sub

End Class

''' <summary>
''' Rappresenta il server
''' </summary>
''' <remarks></remarks>
Public Class Server
    ''' <summary>
    '''     Data di connessione dell'host
    ''' </summary>
    ''' <remarks></remarks>
    Public DateOfConnection As DateTime

    ''' <summary>
    ''' Restituisce il tempo trascorso dall'ultima connessione
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property TimeOfConnection() As TimeSpan
        Get
            ' Elapsed time since DateOfConnection, measured in local time.
            TimeOfConnection = Now.Subtract(DateOfConnection)
        End Get
    End Property

    Public Shared Function ConvertToDate(ByVal t As TimeSpan) As String
        ' Days are folded into hours and padded to at least four digits. For example, 1 day 2 h 3
        ' min 4 s gives "0026:03:04".
        Dim hga As Integer = t.Hours + t.Days * 24
        ConvertToDate = String.Concat((hga).ToString.PadLeft(4, "0"c), ":", t.Minutes.ToString.PadLeft(2, "0"c), ":", t.Seconds.ToString.PadLeft(2, "0"c))
    End Function
    ''' <summary>
    '''     DNS dell'host
    ''' </summary>
    ''' <remarks></remarks>
    Public DNS As String
    Public Connection As ServerConnection
    Public Sub New()
    End Sub
End Class
End Namespace
