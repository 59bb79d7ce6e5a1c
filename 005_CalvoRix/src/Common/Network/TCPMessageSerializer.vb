' Converts batches of TCP messages to and from a binary form written with BinaryWriter and read
' back with BinaryReader. A batch starts with the message count written twice, then every
' message's type name. Each message then follows with its common header (ID, Type, Node, client
' type) and the fields specific to its kind. Deserialize returns Nothing when the header counts
' disagree or a length is negative, and throws EndOfStreamException when the stream is too short
' for the declared data. Both methods must list the fields of every kind in the same order.
Imports System.Windows.Forms
Imports System.Net.Sockets
Imports System.IO
Imports CalvoRix.Common.Network

Namespace Common.Network
    Public Class TCPMessageSerializer

        ''' <summary>
        ''' Builds the whole batch in memory first, so the network stream receives it in a single
        ''' Write call.
        ''' </summary>
        Friend Shared Sub Serialize(ByRef stream As NetworkStream, ByVal TCPMessages() As TCPMessage)
            ' Serializza un comando
            Try
                ' 5000 is only the starting capacity, and the MemoryStream grows for larger
                ' batches.
                Dim ms As New MemoryStream(5000)
                Dim bw As New BinaryWriter(ms)

                Dim n As Integer

                Dim TCPMessage As TCPMessage
                Dim TCPEvent As TCPEvent
                Dim TCPConnectionRequest As TCPConnectionRequest
                Dim TCPConnectionResponse As TCPConnectionResponse
                Dim TCPDisconnect As TCPDisconnect
                Dim TCPWriteBuffer As TCPWriteBuffer
                Dim TCPWriteBufferResponse As TCPWriteBufferResponse
                Dim TCPWriteBit As TCPWriteBit
                Dim TCPWriteBitResponse As TCPWriteBitResponse
                Dim TCPReadBuffer As TCPReadBuffer
                Dim TCPReadBufferResponse As TCPReadBufferResponse
                Dim TCPSpecial As TCPSpecial
                Dim TCPSpecialResponse As TCPSpecialResponse

                n = TCPMessages.Length
                ' An empty array writes nothing at all, not even a zero count.
                If n = 0 Then Exit Sub

                ms.Seek(0, SeekOrigin.Begin)

                ' Scrive il numero di messaggi seguito da ognuna delle seguente informazione:
                ' + ID del messaggio
                ' + Tipo del messaggio
                ' + Nodo di provenienza (conconatenazione - della serie di parent associati al messaggio) del messaggio
                bw.Write(n)               ' numero di comandi
                ' The count goes out twice, and Deserialize rejects the batch when the two copies
                ' differ.
                bw.Write(n)               ' numero di comandi
                For Each TCPMessage In TCPMessages
                    bw.Write(TCPMessage.Type.ToString)
                Next
                For Each TCPMessage In TCPMessages
                    bw.Write(TCPMessage.ID)
                    ' Type is written as a string, and Deserialize reads it with ReadString before
                    ' Node.
                    bw.Write(TCPMessage.Type)
                    bw.Write(TCPMessage.Node)
                    bw.Write(CInt(TCPMessage.TypeOfClient))
                    ' Fields are chosen by the runtime class name here, while Deserialize chooses
                    ' them by the Type string read from the stream, so Type must equal the class
                    ' name or the two sides read different fields.
                    Select Case TypeName(TCPMessage)
                        Case "TCPEvent"
                            TCPEvent = TCPMessage
                            bw.Write(TCPEvent.Description)
                            ' Dates travel as text (short date, then long time) and are read back
                            ' with DateTime.Parse, so fractions of a second are lost and both ends
                            ' need compatible date formats.
                            bw.Write(TCPEvent.Date.ToShortDateString & " " & TCPEvent.Date.ToLongTimeString)
                            bw.Write(TCPEvent.BroadCast)
                            ' Deserialize reads TypeOfEvent, EventGroup and Notify back as Int32
                            ' values.
                            bw.Write(TCPEvent.TypeOfEvent)
                            bw.Write(TCPEvent.UserName)
                            bw.Write(TCPEvent.EventGroup)
                            bw.Write(TCPEvent.Notify)
                            bw.Write(TCPEvent.SystemName)
                            bw.Write(TCPEvent.Argument)
                        Case "TCPConnectionRequest"
                            TCPConnectionRequest = TCPMessage
                            bw.Write(TCPConnectionRequest.Password)
                            ' Deserialize reads these back in the same order: Password, ClientDNS,
                            ' ClientIP, ClientCurrentUserName.
                            bw.Write(TCPConnectionRequest.ClientDNS)
                            bw.Write(TCPConnectionRequest.ClientIP)
                            bw.Write(TCPConnectionRequest.ClientCurrentUserName)

                        Case "TCPConnectionResponse"
                            TCPConnectionResponse = TCPMessage
                            ' The product name fills a slot that Deserialize reads and discards.
                            bw.Write(Application.ProductName)
                            bw.Write(TCPConnectionResponse.ConnectionAccepted)
                            bw.Write(TCPConnectionResponse.ClientID)

                        ' A disconnect carries only the common header.
                        Case "TCPDisconnect"
                            TCPDisconnect = TCPMessage
                        Case "TCPWriteBuffer"
                            TCPWriteBuffer = TCPMessage
                            bw.Write(TCPWriteBuffer.Source)
                            ' Byte arrays are written raw with no length prefix, and the reader
                            ' takes their size from the parsed Source.
                            bw.Write(TCPWriteBuffer.Buffer)
                            bw.Write(TCPWriteBuffer.Invalid)

                        Case "TCPWriteBufferResponse"
                            TCPWriteBufferResponse = TCPMessage
                            bw.Write(TCPWriteBufferResponse.Source)
                            bw.Write(TCPWriteBufferResponse.Buffer)
                            bw.Write(TCPWriteBufferResponse.Invalid)

                        Case "TCPWriteBit"
                            TCPWriteBit = TCPMessage
                            bw.Write(TCPWriteBit.Source)
                            bw.Write(TCPWriteBit.NumberOfBit)
                            bw.Write(TCPWriteBit.BitStatus)
                            bw.Write(TCPWriteBit.Invalid)

                        Case "TCPWriteBitResponse"
                            TCPWriteBitResponse = TCPMessage
                            bw.Write(TCPWriteBitResponse.Source)
                            bw.Write(TCPWriteBitResponse.NumberOfBit)
                            bw.Write(TCPWriteBitResponse.BitStatus)
                            bw.Write(TCPWriteBitResponse.Invalid)

                        Case "TCPReadBuffer"
                            TCPReadBuffer = TCPMessage
                            bw.Write(TCPReadBuffer.Source)
                            bw.Write(TCPReadBuffer.Buffer)
                            bw.Write(TCPReadBuffer.Invalid)

                        Case "TCPReadBufferResponse"
                            TCPReadBufferResponse = TCPMessage
                            bw.Write(TCPReadBufferResponse.Source)
                            bw.Write(TCPReadBufferResponse.Buffer)
                            ' The response timestamp travels in the same text date form as event
                            ' dates.
                            bw.Write(TCPReadBufferResponse.TimeStamp.ToShortDateString & " " & TCPReadBufferResponse.TimeStamp.ToLongTimeString)
                            bw.Write(TCPReadBufferResponse.Invalid)
                        Case "TCPSpecial"
                            TCPSpecial = TCPMessage
                            bw.Write(TCPSpecial.Source)
                            ' Unlike the buffers sized by Source, special buffers carry an
                            ' explicit Int32 length ahead of the bytes.
                            bw.Write(TCPSpecial.BufferToSend.Length)
                            bw.Write(TCPSpecial.BufferToSend)
                            ' Invalid and Code come after the bytes, so the length prefix must be
                            ' exact for them to line up.
                            bw.Write(TCPSpecial.Invalid)
                            bw.Write(TCPSpecial.Code)
                        Case "TCPSpecialResponse"
                            TCPSpecialResponse = TCPMessage
                            bw.Write(TCPSpecialResponse.Source)
                            bw.Write(TCPSpecialResponse.BufferReceived.Length)
                            bw.Write(TCPSpecialResponse.BufferReceived)
                            bw.Write(TCPSpecialResponse.Invalid)


                    End Select
                Next

                bw.Flush()
                ms.Seek(0, SeekOrigin.Begin)

                ' ToArray returns the whole content whatever the position, so every written byte
                ' is sent. A SocketException from this write is caught and dropped, so the caller
                ' gets no error, while other exceptions propagate.
                stream.Write(ms.ToArray, 0, CInt(ms.Length))
                ms.Close()
            Catch se As SocketException


            End Try
        End Sub

        ''' <summary>
        ''' Writes a single string with BinaryWriter's length prefix and no count header, so this
        ''' form is not the batch layout that Deserialize expects.
        ''' </summary>
        Friend Shared Sub Serialize(ByRef stream As NetworkStream, ByVal text As String)
            ' Serializza un comando
            Try
                Dim ms As New MemoryStream(5000)
                Dim bw As New BinaryWriter(ms)

                ms.Seek(0, SeekOrigin.Begin)
                bw.Write(text)

                bw.Flush()

                ms.Seek(0, SeekOrigin.Begin)
                stream.Write(ms.ToArray, 0, CInt(ms.Length))
                ms.Close()
            Catch se As SocketException


            End Try
        End Sub

        ''' <summary>
        ''' Decodes one batch from offset 0 of Stream, whatever its current position. A malformed
        ''' header or a negative length gives Nothing. A stream too short for the declared data
        ''' throws EndOfStreamException, either explicitly or from a BinaryReader read past the end.
        ''' </summary>
        Friend Shared Function Deserialize(ByVal Stream As System.IO.MemoryStream) As TCPMessage()

            Dim buffer As Byte()
            Dim br As BinaryReader

            Stream.Seek(0, SeekOrigin.Begin)
            buffer = Stream.ToArray

            br = New BinaryReader(Stream)

            Stream.Seek(0, SeekOrigin.Begin)
            Dim NumOfCommandsInterpreted As Integer
            Dim NumOfCommands As Integer

            NumOfCommands = br.ReadInt32 'NumerOfCommands
            NumOfCommandsInterpreted = br.ReadInt32

            ' The two leading counts must agree, which rejects many streams that do not start with
            ' a batch.
            If NumOfCommands <> NumOfCommandsInterpreted Then
                Return Nothing
            End If
            ' This check comes after the equality test, so a matching pair of negative counts is
            ' caught here.
            If NumOfCommands < 0 Then
                Return Nothing
            End If
            ' More than has come so far: the rest is in the next read.
            If NumOfCommands > Stream.Length - Stream.Position Then Throw New EndOfStreamException
            ' A count of 0 gives empty arrays and an empty result. The check above also bounds
            ' these allocations by the bytes left: a count of 1000000 with 200 bytes remaining
            ' throws before any array is allocated.
            Dim ActualMessages(NumOfCommands - 1) As TCPMessage
            Dim ActualMessagesTypes(NumOfCommands - 1) As String

            Dim mTCPMessage As TCPMessage
            Dim mTCPEvent As TCPEvent
            Dim mTCPConnectionRequest As TCPConnectionRequest
            Dim mTCPConnectionResponse As TCPConnectionResponse
            Dim mTCPDisconnect As TCPDisconnect
            Dim mTCPWriteBuffer As TCPWriteBuffer
            Dim mTCPWriteBufferResponse As TCPWriteBufferResponse
            Dim mTCPWriteBit As TCPWriteBit
            Dim mTCPWriteBitResponse As TCPWriteBitResponse
            Dim mTCPReadBuffer As TCPReadBuffer
            Dim mTCPReadBufferResponse As TCPReadBufferResponse
            Dim i, ID As Integer
            Dim Type As String
            Dim Count As Integer
            Dim BufferSize As Integer
            Dim mTCPSpecial As TCPSpecial
            Dim mTCPSpecialResponse As TCPSpecialResponse


            ' Consumes the list of type names written after the counts, while the bodies below are
            ' decoded by their own Type strings.
            For i = 0 To NumOfCommands - 1
                ActualMessagesTypes(i) = br.ReadString
            Next
            mTCPMessage = Nothing
            For i = 0 To NumOfCommands - 1
                ID = br.ReadInt32
                Type = br.ReadString
                ' This first Select only creates an empty message of the right class with client
                ' type NONE, and the header read next overwrites TypeOfClient.
                Select Case Type
                    Case "TCPEvent"
                        mTCPMessage = New TCPEvent(TCPMessage.TypeOfClients.NONE)
                    Case "TCPConnectionRequest"
                        mTCPMessage = New TCPConnectionRequest(TCPMessage.TypeOfClients.NONE, "")
                    Case "TCPConnectionResponse"
                        mTCPMessage = New TCPConnectionResponse(TCPMessage.TypeOfClients.NONE)

                    Case "TCPDisconnect"
                        mTCPMessage = New TCPDisconnect(TCPMessage.TypeOfClients.NONE)

                    Case "TCPWriteBuffer"
                        mTCPMessage = New TCPWriteBuffer(TCPMessage.TypeOfClients.NONE)

                    Case "TCPWriteBufferResponse"
                        mTCPMessage = New TCPWriteBufferResponse(TCPMessage.TypeOfClients.NONE)

                    Case "TCPWriteBit"
                        mTCPMessage = New TCPWriteBit(TCPMessage.TypeOfClients.NONE)

                    Case "TCPWriteBitResponse"
                        mTCPMessage = New TCPWriteBitResponse(TCPMessage.TypeOfClients.NONE)

                    Case "TCPReadBuffer"
                        mTCPMessage = New TCPReadBuffer(TCPMessage.TypeOfClients.NONE)

                    Case "TCPReadBufferResponse"
                        mTCPMessage = New TCPReadBufferResponse(TCPMessage.TypeOfClients.NONE)

                    Case "TCPSpecial"
                        mTCPMessage = New TCPSpecial(TCPMessage.TypeOfClients.NONE)

                    Case "TCPSpecialResponse"
                        mTCPMessage = New TCPSpecialResponse(TCPMessage.TypeOfClients.NONE)


                End Select
                ' Header fields follow the order Serialize writes them: ID, Type, Node, then
                ' TypeOfClient as Int32.
                mTCPMessage.ID = ID

                mTCPMessage.Type = Type
                mTCPMessage.Node = br.ReadString

                mTCPMessage.TypeOfClient = br.ReadInt32
                Type = mTCPMessage.Type

                Select Case Type

                    Case "TCPEvent"
                        mTCPEvent = CType(mTCPMessage, TCPEvent)
                        mTCPEvent.Description = br.ReadString
                        ' DateTime.Parse throws FormatException on text it cannot read, and
                        ' nothing here catches it.
                        mTCPEvent.Date = DateTime.Parse(br.ReadString)
                        mTCPEvent.BroadCast = br.ReadBoolean
                        mTCPEvent.TypeOfEvent = CType(br.ReadInt32, CalvoRix.Common.Network.Event.TypeOfEvent)
                        mTCPEvent.UserName = br.ReadString
                        mTCPEvent.EventGroup = CType(br.ReadInt32, CalvoRix.Common.Network.Event.EventGroup)
                        mTCPEvent.Notify = CType(br.ReadInt32, CalvoRix.Common.Network.Event.NotifyType)
                        mTCPEvent.SystemName = br.ReadString
                        mTCPEvent.Argument = br.ReadString


                        ActualMessages(i) = mTCPEvent

                    Case "TCPConnectionRequest"
                        mTCPConnectionRequest = CType(mTCPMessage, TCPConnectionRequest)
                        mTCPConnectionRequest.Password = br.ReadString
                        mTCPConnectionRequest.ClientDNS = br.ReadString
                        mTCPConnectionRequest.ClientIP = br.ReadString
                        mTCPConnectionRequest.ClientCurrentUserName = br.ReadString


                        ActualMessages(i) = mTCPConnectionRequest
                    Case "TCPConnectionResponse"
                        mTCPConnectionResponse = CType(mTCPMessage, TCPConnectionResponse)
                        ' Skips the product name string written by the sender.
                        br.ReadString()
                        mTCPConnectionResponse.ConnectionAccepted = br.ReadBoolean
                        mTCPConnectionResponse.ClientID = br.ReadInt32
                        ActualMessages(i) = mTCPConnectionResponse
                    Case "TCPDisconnect"
                        mTCPDisconnect = CType(mTCPMessage, TCPDisconnect)
                        ActualMessages(i) = mTCPDisconnect
                    Case "TCPWriteBuffer"
                        mTCPWriteBuffer = CType(mTCPMessage, TCPWriteBuffer)
                        mTCPWriteBuffer.Source = br.ReadString
                        ' The byte count comes from parsing Source, so both ends must parse it to
                        ' the same length. At the end of the stream ReadBytes returns fewer bytes
                        ' instead of throwing.
                        mTCPWriteBuffer.Buffer = br.ReadBytes(Source.Parse(mTCPWriteBuffer.Source).Length())
                        mTCPWriteBuffer.Invalid = br.ReadBoolean
                        ActualMessages(i) = mTCPWriteBuffer

                    Case "TCPWriteBufferResponse"
                        mTCPWriteBufferResponse = CType(mTCPMessage, TCPWriteBufferResponse)
                        mTCPWriteBufferResponse.Source = br.ReadString
                        mTCPWriteBufferResponse.Buffer = br.ReadBytes(Source.Parse(mTCPWriteBufferResponse.Source).Length())
                        mTCPWriteBufferResponse.Invalid = br.ReadBoolean
                        ActualMessages(i) = mTCPWriteBufferResponse

                    Case "TCPWriteBit"
                        mTCPWriteBit = CType(mTCPMessage, TCPWriteBit)
                        mTCPWriteBit.Source = br.ReadString
                        ' NumberOfBit is a single byte on the wire, and BitStatus and Invalid take
                        ' one Boolean byte each.
                        mTCPWriteBit.NumberOfBit = br.ReadByte
                        mTCPWriteBit.BitStatus = br.ReadBoolean
                        mTCPWriteBit.Invalid = br.ReadBoolean
                        ActualMessages(i) = mTCPWriteBit

                    Case "TCPWriteBitResponse"
                        mTCPWriteBitResponse = CType(mTCPMessage, TCPWriteBitResponse)
                        mTCPWriteBitResponse.Source = br.ReadString
                        mTCPWriteBitResponse.NumberOfBit = br.ReadByte
                        mTCPWriteBitResponse.BitStatus = br.ReadBoolean
                        mTCPWriteBitResponse.Invalid = br.ReadBoolean
                        ActualMessages(i) = mTCPWriteBitResponse

                    Case "TCPReadBuffer"
                        mTCPReadBuffer = CType(mTCPMessage, TCPReadBuffer)
                        mTCPReadBuffer.Source = br.ReadString
                        mTCPReadBuffer.Buffer = br.ReadBytes(Source.Parse(mTCPReadBuffer.Source).Length())
                        If Source.Parse(mTCPReadBuffer.Source).Length() <> mTCPReadBuffer.Buffer.Length Then

                        End If
                        mTCPReadBuffer.Invalid = br.ReadBoolean
                        ActualMessages(i) = mTCPReadBuffer
                    Case "TCPReadBufferResponse"
                        mTCPReadBufferResponse = CType(mTCPMessage, TCPReadBufferResponse)
                        mTCPReadBufferResponse.Source = br.ReadString
                        mTCPReadBufferResponse.Buffer = br.ReadBytes(Source.Parse(mTCPReadBufferResponse.Source).Length())
                        If Source.Parse(mTCPReadBufferResponse.Source).Length() <> mTCPReadBufferResponse.Buffer.Length Then

                        End If
                        mTCPReadBufferResponse.TimeStamp = DateTime.Parse(br.ReadString)
                        mTCPReadBufferResponse.Invalid = br.ReadBoolean
                        ActualMessages(i) = mTCPReadBufferResponse
                    Case "TCPSpecial"
                        mTCPSpecial = CType(mTCPMessage, TCPSpecial)
                        mTCPSpecial.Source = br.ReadString
                        ' A negative length discards the whole batch, including messages already
                        ' decoded, and a length beyond the remaining bytes throws so the read can
                        ' be retried with more data.
                        BufferSize = br.ReadInt32
                        If BufferSize < 0 Then
                            Return Nothing
                        End If
                        If BufferSize > Stream.Length - Stream.Position Then Throw New EndOfStreamException
                        mTCPSpecial.BufferToSend = br.ReadBytes(BufferSize)
                        mTCPSpecial.Invalid = br.ReadBoolean
                        mTCPSpecial.Code = br.ReadInt32
                        ActualMessages(i) = mTCPSpecial

                    Case "TCPSpecialResponse"
                        mTCPSpecialResponse = CType(mTCPMessage, TCPSpecialResponse)
                        mTCPSpecialResponse.Source = br.ReadString
                        ' Same length rules as for TCPSpecial: a negative value gives Nothing, and
                        ' a value beyond the remaining bytes throws.
                        Count = br.ReadInt32
                        If Count < 0 Then
                            Return Nothing
                        End If
                        If Count > Stream.Length - Stream.Position Then Throw New EndOfStreamException
                        mTCPSpecialResponse.BufferReceived = br.ReadBytes(Count)
                        mTCPSpecialResponse.Invalid = br.ReadBoolean
                        ActualMessages(i) = mTCPSpecialResponse

                End Select
            Next
            ' Slots are filled in stream order, so each result index matches the message's
            ' position in the batch.
            Return ActualMessages


        End Function
    End Class
End Namespace
