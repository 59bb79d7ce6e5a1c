Imports System.Net.Sockets
Imports CalvoRix.Common.Network

Namespace Server.Network
Public Class ClientConnection
    Inherits ConnectionBase

    Public Sub New(ByVal TcpSocket As TcpClient)
        MyBase.New()
        Me.mTCPSocket = TcpSocket
        Me.mTCPSocket.NoDelay = False
        Me.IsClientConnection = True
        ' The peer's address while it is connected (Mono asks the system for it, which forgets it once the peer is gone:
        ' a client that resets as it connects leaves none).
        Try
            Me.HostName = TcpSocket.Client.RemoteEndPoint.ToString
        Catch ex As SocketException
        End Try
        mTCPSocket.ReceiveBufferSize = 5001
        mTCPSocket.SendBufferSize = 5001
        mTCPSocket.ReceiveTimeout = 10
        mTCPSocket.SendTimeout = 5

        mTCPSocket.GetStream.BeginRead(mBuffer, 0, 5000, AddressOf Me.DoRead, Nothing)
    End Sub
End Class
End Namespace
