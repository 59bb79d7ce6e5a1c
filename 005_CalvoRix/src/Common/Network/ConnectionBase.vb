' Keeps a list of TCP connections found by integer ID and, for each connection, turns the socket's
' byte stream into TCPMessage objects. Reading is a chain of asynchronous reads: DoRead ends one
' read, hands the bytes to BuildMessage, then posts the next read with itself as the callback.
' BuildMessage keeps partial data in a memory stream across reads and raises MessageReceived once
' for each decoded message. A zero-byte read or any exception raises Disconnected. Writes go
' through SendMessage or SendText, which lock the network stream so that concurrent writes don't
' interleave.
Imports System.Net, System.Net.Sockets, System.Threading
Imports System.Data
Imports CalvoRix.Common
Imports CalvoRix.Common.Utils
Imports System.IO

Namespace Common.Network
    Public Class Connections
        Inherits CollectionBase

        ''' <summary>
        ''' Linear scan of the list that returns the first connection with this ID, or Nothing when
        ''' none matches. Remove and Contains both go through this property, so they scan too.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal ID As Integer) As ConnectionBase
            Get
                Dim Connection As Network.ConnectionBase
                For Each Connection In Me.InnerList
                    If Connection.ID = ID Then
                        Return Connection
                    End If
                Next
                Return Nothing
            End Get
        End Property
        Public Sub Remove(ByVal ID As Integer)
            Me.InnerList.Remove(Me.Item(ID))
        End Sub
        Public Sub Add(ByRef value As ConnectionBase)
            Me.InnerList.Add(value)
        End Sub
        Public Function Contains(ByVal ID As Integer) As Boolean
            Return Me.InnerList.Contains(Item(ID))
        End Function
    End Class

    Public Class ConnectionBase
        Public Connected As Boolean = False
        Public ID As Integer
        Public DateOfConnection As DateTime
        Public HostName As String
        Public Delegate Sub MessageReceivedEventHandler(ByVal Message As TCPMessage)
        Public Event MessageReceived As MessageReceivedEventHandler

        Public Delegate Sub DisconnectedEventHandler(ByVal Connection As ConnectionBase)
        Public Event Disconnected As DisconnectedEventHandler

        Public Authorized As Boolean = False

        Public IsClientConnection As Boolean

        Protected mTCPSocket As TcpClient
        ''' <summary>
        ''' Receives each completed read. Every read asks for 5000 bytes and starts at index 0.
        ''' </summary>
        Protected mBuffer(5000) As Byte
        Protected mInputSerializer As New TCPMessageSerializer
        ''' <summary>
        ''' Holds bytes that have been received but not yet decoded, kept across reads until they
        ''' make up at least one whole message.
        ''' </summary>
        Protected mStream As New MemoryStream(5000)

        ''' <summary>
        ''' Shared by all connections. Each new instance takes the next value, and the counter wraps
        ''' from 99999 back to 1, so IDs stay in 1..99999 and repeat after that many connections.
        ''' </summary>
        Private Shared mIDCounter As Integer

        Private ReadOnly Property IDCounter() As Integer
            Get
                mIDCounter = mIDCounter + 1
                If mIDCounter = 100000 Then
                    mIDCounter = 1
                End If
                Return mIDCounter
            End Get
        End Property

        Public ReadOnly Property Socket() As TcpClient
            Get
                Return mTCPSocket
            End Get
        End Property

        Protected mOutputSerializer As New TCPMessageSerializer

        Public Sub New()
            ID = IDCounter
        End Sub


        ''' <summary>
        ''' Completion callback of BeginRead. It ends the current read, decodes what arrived, then
        ''' posts the next read with itself as the callback, so at most one read is outstanding per
        ''' connection.
        ''' </summary>
        Protected Sub DoRead(ByVal ar As IAsyncResult)

            Dim numberOfReadBytes As Integer
            Try
                If Not mTCPSocket Is Nothing Then
                    ' Read bookkeeping locks the same stream object that SendMessage and SendText
                    ' lock, so a read is never ended or posted in the middle of a write.
                    SyncLock mTCPSocket.GetStream
                        numberOfReadBytes = mTCPSocket.GetStream.EndRead(ar)
                    End SyncLock
                Else
                    Exit Sub
                End If

                ' Zero bytes means the peer closed its side. Disconnected is raised and no further
                ' read is posted. Unlike the catch path, this leaves Connected and the socket as
                ' they are.
                If numberOfReadBytes < 1 Then
                    'ho ricevuto 0 byte : chiudo il socket. 
                    RaiseEvent Disconnected(Me)
                    Exit Sub
                End If

                ' Any exception from here on, including one thrown by a MessageReceived handler,
                ' lands in the catch block and ends the connection.
                BuildMessage(mBuffer, 0, numberOfReadBytes)

                ' Stop may have cleared the socket while messages were being handled. In that case
                ' the chain ends here.
                If Not mTCPSocket Is Nothing Then
                    SyncLock mTCPSocket.GetStream
                        mTCPSocket.GetStream.BeginRead(mBuffer, 0, 5000, AddressOf DoRead, Nothing)
                    End SyncLock
                End If
            Catch E As Exception
                ' A peer that reset can't be answered (GetStream throws once the socket is no longer connected).
                If mTCPSocket IsNot Nothing AndAlso mTCPSocket.Connected Then SendText("CalvoRix.NET Unauthorized User")
                ' Connected is cleared before Disconnected is raised, so handlers that try to send
                ' find the connection already inactive. The socket is closed last.
                Connected = False
                RaiseEvent Disconnected(Me)
                If mTCPSocket IsNot Nothing Then mTCPSocket.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Appends a read's bytes to the pending stream and decodes as many messages as it now
        ''' holds. One call can raise MessageReceived zero or many times.
        ''' </summary>
        Private Sub BuildMessage(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal count As Integer)
            Dim i, iCount As Integer
            Dim Res As TCPMessage()
            Dim TCPMessage As TCPMessage

            Dim B(Buffer.Length - 1) As Byte
            Array.Copy(Buffer, Offset, B, 0, count)
            ' Added after what earlier reads left: a message may take more than one read, and a
            ' read may hold more than one message.
            mStream.Seek(0, SeekOrigin.End)
            mStream.Write(B, 0, count)

            Do
                Try
                    Res = TCPMessageSerializer.Deserialize(mStream)
                Catch ex As EndOfStreamException
                    Exit Sub ' the rest comes with the next read
                End Try
                ' Only the bytes after the messages read stay for the next.
                Dim Used As Integer = CInt(mStream.Position)
                ' Example: 120 bytes are buffered and Deserialize stops at position 100. The 20
                ' bytes after that position become the whole stream, and the loop tries again
                ' because the length is still above zero.
                B = mStream.ToArray
                mStream.SetLength(0)
                mStream.Write(B, Used, B.Length - Used)
                iCount = Res.GetLength(0)
                For i = 0 To iCount - 1
                    TCPMessage = Res(i)
                    ' Stamping the receiving connection lets handlers reply on it, and it is the
                    ' reference that pending-request matching compares.
                    TCPMessage.Connection = Me
                    RaiseEvent MessageReceived(TCPMessage)
                Next
            Loop While mStream.Length > 0
        End Sub

        ''' <summary>
        ''' Silently drops the messages when the connection isn't marked connected. Otherwise the
        ''' array is serialized straight onto the network stream under the stream lock.
        ''' </summary>
        Sub SendMessage(ByVal TCPMessages() As TCPMessage)
            If Not Connected Then Exit Sub
            SyncLock mTCPSocket.GetStream
                TCPMessageSerializer.Serialize(mTCPSocket.GetStream, TCPMessages)
            End SyncLock
        End Sub

        Sub SendText(ByVal message As String)
            If Not Connected Then Exit Sub
            SyncLock mTCPSocket.GetStream
                TCPMessageSerializer.Serialize(mTCPSocket.GetStream, message)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Wraps a single message in a one-element array, so single and batch sends share one wire
        ''' form.
        ''' </summary>
        Sub SendMessage(ByVal TCPMessage As TCPMessage)
            Dim Res(0) As TCPMessage
            Res(0) = TCPMessage
            SendMessage(Res)
        End Sub

        Sub [Stop]()
            ' Marked first: a read still pending fails on the closed socket and must not answer on it.
            If Connected Then
                Connected = False
                mTCPSocket.Close()
                ' With the reference cleared, a DoRead that completes later exits at its Nothing
                ' check, and the sends stop at their Connected check.
                mTCPSocket = Nothing
            End If
            Connected = False
        End Sub


    End Class

End Namespace
