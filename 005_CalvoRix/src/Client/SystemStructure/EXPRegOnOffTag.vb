' Extends the on/off regulator tag with builders and parsers for the device's memory buffers. Each
' Get…Mission method copies this tag's channel and header into a new source, sets a read range at
' one buffer address, and attaches the caller's callbacks. The matching Parse… method decodes the
' bytes that come back, either one bit per flag or a signed 16-bit value passed through the tag's
' formula. Writes pass through the inverse formula into the program buffer, and GetMission stores
' read results on the tag. Both formulas receive their input through a variable named ME.
Imports System.Text

Namespace Client.SystemStructure
Public Class EXPRegOnOffTag
    Inherits RegOnOffTag
    Public SPSide As Boolean = False

#Region "Valori di Tag"

    ''' <summary>
    ''' Converts a raw device reading to an engineering value by writing it into every formula
    ''' variable named ME, in any letter case, and then evaluating; other variables keep the values
    ''' they already hold.
    ''' </summary>
    Protected Overloads Function CalcFormula(ByVal MeValue As Long) As Double
        If Not Formula Is Nothing Then
            Dim v As CalvoRix.Lib.Formula.Variable
            For Each v In Formula.Variables
                If v.Name.ToUpper = "ME" Then
                    v.Value = MeValue
                End If
            Next
            Return Formula.Evaluate()
        End If
    End Function
    ''' <summary>
    ''' Does the reverse of CalcFormula before a write: the engineering value goes into the ME
    ''' variables of InvFormula, and the evaluated result becomes the raw integer to send.
    ''' </summary>
    Protected Overloads Function CalcInvFormula(ByVal MeValue As Double) As Long
        If Not InvFormula Is Nothing Then
            Dim v As CalvoRix.Lib.Formula.Variable
            For Each v In InvFormula.Variables
                If v.Name.ToUpper = "ME" Then
                    v.Value = MeValue
                End If
            Next
            Return InvFormula.Evaluate()
        End If
    End Function

#End Region

#Region "Mission"

#Region "Progetto dati dinamici reg. on/off"

    ''' <summary>
    ''' Reads the single byte at Buffer3Address, which ParseEBuffer decodes. Each builder creates a
    ''' non-polling mission and puts this tag in its Tag field, so the response can be linked back
    ''' to the tag.
    ''' </summary>
    Public Function GetEMission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
        Dim mission = New Client.Network.ReadBufferMission
        Dim buff(0) As Byte
        Dim s As New Common.Network.Source
        s.Channel = Me.Source.Channel
        s.Header = Me.Source.Header
        s.FromAddress = Buffer3Address
        s.ToAddress = Buffer3Address
        mission.Source = s.ToString
        mission.Buffer = buff
        mission.Ok = OK
        mission.TimeOut = TimeOut
        mission.Tag = Me
        mission.Polling = False
        Return mission
    End Function

    ''' <summary>
    ''' Reads one byte at Buffer5Address, which ParseCorrectBuffer decodes.
    ''' </summary>
    Public Function GetCorrectMission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
        Dim mission As New Client.Network.ReadBufferMission
        Dim buff(0) As Byte
        Dim s As New Common.Network.Source
        s.Channel = Me.Source.Channel
        s.Header = Me.Source.Header
        s.FromAddress = Buffer5Address
        s.ToAddress = Buffer5Address
        mission.Source = s.ToString
        mission.Buffer = buff
        mission.Ok = OK
        mission.TimeOut = TimeOut
        mission.Tag = Me
        mission.Polling = False
        Return mission
    End Function

    ''' <summary>
    ''' Reads one byte at Buffer4Address, which ParseDIBuffer decodes.
    ''' </summary>
    Public Overrides Function GetDIMission(ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
        Dim mission As New Client.Network.ReadBufferMission
        Dim buff(0) As Byte
        Dim s As New Common.Network.Source
        s.Channel = Me.Source.Channel
        s.Header = Me.Source.Header
        s.FromAddress = Buffer4Address
        s.ToAddress = Buffer4Address
        mission.Source = s.ToString
        mission.Buffer = buff
        mission.Ok = OK
        mission.TimeOut = TimeOut
        mission.Tag = Me
        mission.Polling = False
        Return mission
    End Function

    ''' <summary>
    ''' Reads six bytes starting at ProgramBufferAddress. The end address comes from the buffer
    ''' length, so with ProgramBufferAddress 100 the range is 100 to 105.
    ''' </summary>
    Public Overrides Function GetParametersMission(ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
        Dim mission As New Client.Network.ReadBufferMission
        Dim buff(5) As Byte
        Dim s As New Common.Network.Source
        s.Channel = Me.Source.Channel
        s.Header = Me.Source.Header
        s.FromAddress = ProgramBufferAddress
        s.ToAddress = ProgramBufferAddress + buff.Length - 1
        mission.Source = s.ToString
        mission.Buffer = buff
        mission.Ok = OK
        mission.TimeOut = TimeOut
        mission.Tag = Me
        mission.Polling = False
        Return mission
    End Function

    ''' <summary>
    ''' Buffer 2: riferimento
    ''' dx1
    ''' Out1Status, Out2Status, Out3Status, Out4Status, Manuale 
    ''' </summary>
    Public Overloads Function ParseParametersBuffer2(ByRef Buffer() As Byte, ByRef SetPoint As Double, ByRef Manual As Boolean, ByRef OutStatus1 As Boolean, ByRef Dx As Double, ByRef OutStatus2 As Boolean, ByRef OutStatus3 As Boolean, ByRef OutStatus4 As Boolean) As Boolean
        ' ToInt16 reads a signed value from bytes 0 and 1 in machine byte order, so on a
        ' little-endian host the bytes FF 7F give 32767 and FF FF give -1 before the formula is
        ' applied.
        Dim v As Integer = BitConverter.ToInt16(Buffer, 0)
        SetPoint = CalcFormula(v)
        v = BitConverter.ToInt16(Buffer, 2)
        Dx = CalcFormula(v)
        ' Byte 4 holds flags: bit 7 clear means manual, and bits 0 to 3 are the four output
        ' states. For example, 0x85 gives automatic with outputs 1 and 3 on.
        If (Buffer(4) And 128) = 0 Then
            Manual = True
        Else
            Manual = False
        End If
        If (Buffer(4) And 1) = 1 Then
            OutStatus1 = True
        Else
            OutStatus1 = False
        End If

        If (Buffer(4) And 2) = 2 Then
            OutStatus2 = True
        Else
            OutStatus2 = False
        End If
        If (Buffer(4) And 4) = 4 Then
            OutStatus3 = True
        Else
            OutStatus3 = False
        End If
        If (Buffer(4) And 8) = 8 Then
            OutStatus4 = True
        Else
            OutStatus4 = False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Buffer dati dinamici: un byte, con lo stato sul bit BitNumber2.
    ''' </summary>
    Public Function ParseEBuffer(ByVal Buffer As Byte(), ByRef Status As Boolean) As Boolean
        ' A buffer of any length other than one leaves Status unchanged. The mask is 2 raised to
        ' BitNumber2, so BitNumber2 must be 0 to 7 or the CByte conversion overflows; with
        ' BitNumber2 = 3 the mask is 8.
        If Buffer.Length = 1 Then
            If (Buffer(0) And CByte(Math.Pow(2, BitNumber2))) = 0 Then
                Status = False
            Else
                Status = True
            End If
        End If
    End Function
    Public Function ParseCorrectBuffer(ByVal Buffer As Byte(), ByRef Compensator As Boolean) As Boolean
        If Buffer.Length = 1 Then
            ' Uses the same single-bit test as ParseEBuffer, with BitNumber4.
            If (Buffer(0) And CByte(Math.Pow(2, BitNumber4))) = 0 Then
                Compensator = False
            Else
                Compensator = True
            End If
        End If
    End Function
    ''' <summary>
    ''' The polarity is inverted here: a clear bit makes Direct True. With BitNumber3 = 2, the byte
    ''' 0x04 gives Direct False and 0x00 gives True.
    ''' </summary>
    Public Overrides Function ParseDIBuffer(ByVal Buffer() As Byte, ByRef Direct As Boolean) As Boolean
        If Buffer.Length = 1 Then
            If (Buffer(0) And CByte(Math.Pow(2, BitNumber3))) = 0 Then
                Direct = True
            Else
                Direct = False
            End If
        End If
    End Function
    Public Overrides Function ParseInputBuffer(ByVal Buffer As Byte(), ByRef Value As Double) As Boolean
        ' Expects the two bytes read by GetInputMission and passes the signed 16-bit raw value
        ' through Formula. Any other length leaves Value unchanged.
        If Buffer.Length = 2 Then

            Value = CalcFormula(BitConverter.ToInt16(Buffer, 0))
            Return True

        End If
    End Function

    Public Function ParseOutput1Buffer(ByVal Buffer() As Byte, ByRef Out As Boolean) As Boolean

        If Buffer.Length = 1 Then
            ' The masked byte equals the mask exactly when the bit is set. The four output parsers
            ' differ only in their bit numbers: BitNumber1, 5, 6 and 7.
            Out = (Buffer(0) And CByte(Math.Pow(2, BitNumber1))) = CByte(Math.Pow(2, BitNumber1))
        End If

    End Function
    Public Function ParseOutput2Buffer(ByVal Buffer() As Byte, ByRef Out As Boolean) As Boolean

        If Buffer.Length = 1 Then
            Out = (Buffer(0) And CByte(Math.Pow(2, BitNumber5))) = CByte(Math.Pow(2, BitNumber5))
        End If

    End Function
    Public Function ParseOutput3Buffer(ByVal Buffer() As Byte, ByRef Out As Boolean) As Boolean

        If Buffer.Length = 1 Then
            Out = (Buffer(0) And CByte(Math.Pow(2, BitNumber6))) = CByte(Math.Pow(2, BitNumber6))
        End If

    End Function
    Public Function ParseOutput4Buffer(ByVal Buffer() As Byte, ByRef Out As Boolean) As Boolean

        If Buffer.Length = 1 Then
            Out = (Buffer(0) And CByte(Math.Pow(2, BitNumber7))) = CByte(Math.Pow(2, BitNumber7))
        End If

    End Function
    ''' <summary>
    ''' Builds the five-byte program buffer: the set point and Dx1 as 16-bit raw values at offsets 0
    ''' and 2, then the flag byte in the layout that ParseParametersBuffer2 reads. Of the per-output
    ''' arguments, only Manual1, Dx1 and the four OutStatus flags are encoded.
    ''' </summary>
    Public Overrides Function CreateWriteParametersMission(ByVal SetPoint As Double, ByVal Manual1 As Boolean, ByVal OutStatus1 As Boolean, ByVal Xdz1 As Double, ByVal Dx1 As Double,
                                                           ByVal Manual2 As Boolean, ByVal OutStatus2 As Boolean, ByVal Xdz2 As Double, ByVal Dx2 As Double, _
                                                           ByVal Manual3 As Boolean, ByVal OutStatus3 As Boolean, ByVal Xdz3 As Double, ByVal Dx3 As Double, _
                                                           ByVal Manual4 As Boolean, ByVal OutStatus4 As Boolean, ByVal Xdz4 As Double, ByVal Dx4 As Double, _
                                                           ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.WriteBufferMission
        Dim buff(4) As Byte

        Dim intC As Integer
        Dim intV As Integer
        'Reg. on/off standard dx1 manuali solo dx1
        If Type >= 0 Then
            intC = CalcInvFormula(SetPoint)
            intV = CalcInvFormula(Dx1)
            ' On a little-endian host this copies the two low-order bytes of the Integer. For
            ' example, a raw set point of 300 (0x012C) is stored as 2C 01. Values outside the
            ' Int16 range lose their high bytes.
            Array.Copy(BitConverter.GetBytes(intC), 0, buff, 0, 2)
            Array.Copy(BitConverter.GetBytes(intV), 0, buff, 2, 2)
            ' The flag byte starts at zero and gains 1, 2, 4 and 8 for outputs 1 to 4, plus 128
            ' when Manual1 is False. Outputs 1 and 3 on in automatic give 1 + 4 + 128 = 133.
            buff(4) = 0
            buff(4) = buff(4) Or CByte(IIf(OutStatus1 = True, 1, 0))
            buff(4) = buff(4) Or CByte(IIf(OutStatus2 = True, 2, 0))
            buff(4) = buff(4) Or CByte(IIf(OutStatus3 = True, 4, 0))
            buff(4) = buff(4) Or CByte(IIf(OutStatus4 = True, 8, 0))
            buff(4) = buff(4) Or CByte(IIf(Manual1 = False, 128, 0))
        End If

        ' The write range covers exactly the buffer, from ProgramBufferAddress to
        ' ProgramBufferAddress + 4. When Type is negative, the buffer stays all zeros.
        Dim Whole As New Common.Network.Source
        Whole.Channel = Source.Channel
        Whole.Header = Source.Header
        Whole.FromAddress = ProgramBufferAddress
        Whole.ToAddress = ProgramBufferAddress + buff.Length - 1

        CreateWriteParametersMission = New Client.Network.WriteBufferMission(Whole, buff, OK, TimeOut)
        CreateWriteParametersMission.Tag = Me


    End Function

    Public Overrides Function GetInputMission(ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
        Dim mission As New Client.Network.ReadBufferMission
        ' Reads two bytes, at Buffer1Address and the next address, matching the length
        ' ParseInputBuffer expects.
        Dim buff(1) As Byte
        Dim s As New Common.Network.Source
        s.Channel = Me.Source.Channel
        s.Header = Me.Source.Header
        s.FromAddress = Buffer1Address
        s.ToAddress = Buffer1Address + 1
        mission.Source = s.ToString
        mission.Buffer = buff
        mission.Ok = OK
        mission.TimeOut = TimeOut
        mission.Tag = Me
        mission.Polling = False
        Return mission
    End Function

    ''' <summary>
    ''' Reads the output 1 state byte at Buffer2Address. Outputs 2 to 4 use Buffer7Address,
    ''' Buffer8Address and Buffer9Address, and each is decoded by the matching ParseOutput parser.
    ''' </summary>
    Public Function GetOutput1Mission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
        Dim mission As New Client.Network.ReadBufferMission
        Dim buff(0) As Byte
        Dim s As New Common.Network.Source
        s.Channel = Me.Source.Channel
        s.Header = Me.Source.Header
        s.FromAddress = Buffer2Address
        s.ToAddress = Buffer2Address
        mission.Source = s.ToString
        mission.Buffer = buff
        mission.Ok = OK
        mission.TimeOut = TimeOut
        mission.Tag = Me
        mission.Polling = False
        Return mission
    End Function

    Public Function GetOutput2Mission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
        Dim mission As New Client.Network.ReadBufferMission
        Dim buff(0) As Byte
        Dim s As New Common.Network.Source
        s.Channel = Me.Source.Channel
        s.Header = Me.Source.Header
        s.FromAddress = Buffer7Address
        s.ToAddress = Buffer7Address
        mission.Source = s.ToString
        mission.Buffer = buff
        mission.Ok = OK
        mission.TimeOut = TimeOut
        mission.Tag = Me
        mission.Polling = False
        Return mission
    End Function


    Public Function GetOutput3Mission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
        Dim mission As New Client.Network.ReadBufferMission
        Dim buff(0) As Byte
        Dim s As New Common.Network.Source
        s.Channel = Me.Source.Channel
        s.Header = Me.Source.Header
        s.FromAddress = Buffer8Address
        s.ToAddress = Buffer8Address
        mission.Source = s.ToString
        mission.Buffer = buff
        mission.Ok = OK
        mission.TimeOut = TimeOut
        mission.Tag = Me
        mission.Polling = False
        Return mission
    End Function

    Public Function GetOutput4Mission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
        Dim mission As New Client.Network.ReadBufferMission
        Dim buff(0) As Byte
        Dim s As New Common.Network.Source
        s.Channel = Me.Source.Channel
        s.Header = Me.Source.Header
        s.FromAddress = Buffer9Address
        s.ToAddress = Buffer9Address
        mission.Source = s.ToString
        mission.Buffer = buff
        mission.Ok = OK
        mission.TimeOut = TimeOut
        mission.Tag = Me
        mission.Polling = False
        Return mission
    End Function

    Public Overrides Sub UpdateLinkedUI()
        ' Skips the base UI refresh while no system is open.
        If ClientEngine.OpenSystem Is Nothing Then Exit Sub
        MyBase.UpdateLinkedUI()

    End Sub

    ''' <summary>
    ''' Keeps the channel and header by passing the current source through its string form, then
    ''' sizes the range to the caller's buffer; for example, 5 bytes from address 100 cover 100 to
    ''' 104.
    ''' </summary>
    Public Overrides Function GetWriteMission(ByRef Buffer() As Byte, ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As Client.Network.WriteBufferMission
        Dim s As New Common.Network.Source
        s = Common.Network.Source.Parse(Me.Source.ToString)
        s.FromAddress = ProgramBufferAddress
        s.ToAddress = ProgramBufferAddress + Buffer.Length - 1


        GetWriteMission = New Client.Network.WriteBufferMission(s, Buffer, OK, TimeOut)

        GetWriteMission.Tag = Me
    End Function

    ''' <summary>
    ''' Copies the tag by serializing it to an XML node and deserializing that markup into a new
    ''' EXPRegOnOffTag, so the copy holds whatever fields the serializer writes.
    ''' </summary>
    Public Overrides Function Clone() As Tag
        Dim d As New Xml.XmlDocument
        Dim tag As New EXPRegOnOffTag
        Dim n = Serializer.XmlSystemSerializer.SerializeTag(d, Me)
        Serializer.XmlSystemSerializer.DeserializeEXPRegOnOffTag(tag, n.OuterXml)
        Return tag
    End Function

    ''' <summary>
    ''' Builds a two-byte read at WorkBufferAddress + 5 and + 6, which GetMission decodes as a
    ''' signed 16-bit value. Unlike the other builders, it sets no callbacks and leaves Polling at
    ''' its default.
    ''' </summary>
    Public Overrides Function CreatePollingMission() As CalvoRix.Common.Network.ClientMission
        MyBase.CreatePollingMission()


        Dim mission As New Client.Network.ReadBufferMission
        Dim buff(1) As Byte
        Dim s As New Common.Network.Source
        s.Channel = Me.Source.Channel
        s.Header = Me.Source.Header
        s.FromAddress = WorkBufferAddress + 5
        s.ToAddress = s.FromAddress + 1
        mission.Source = s.ToString
        mission.Buffer = buff
        mission.Tag = Me
        Return mission
    End Function

#End Region

#End Region

    Public Overrides Sub GetMission(ByVal Mission As Common.Network.ClientMission)
        ' TypeName returns the runtime class name without its namespace, so only read missions are
        ' handled and write completions leave the tag unchanged.
        Select Case TypeName(Mission)
            Case "ReadBufferMission"
                Dim ReadMission As Client.Network.ReadBufferMission
                ReadMission = CType(Mission, Client.Network.ReadBufferMission)
                Me.TimeResponse = Mission.TimeOfResponse
                Me.TimeStamp = ReadMission.TimeStamp
                ' The response time and time stamp are recorded even for an invalid read, but
                ' Value keeps its last good reading, and InvalidSource then marks it as invalid.
                If Not ReadMission.Invalid Then
                    Me.Value = CalcFormula(BitConverter.ToInt16(ReadMission.Buffer, 0))
                End If
                Me.InvalidSource = ReadMission.Invalid
        End Select
    End Sub


    Public Sub New()
        MyBase.New()
        ' Gives the tag an empty source so the mission builders can read Channel and Header before
        ' a real source is assigned.
        Me.Source = New Common.Network.Source
    End Sub

End Class
End Namespace
