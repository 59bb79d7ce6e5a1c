' Queues outgoing TCP messages and drains them from a polling thread. SetMessagesLocker must be
' called before polling starts, so that the thread shares the queues and the reader-writer lock
' with their owner. On each poll the thread holds the writer lock and batches queued messages that
' belong to the first message's connection, up to about 8000 length units. It sends the batch in
' one call, moves messages with a callback to the pending list and removes the sent messages from
' the queue.
Imports CalvoRix.Common.Threading

Namespace Common.Network

    Public Class ListMessages
        Inherits System.Collections.CollectionBase

        Public Sub Add(ByRef obj As TCPMessage)
            ' Add puts a message at the head and AddLast puts it at the tail, and OnPolling starts
            ' from index 0.
            Me.InnerList.Insert(0, obj)
        End Sub
        Public Sub AddLast(ByRef obj As TCPMessage)
            Me.InnerList.Insert(InnerList.Count, obj)
        End Sub
        Public Sub Remove(ByVal obj As TCPMessage)
            Me.InnerList.Remove(obj)
        End Sub

        Public Function GetAt(ByVal i As Integer) As TCPMessage

            Return CType(Me.InnerList.Item(i), TCPMessage)
        End Function
    End Class

    Public Class NetworkThread
        Inherits PollingThread

        Private mMessagesLocker As System.Threading.ReaderWriterLock
        Private mMessagesReceived As ListMessages
        Private mMessagesToSend As ListMessages
        Private mPendingMessages As ListMessages

        Public Sub SetMessagesLocker(ByVal MessagesReceived As ListMessages, ByVal MessagesToSend As ListMessages, ByVal PendingMessages As ListMessages, ByVal Locker As System.Threading.ReaderWriterLock)
            mMessagesLocker = Locker
            mMessagesReceived = MessagesReceived
            mMessagesToSend = MessagesToSend
            mPendingMessages = PendingMessages
        End Sub

        Public Overrides Sub OnPolling()

            ' A timeout of -1 waits indefinitely for the lock.
            mMessagesLocker.AcquireWriterLock(-1)
            Try

            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim o As TCPMessage
            Dim ind As Integer
            Dim listOfMessages As ListMessages
            Dim ActualMessagesToSend() As TCPMessage


            Dim CountMessagesToSend As Integer = mMessagesToSend.Count
            If CountMessagesToSend > 0 Then
                ReDim ActualMessagesToSend(CountMessagesToSend - 1)
                listOfMessages = New ListMessages
                ind = mMessagesToSend.GetAt(0).Connection.ID
                j = 0
                For i = 0 To CountMessagesToSend - 1
                    o = mMessagesToSend.GetAt(i)
                    If o.Connection.ID = ind Then
                        k = k + o.Length()
                        ' Example: lengths 5000 then 4000 give k = 9000 at the second message, so
                        ' only the first is sent, while a single message over 8000 still goes
                        ' alone because j is 0.
                        If k > 8000 AndAlso j > 0 Then Exit For
                        If Not o.CallBack Is Nothing Then
                            mPendingMessages.AddLast(o)
                        End If
                        ActualMessagesToSend(j) = o
                        j = j + 1
                        listOfMessages.Add(o)
                    End If
                Next
                ' Messages for other connections were skipped and stay queued for a later poll,
                ' and the array is trimmed to the j slots that were filled.
                If j < CountMessagesToSend Then
                    ReDim Preserve ActualMessagesToSend(j - 1)
                    CountMessagesToSend = j

                End If
                If CountMessagesToSend > 0 Then
                    mMessagesToSend.GetAt(0).Connection.SendMessage(ActualMessagesToSend)
                End If
                For Each o In listOfMessages
                    mMessagesToSend.Remove(o)
                Next

                listOfMessages = Nothing

            End If

            Finally
                mMessagesLocker.ReleaseWriterLock()
            End Try
        End Sub


        Public Sub New()
            MyBase.New(50)
        End Sub

    End Class
End Namespace
