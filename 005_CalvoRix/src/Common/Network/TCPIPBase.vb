' Base for TCP endpoints that exchange messages through three lists (to send, received and pending
' replies) shared with a NetworkThread under one ReaderWriterLock. SetMessagesLocker must run
' before Start and before any SendMessage, onMessageReceived or GetPendingMessage, because those
' use the lock and the received list it supplies. Start hands the lists and the lock to the
' network thread and starts it. GetPendingMessage pairs an incoming response with the request it
' answers, and Close stops the thread and waits for it to end.
Imports System.Net, System.Net.Sockets, System.Threading
Imports CalvoRix.Common
Imports CalvoRix.Common.Utils

Namespace Common.Network
    Public Class TCPIPBase
        Public Delegate Sub TCPMessageReceivedDelegate(ByVal TCPMessage As TCPMessage)
        Public Delegate Sub EventDelegate(ByVal [Event] As [Event])

        Public EventReceived As EventDelegate

        Protected mMessagesLocker As ReaderWriterLock

        Protected mMessagesToSend As New ListMessages
        Protected mMessagesReceived As ListMessages
        Protected mPendingMessages As New ListMessages
        Protected mListenPort As Integer = 13
        Protected mServerIP As String = "localhost"


        Protected mNetworkThread As New NetworkThread

        Public ReadOnly Property MessagesReceived() As ListMessages
            Get
                Return mMessagesReceived
            End Get
        End Property

        Public Sub SetMessagesLocker(ByVal MessagesReceived As ListMessages, ByVal Locker As ReaderWriterLock)
            mMessagesLocker = Locker
            mMessagesReceived = MessagesReceived
        End Sub

        ''' <summary>
        ''' Pairs a response with its request by the same connection object and the same message ID.
        ''' Every match is removed from the pending list and the last one found is returned, or
        ''' Nothing when none matches. Removal waits until the scan is over so that the GetAt
        ''' indices don't shift mid-loop. Example: two pending entries with ID 7 on that connection
        ''' are both dropped and the second is returned.
        ''' </summary>
        Protected Function GetPendingMessage(ByVal TCPResponse As TCPMessage) As TCPMessage
            mMessagesLocker.AcquireWriterLock(Timeout.Infinite)
            Dim k As Integer = 0
            Dim c As Integer = mPendingMessages.Count
            Dim TCPMessage As TCPMessage
            Dim result, messa As TCPMessage
            Dim messagetodelete As New ListMessages
            result = Nothing
            While k <= c - 1 'per ogni elemento nella lista delle richieste inviate
                TCPMessage = mPendingMessages.GetAt(k)
                'mi confronto col bufferpending
                If TCPMessage.Connection Is TCPResponse.Connection AndAlso TCPMessage.ID = TCPResponse.ID Then
                    result = TCPMessage
                    'e cancello tutti gli oggetti che hanno stesso ID
                    messagetodelete.Add(TCPMessage)
                End If
                k = k + 1
            End While

            For Each messa In messagetodelete
                mPendingMessages.Remove(messa)
            Next
            mMessagesLocker.ReleaseWriterLock()
            Return result
        End Function

        Public Overridable Sub Close()
            ' Stop is followed by Join, so Close returns only after the network thread has ended.
            ' Clearing the field makes a second Close do nothing.
            If Not mNetworkThread Is Nothing Then
                mNetworkThread.[Stop]()
                mNetworkThread.Join()
                mNetworkThread = Nothing
            End If
        End Sub

        Protected Overridable Sub onMessageReceived(ByVal TCPMessage As TCPMessage)
            ' Only mission requests and responses, including special ones, are queued for the
            ' consumer. Every other Type is ignored here. Type holds the runtime class name set in
            ' the TCPMessage constructor.
            Select Case TCPMessage.Type
                Case "TCPWriteBuffer", "TCPWriteBufferResponse", _
                     "TCPWriteBit", "TCPWriteBitResponse", _
                     "TCPReadBuffer", "TCPReadBufferResponse"
                    mMessagesLocker.AcquireWriterLock(Timeout.Infinite)
                    mMessagesReceived.AddLast(TCPMessage)
                    mMessagesLocker.ReleaseWriterLock()
                Case "TCPSpecial", "TCPSpecialResponse"
                    mMessagesLocker.AcquireWriterLock(Timeout.Infinite)
                    mMessagesReceived.AddLast(TCPMessage)
                    mMessagesLocker.ReleaseWriterLock()
            End Select
        End Sub

        Public Overridable ReadOnly Property Connected() As Boolean
            Get
                ' The base class always reports False, so SendMessage drops everything unless a
                ' subclass overrides this.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Only queues the message under the writer lock. The network thread does the actual
        ''' sending.
        ''' </summary>
        Public Sub SendMessage(ByRef TCPMessage As TCPMessage)
            If Not Connected Then Exit Sub
            mMessagesLocker.AcquireWriterLock(Timeout.Infinite)
            mMessagesToSend.AddLast(TCPMessage)
            mMessagesLocker.ReleaseWriterLock()
        End Sub

        Public Sub New()

        End Sub

        ''' <summary>
        ''' mMessagesReceived and mMessagesLocker come from SetMessagesLocker, so calling Start
        ''' first passes Nothing to the thread.
        ''' </summary>
        Sub Start()
            With mNetworkThread
                .SetMessagesLocker(mMessagesReceived, mMessagesToSend, mPendingMessages, mMessagesLocker)
                .Start()
            End With
        End Sub

    End Class

End Namespace
