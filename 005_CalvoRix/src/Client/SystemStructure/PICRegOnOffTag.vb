' Drives a regulator device through its address map. Each Get or Create method builds a read or
' write mission on the tag's own channel and header, but at a fixed buffer address: work, program,
' input, output, flags or digital-input. A matching Parse method decodes the bytes that come back.
' Raw integers become engineering values through Formula, with the variable ME bound to the raw
' number, and InvFormula reverses this for writes. The program buffer holds one 6-byte block per
' step, laid out as setpoint, Xdz, Dx, flag byte and checksum. Type decides how many blocks are
' read or written.
Imports CalvoRix.Common.Network
Imports CalvoRix.Client.Network
Imports CalvoRix.Common.Resources
Imports CalvoRix.[Lib]
Imports System.Xml
Imports CalvoRix.Client.Network.Clients

Namespace Client.SystemStructure
    Public Class PICRegOnOffTag
        Inherits RegOnOffTag



        ''' <summary>
        ''' Calcola la formula specificata.
        ''' </summary>
        ''' <param name="MeValue">Variabile Me</param>
        ''' <remarks>Compatibilità alla ricerca della Me.</remarks>
        Protected Function CalcFormula(ByVal MeValue As Long) As Double
            ' Sets every variable named ME, in any letter case, to the raw value, then evaluates.
            ' The value stays stored in Formula afterwards. With no Formula, the function returns
            ' 0, the default for Double.
            If Not Formula Is Nothing Then
                For Each v As [Lib].Formula.Variable In Formula.Variables
                    If v.Name.ToUpper = "ME" Then
                        v.Value = MeValue
                    End If
                Next
                Return Formula.Evaluate
            End If
        End Function

        ''' <summary>
        ''' Calcola la formula specificata.
        ''' </summary>
        ''' <param name="MeValue">Variabile Me</param>
        ''' <remarks>Compatibilità alla ricerca della Me.</remarks>
        Protected Function CalcInvFormula(ByVal MeValue As Double) As Long
            ' Uses the same ME binding on InvFormula, and the result is converted to Long. With no
            ' InvFormula, the function returns 0.
            If Not InvFormula Is Nothing Then
                For Each v As [Lib].Formula.Variable In InvFormula.Variables
                    If v.Name.ToUpper = "ME" Then
                        v.Value = MeValue
                    End If
                Next
                Return InvFormula.Evaluate
            End If
        End Function

        ''' <summary>
        ''' Reads one byte at Buffer3Address, which ParseFlagsBuffer decodes.
        ''' </summary>
        Public Overrides Function GetFlagsMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Network.ReadBufferMission
            Dim m As New Network.ReadBufferMission()
            Dim buffer As Byte() = New Byte(0) {}
            Dim s As Common.Network.Source = New Common.Network.Source()
            s.Channel = Source.Channel
            s.Header = Source.Header
            s.FromAddress = Buffer3Address
            s.ToAddress = Buffer3Address
            m.Source = s.ToString()
            m.Buffer = buffer
            m.Ok = OK
            m.TimeOut = TimeOut
            m.Tag = Me
            m.Polling = False
            Return m
        End Function

        ''' <summary>
        ''' Reads one byte at Buffer4Address, which ParseDIBuffer decodes.
        ''' </summary>
        Public Overrides Function GetDIMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Network.ReadBufferMission
            Dim m As New Network.ReadBufferMission()
            Dim buffer As Byte() = New Byte(0) {}
            Dim s As Common.Network.Source = New Common.Network.Source()
            s.Channel = Source.Channel
            s.Header = Source.Header
            s.FromAddress = Buffer4Address
            s.ToAddress = Buffer4Address
            m.Source = s.ToString()
            m.Buffer = buffer
            m.Ok = OK
            m.TimeOut = TimeOut
            m.Tag = Me
            m.Polling = False
            Return m
        End Function

        ''' <summary>
        ''' Reads the whole program buffer in one mission, sized by Type, for ParseParametersBuffer
        ''' to decode.
        ''' </summary>
        Public Overrides Function GetParametersMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As ReadBufferMission
            Dim m As New ReadBufferMission()
            Dim buffer As Byte()
            ' Uses six bytes per step: STEP1 reads 6, STEP2 reads 12, STEP3 reads 18, and any
            ' other Type reads the full 24.
            If (Type = RegType.STEP1) Then
                buffer = New Byte(5) {}
            ElseIf (Type = RegType.STEP2) Then
                buffer = New Byte(11) {}
            ElseIf (Type = RegType.STEP3) Then
                buffer = New Byte(17) {}
            Else
                buffer = New Byte(23) {}
            End If

            Dim s As Common.Network.Source = New Common.Network.Source()
            s.Channel = Source.Channel
            s.Header = Source.Header
            s.FromAddress = ProgramBufferAddress
            ' The address range is inclusive: ProgramBufferAddress 100 with STEP2 covers addresses
            ' 100 to 111.
            s.ToAddress = ProgramBufferAddress + buffer.Length - 1
            m.Source = s.ToString()
            m.Buffer = buffer
            m.Ok = OK
            m.TimeOut = TimeOut
            m.Tag = Me
            m.Polling = False
            Return m
        End Function

        ''' <summary>
        ''' Decodes the buffer read by GetParametersMission into the ByRef outputs. Each step block
        ''' is decoded only when Type reaches that step, so the buffer needs 6 bytes for every
        ''' active step.
        ''' </summary>
        Public Overrides Function ParseParametersBuffer(ByRef Buffer As Byte(), ByRef SetPoint As Double, ByRef Manual1 As Boolean, ByRef OutStatus1 As Boolean, ByRef Xdz1 As Double, ByRef Dx1 As Double, ByRef Manual2 As Boolean, ByRef OutStatus2 As Boolean, ByRef Xdz2 As Double, ByRef Dx2 As Double, ByRef Manual3 As Boolean, ByRef OutStatus3 As Boolean, ByRef Xdz3 As Double, ByRef Dx3 As Double, ByRef Manual4 As Boolean, ByRef OutStatus4 As Boolean, ByRef Xdz4 As Double, ByRef Dx4 As Double) As Boolean
            Dim setpoint16 As Integer
            If Type >= RegType.STEP1 Then
                ' The setpoint is read only from the first block, as a signed 16-bit value in
                ' BitConverter's byte order.
                setpoint16 = BitConverter.ToInt16(Buffer, 0)
                SetPoint = CalcFormula(setpoint16)

                ' Xdz and Dx bytes count raw units of 20, so a byte of 5 gives 100 before the
                ' formula is applied.
                Xdz1 = CalcFormula(Buffer(2) * 20)

                Dx1 = CalcFormula(Buffer(3) * 20)

                ' In the flag byte, bit 7 clear means Manual and bit 6 set means OutStatus. These
                ' flags are only ever set to True here, so callers must pass them in as False.
                If ((Buffer(4) And 128) = 0) Then
                    Manual1 = True
                End If

                If ((Buffer(4) And 64) = 64) Then
                    OutStatus1 = True
                End If
            End If
            ' Each further step repeats the layout 6 bytes later: Xdz, Dx and flags sit at 8 to
            ' 10, 14 to 16 and 20 to 22. The setpoint and checksum bytes of those blocks are not
            ' read.
            If Type >= RegType.STEP2 Then
                Xdz2 = CalcFormula(Buffer(8) * 20)

                Dx2 = CalcFormula(Buffer(9) * 20)

                If ((Buffer(10) And 128) = 0) Then
                    Manual2 = True
                End If

                If ((Buffer(10) And 64) = 64) Then
                    OutStatus2 = True
                End If
            End If
            If Type >= RegType.STEP3 Then
                Xdz3 = CalcFormula(Buffer(14) * 20)

                Dx3 = CalcFormula(Buffer(15) * 20)

                If ((Buffer(16) And 128) = 0) Then
                    Manual3 = True
                End If

                If ((Buffer(16) And 64) = 64) Then
                    OutStatus3 = True
                End If
            End If
            If Type >= RegType.STEP4 Then
                Xdz4 = CalcFormula(Buffer(20) * 20)

                Dx4 = CalcFormula(Buffer(21) * 20)

                If ((Buffer(22) And 128) = 0) Then
                    Manual4 = True
                End If

                If ((Buffer(22) And 64) = 64) Then
                    OutStatus4 = True
                End If
            End If
            Return True
        End Function

        Public Overrides Function ParseFlagsBuffer(ByVal Buffer As Byte(), ByRef Status As Boolean, ByRef Compensator As Boolean) As Boolean
            ' Only a one-byte reply is decoded; any other length leaves Status and Compensator
            ' unchanged.
            If (Buffer.Length = 1) Then
                If ((Buffer(0) And CByte(Math.Pow(2, BitNumber2))) = 0) Then
                    Status = False
                Else
                    Status = True
                End If
                If ((Buffer(0) And CByte(Math.Pow(2, BitNumber4))) = 0) Then
                    Compensator = False
                Else
                    Compensator = True
                End If
            End If
        End Function

        Public Overrides Function ParseDIBuffer(ByVal Buffer As Byte(), ByRef Direct As Boolean) As Boolean
            If (Buffer.Length = 1) Then
                ' Direct is inverted: it is True when bit BitNumber3 is clear.
                If ((Buffer(0) And CByte(Math.Pow(2, BitNumber3))) = 0) Then
                    Direct = True
                Else
                    Direct = False
                End If
            End If
        End Function

        Public Overrides Function ParseInputBuffer(ByVal Buffer As Byte(), ByRef Value As Double) As Boolean
            ' Only a two-byte reply is decoded, as a signed 16-bit raw value passed through
            ' Formula; any other length leaves Value unchanged.
            If (Buffer.Length = 2) Then
                Value = CalcFormula(BitConverter.ToInt16(Buffer, 0))
                Return True
            End If
        End Function

        Public Overrides Function ParseOutputBuffer(ByVal Buffer As Byte(), ByRef Out1 As Boolean, ByRef Out2 As Boolean, ByRef Out3 As Boolean, ByRef Out4 As Boolean) As Boolean
            ' Outputs 1 to 4 come from bits BitNumber1, BitNumber5, BitNumber6 and BitNumber7 of
            ' the same byte.
            If (Buffer.Length = 1) Then
                Out1 = (Buffer(0) And CByte(Math.Pow(2, BitNumber1))) <> 0
                Out2 = (Buffer(0) And CByte(Math.Pow(2, BitNumber5))) <> 0
                Out3 = (Buffer(0) And CByte(Math.Pow(2, BitNumber6))) <> 0
                Out4 = (Buffer(0) And CByte(Math.Pow(2, BitNumber7))) <> 0
            End If
        End Function

        Public Overrides Function CreateWriteParametersMission(ByVal SetPoint As Double, ByVal Manual1 As Boolean, ByVal OutStatus1 As Boolean, ByVal Xdz1 As Double, ByVal Dx1 As Double, ByVal Manual2 As Boolean, ByVal OutStatus2 As Boolean, ByVal Xdz2 As Double, ByVal Dx2 As Double, ByVal Manual3 As Boolean, ByVal OutStatus3 As Boolean, ByVal Xdz3 As Double, ByVal Dx3 As Double, ByVal Manual4 As Boolean, ByVal OutStatus4 As Boolean, ByVal Xdz4 As Double, ByVal Dx4 As Double, ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As WriteBufferMission
            ' Builds the program buffer one step block at a time, growing it by 6 bytes per step.
            ' This keeps its length equal to what GetParametersMission reads for the same Type.
            Const bufferLength As Byte = 6
            Dim buffer As Byte() = New Byte(bufferLength - 1) {}
            Dim setpointValue As Int32
            Dim xdz As Byte
            Dim dx As Byte
            If (Type >= RegType.STEP1) Then
                ' The same setpoint goes into every block, and only the low two bytes of the Int32
                ' are copied.
                setpointValue = CalcInvFormula(SetPoint)

                ' The inverse formula gives raw units, which are divided by 20 to undo the
                ' parser's ×20. The quotient is rounded into a Byte, so it must end up between 0
                ' and 255. Example: a raw 100 becomes 5.
                xdz = CalcInvFormula(Xdz1) / 20

                dx = CalcInvFormula(Dx1) / 20

                Array.Copy(BitConverter.GetBytes(setpointValue), 0, buffer, 0, 2)
                buffer(2) = xdz
                buffer(3) = dx
                buffer(4) = 0
                ' The flag byte mirrors ParseParametersBuffer: Manual False sets bit 7 (128) and
                ' OutStatus True sets bit 6 (64). Manual False with OutStatus True gives 192. The
                ' block then ends with a checksum byte, the first byte returned by
                ' BinaryConverter.CRC over the block's data.
                buffer(4) = buffer(4) Or CByte(IIf(Manual1, 0, 128))
                buffer(4) = buffer(4) Or CByte(IIf(OutStatus1, 64, 0))
                'Ricalcolo CRC
                buffer(5) = BinaryConverter.CRC(buffer, 0, 4)(0)
            End If

            If Type >= RegType.STEP2 Then
                ' ReDim Preserve keeps the blocks already filled and adds six more bytes. The new
                ' block repeats the layout at offset 6, and the later steps do the same at 12 and
                ' 18, each block closed by its own checksum.
                ReDim Preserve buffer(11)

                xdz = CalcInvFormula(Xdz2) / 20

                dx = CalcInvFormula(Dx2) / 20

                Array.Copy(BitConverter.GetBytes(setpointValue), 0, buffer, 6, 2)
                buffer(8) = xdz
                buffer(9) = dx
                buffer(10) = 0
                buffer(10) = buffer(10) Or CByte(IIf(Manual2, 0, 128))
                buffer(10) = buffer(10) Or CByte(IIf(OutStatus2, 64, 0))
                'Ricalcolo CRC
                buffer(11) = BinaryConverter.CRC(buffer, 6, 10)(0)
            End If
            If Type >= RegType.STEP3 Then
                ReDim Preserve buffer(17)

                xdz = CalcInvFormula(Xdz3) / 20

                dx = CalcInvFormula(Dx3) / 20

                Array.Copy(BitConverter.GetBytes(setpointValue), 0, buffer, 12, 2)
                buffer(14) = xdz
                buffer(15) = dx
                buffer(16) = 0
                buffer(16) = buffer(16) Or CByte(IIf(Manual3, 0, 128))
                buffer(16) = buffer(16) Or CByte(IIf(OutStatus3, 64, 0))
                'Ricalcolo CRC
                buffer(17) = BinaryConverter.CRC(buffer, 12, 16)(0)
            End If
            If Type >= RegType.STEP4 Then
                ReDim Preserve buffer(23)

                xdz = CalcInvFormula(Xdz4) / 20

                dx = CalcInvFormula(Dx4) / 20

                Array.Copy(BitConverter.GetBytes(setpointValue), 0, buffer, 18, 2)
                buffer(20) = xdz
                buffer(21) = dx
                buffer(22) = 0
                buffer(22) = buffer(22) Or CByte(IIf(Manual4, 0, 128))
                buffer(22) = buffer(22) Or CByte(IIf(OutStatus4, 64, 0))
                'Ricalcolo CRC
                buffer(23) = BinaryConverter.CRC(buffer, 18, 22)(0)
            End If

            Dim s As Common.Network.Source = New Common.Network.Source()
            s.Channel = Source.Channel
            s.Header = Source.Header
            s.FromAddress = ProgramBufferAddress
            ' The inclusive address range is sized from the final buffer: 24 bytes starting at
            ' address 100 end at 123.
            s.ToAddress = ProgramBufferAddress + buffer.Length - 1
            Dim m As New WriteBufferMission(s, buffer, OK, TimeOut)
            m.Tag = Me
            Return m
        End Function


        Public Overrides Function GetInputMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Network.ReadBufferMission
            Dim m As New Network.ReadBufferMission()
            Dim buffer As Byte() = New Byte(1) {}
            Dim s As Common.Network.Source = New Common.Network.Source()
            s.Channel = Source.Channel
            s.Header = Source.Header
            s.FromAddress = Buffer1Address
            ' Reads two bytes, Buffer1Address and the next one, which matches the length check in
            ' ParseInputBuffer.
            s.ToAddress = Buffer1Address + 1
            m.Source = s.ToString()
            m.Buffer = buffer
            m.Ok = OK
            m.TimeOut = TimeOut
            m.Tag = Me
            m.Polling = False
            Return m
        End Function

        Public Overrides Function GetOutputMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Network.ReadBufferMission
            Dim m As New Network.ReadBufferMission()
            Dim buffer As Byte() = New Byte(0) {}
            Dim s As Common.Network.Source = New Common.Network.Source()
            s.Channel = Source.Channel
            s.Header = Source.Header
            ' Reads one byte at Buffer2Address, which matches the length check in
            ' ParseOutputBuffer.
            s.FromAddress = Buffer2Address
            s.ToAddress = Buffer2Address
            m.Source = s.ToString()
            m.Buffer = buffer
            m.Ok = OK
            m.TimeOut = TimeOut
            m.Tag = Me
            m.Polling = False
            Return m
        End Function

        Public Overrides Sub UpdateLinkedUI()
            If ClientEngine.OpenSystem Is Nothing Then Exit Sub
            MyBase.UpdateLinkedUI()
        End Sub

        Public Overrides Function GetWriteMission(ByRef Buffer As Byte(), ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As WriteBufferMission
            Dim s As New Common.Network.Source
            ' Channel and header come from the tag's Source text. The address range is then
            ' replaced so it covers the caller's buffer from ProgramBufferAddress.
            s = Common.Network.Source.Parse(Source.ToString)
            s.FromAddress = ProgramBufferAddress
            s.ToAddress = ProgramBufferAddress + Buffer.Length - 1
            Dim m As New WriteBufferMission(s, Buffer, OK, TimeOut)
            m.Tag = Me
            Return m
        End Function

        Public Overrides Function Clone() As Tag
            Dim x As New Xml.XmlDocument
            Dim newTag As New PICRegOnOffTag
            Dim node As XmlNode = Serializer.XmlSystemSerializer.SerializeTag(x, Me)
            ' Only the PIC-specific deserializer is run on the serialized node.
            Serializer.XmlSystemSerializer.DeserializePICRegOnOffTag(newTag, node.OuterXml)
            Return newTag
        End Function

        Public Overrides Function CreatePollingMission() As Common.Network.ClientMission
            ' The base result is discarded.
            MyBase.CreatePollingMission()
            Dim m As New Network.ReadBufferMission()
            Dim buffer As Byte() = New Byte(1) {}

            Dim s As Common.Network.Source = New Common.Network.Source()
            s.Channel = Source.Channel
            s.Header = Source.Header
            ' Polls two bytes starting one past WorkBufferAddress, so 40 gives addresses 41 to 42.
            ' GetMission decodes them.
            s.FromAddress = WorkBufferAddress + 1
            s.ToAddress = s.FromAddress + 1
            m.Source = s.ToString()
            m.Buffer = buffer
            m.Tag = Me
            Return m
        End Function

        ''' <summary>
        ''' Only ReadBufferMission replies are handled, matched by type name.
        ''' </summary>
        Public Overrides Sub GetMission(ByVal Mission As Common.Network.ClientMission)
            Select Case TypeName(Mission)
                Case "ReadBufferMission"
                    Dim rbm = CType(Mission, ReadBufferMission)
                    TimeResponse = Mission.TimeOfResponse
                    TimeStamp = rbm.TimeStamp
                    ' Only a valid reply updates Value, as a signed 16-bit raw value through
                    ' Formula. Otherwise the last value is kept and InvalidSource is set.
                    If Not rbm.Invalid Then Value = CalcFormula(BitConverter.ToInt16(rbm.Buffer, 0))
                    InvalidSource = rbm.Invalid
            End Select
        End Sub

        Public Sub New()
            ' Gives the tag an empty Source, because every mission builder reads Source.Channel
            ' and Source.Header.
            Source = New Common.Network.Source
        End Sub

    End Class
End Namespace
