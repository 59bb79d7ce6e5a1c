' Models a PID controller tag whose set point, gains, flags and live readings sit in byte buffers
' at fixed addresses on a device. Each Get/Create method builds a read, write or bit-write mission
' on the same channel and header as the tag's Source, with Me as its Tag. The matching Parse
' methods decode the returned bytes. Raw 16-bit values pass through Formula on the way in and
' InvFormula on the way out, and percentage fields are stored as bytes from 0 to 255 scaled by
' 2.55. CreatePollingMission reads a slice of the work buffer, and GetMission decodes that reply
' into Value, Error and Integral.
Imports CalvoRix.Lib
Imports CalvoRix.Common.Network
Imports CalvoRix.Client.Network
Imports System.Xml
Imports CalvoRix.Client.Serializer
Imports CalvoRix.Lib.Formula

Namespace Client.SystemStructure
Public Class PICPIDTag
    Inherits PIDTag

    ''' <summary>
    ''' Sets every formula variable named ME (in any case) to the raw value, then evaluates. With no
    ''' Formula the function falls through without a Return, so VB yields 0.
    ''' </summary>
    Protected Function CalcFormula(ByVal MeValue As Long) As Double
        If Formula IsNot Nothing Then
            For Each V As Variable In Formula.Variables
                If V.Name.ToUpper = "ME" Then
                    V.Value = MeValue
                End If
            Next
            Return Formula.Evaluate
        End If
    End Function

    ''' <summary>
    ''' This is the reverse of CalcFormula. CLng rounds to the nearest whole number, with halves
    ''' going to the even number. With no InvFormula the result is 0.
    ''' </summary>
    Protected Function CalcInvFormula(ByVal MeValue As Double) As Long
        If InvFormula IsNot Nothing Then
            For Each V As Variable In InvFormula.Variables
                If V.Name.ToUpper = "ME" Then
                    V.Value = MeValue
                End If
            Next
            Return CLng(InvFormula.Evaluate)
        End If
    End Function

    ''' <summary>
    ''' Reads the single flags byte at Buffer3Address, which is decoded by ParseFlagsBuffer.
    ''' </summary>
    Public Overrides Function GetFlagsMission(ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As CalvoRix.Client.Network.ReadBufferMission
        Dim Mission As New ReadBufferMission, Buffer(0) As Byte, S As New Source
        S.Channel = Source.Channel
        S.Header = Source.Header
        S.FromAddress = Buffer3Address
        S.ToAddress = Buffer3Address
        Mission.Source = S.ToString
        Mission.Buffer = Buffer
        Mission.Ok = OK
        Mission.TimeOut = TimeOut
        Mission.Tag = Me
        Mission.Polling = False
        Return Mission
    End Function

    ''' <summary>
    ''' Reads the single byte at Buffer4Address, which ParseDIBuffer reads the direction bit from.
    ''' </summary>
    Public Overrides Function GetDIMission(ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As CalvoRix.Client.Network.ReadBufferMission
        Dim Mission As New ReadBufferMission, Buffer(0) As Byte, S As New Source
        S.Channel = Source.Channel
        S.Header = Source.Header
        S.FromAddress = Buffer4Address
        S.ToAddress = Buffer4Address
        Mission.Source = S.ToString
        Mission.Buffer = Buffer
        Mission.Ok = OK
        Mission.TimeOut = TimeOut
        Mission.Tag = Me
        Mission.Polling = False
        Return Mission
    End Function

    ''' <summary>
    ''' Buffer(10) holds 11 bytes, so the range ends at ProgramBufferAddress + 10 inclusive. This
    ''' matches the length check in ParseParametersBuffer.
    ''' </summary>
    Public Overrides Function GetParametersMission(ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As CalvoRix.Client.Network.ReadBufferMission
        Dim Mission As New ReadBufferMission, Buffer(10) As Byte, S As New Source
        S.Channel = Source.Channel
        S.Header = Source.Header
        S.FromAddress = ProgramBufferAddress
        S.ToAddress = ProgramBufferAddress + 10
        Mission.Source = S.ToString
        Mission.Buffer = Buffer
        Mission.Ok = OK
        Mission.TimeOut = TimeOut
        Mission.Tag = Me
        Mission.Polling = False
        Return Mission
    End Function

    ''' <summary>
    ''' The byte layout is: 0-1 set point (Int16), 2-3 BP (Int16), 4 Ti, 5 Td, 6 wind-up, 7 min out,
    ''' 8 max out, 9 Tn, 10 manual value. Any other length leaves the ByRef outputs untouched and
    ''' returns False.
    ''' </summary>
    Public Overrides Function ParseParametersBuffer(ByVal Buffer() As Byte, ByRef SetPoint As Double, ByRef BP As Double, ByRef Ti As Double, ByRef Td As Double, ByRef WindUp As Double, ByRef MinOut As Double, ByRef MaxOut As Double, ByRef Tn As Integer, ByRef ManualValue As Double) As Boolean
        If Buffer.Length = 11 Then
            Dim Temp As Int32, TiByte As Byte, TdByte As Byte, WindUpByte As Byte, MinOutByte As Byte, MaxOutByte As Byte, ManualByte As Byte, TnByte As Byte

            Temp = BitConverter.ToInt16(Buffer, 0)
            SetPoint = CalcFormula(Temp)
            Temp = BitConverter.ToInt16(Buffer, 2)
            BP = CalcFormula(Temp)
            TiByte = Buffer(4)

            ' Ti is a count of loop periods. For example, TiByte 50 with TLoop 200 gives 50 * 200
            ' / 1000 = 10.
            Ti = TiByte * TLoop / 1000
            TnByte = Buffer(9)
            Tn = TnByte
            ' Clamping Tn to the range 0..3 keeps the 2 ^ Tn factor below within 1..8.
            If Tn > 3 Then Tn = 0
            TdByte = Buffer(5)
            ' For example, TdByte 40, TLoop 200 and Tn 3 give 40 * 0.2 * 8 / 8 = 8.
            ' CreateWriteParametersMission applies the inverse.
            Td = TdByte * (TLoop / 1000) * 2 ^ Tn / 8

            WindUpByte = Buffer(6)
            ' This maps 0..255 to 0..100. For example, 128 / 2.55 = 50.2, which rounds to 50.
            WindUp = Math.Round(WindUpByte / 2.55)
            MinOutByte = Buffer(7)
            MinOut = Math.Round(MinOutByte / 2.55)
            MaxOutByte = Buffer(8)
            MaxOut = Math.Round(MaxOutByte / 2.55)
            ManualByte = Buffer(10)
            ManualValue = Math.Round(ManualByte / 2.55)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Each output is set from one bit of the flags byte: Status from BitNumber2, Compensator from
    ''' BitNumber4 and Manual from BitNumber1. A buffer of any other length leaves all three
    ''' unchanged.
    ''' </summary>
    Public Overrides Function ParseFlagsBuffer(ByVal Buffer() As Byte, ByRef Status As Boolean, ByRef Compensator As Boolean, ByRef Manual As Boolean) As Boolean
        If Buffer.Length = 1 Then
            If (Buffer(0) And CByte(2 ^ BitNumber2)) = 0 Then
                Status = False
            Else
                Status = True
            End If
            If (Buffer(0) And CByte(2 ^ BitNumber4)) = 0 Then
                Compensator = False
            Else
                Compensator = True
            End If
            If (Buffer(0) And CByte(2 ^ BitNumber1)) = 0 Then
                Manual = False
            Else
                Manual = True
            End If
        End If
    End Function

    Public Overrides Function ParseDIBuffer(ByVal Buffer() As Byte, ByRef Direct As Boolean) As Boolean
        If Buffer.Length = 1 Then
            ' The logic is inverted, so a clear bit means Direct = True.
            If (Buffer(0) And CByte(2 ^ BitNumber3)) = 0 Then
                Direct = True
            Else
                Direct = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Two bytes are read as a signed Int16 and converted through Formula.
    ''' </summary>
    Public Overrides Function ParseInputBuffer(ByVal Buffer() As Byte, ByRef Value As Double) As Boolean
        If Buffer.Length = 2 Then
            Dim Temp As Int32
            Temp = BitConverter.ToInt16(Buffer, 0)
            Value = CalcFormula(Temp)
            Return True
        End If
    End Function

    Public Overrides Function ParseOutputBuffer(ByVal Buffer() As Byte, ByRef Value As Double) As Boolean
        ' The output percentage uses the same 2.55 byte scaling as the parameter fields.
        If Buffer.Length = 1 Then
            Value = Math.Round(Buffer(0) / 2.55)
        End If
    End Function

    ''' <summary>
    ''' Sets or clears only bit BitNumber5 of the byte at Buffer5Address. Manual = True sets the
    ''' bit.
    ''' </summary>
    Public Overrides Function CreateAutoManMission(ByVal Manual As Boolean, ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As CalvoRix.Client.Network.WriteBitMission
        Dim Buffer(0) As Byte, M As WriteBitMission, S As New Source
        S.Channel = Source.Channel
        S.Header = Source.Header
        S.FromAddress = Buffer5Address
        S.ToAddress = Buffer5Address
        M = New WriteBitMission(S, BitNumber5, Manual, OK, TimeOut)
        M.Tag = Me
        Return M
    End Function

    ''' <summary>
    ''' Builds a 12-byte image: the 11-byte layout read by ParseParametersBuffer, plus a CRC byte at
    ''' index 11.
    ''' </summary>
    Public Overrides Function CreateWriteParametersMission(ByVal SetPoint As Double, ByVal BP As Double, ByVal Ti As Double, ByVal Td As Double, ByVal WindUp As Double, ByVal MinOut As Double, ByVal MaxOut As Double, ByVal Tn As Double, ByVal ManualValue As Double, ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As CalvoRix.Client.Network.WriteBufferMission
        Dim Buffer(11) As Byte, M As WriteBufferMission, S As New Source
        Dim SetBuffer, BPBuffer As Integer
        Dim TiBuffer, TdBuffer, TnBuffer, WUBuffer, MnBuffer, MxBuffer, ManBuffer As Byte
        ' Zeroes the terms the controller type does not use. P clears integral and derivative, PD
        ' clears integral, and PI clears derivative. Any other type keeps every value as passed.
        Select Case Type
            Case PIDType.P
                Ti = 0
                WindUp = 0
                Td = 0
                Tn = 0
            Case PIDType.PD
                Ti = 0
                WindUp = 0
            Case PIDType.PI
                Td = 0
                Tn = 0
        End Select
        ' Narrowing a Double to Byte throws if the rounded value falls outside 0..255, such as
        ' MaxOut 120 giving 306. Any such failure returns Nothing instead of a mission.
        Try
            SetBuffer = CalcInvFormula(SetPoint)
            BPBuffer = CalcInvFormula(BP)
            TnBuffer = Math.Round(Tn)
            ' For example, Ti 10 with TLoop 200 gives 10 / 200 * 1000 = 50, which matches the
            ' parse example.
            TiBuffer = Math.Round(Ti / TLoop * 1000)
            ' For example, Td 8, Tn 3 and TLoop 200 give 8 * 8 / 8 / 0.2 = 40.
            TdBuffer = Math.Round(Td * 8 / Math.Pow(2, Tn) / (TLoop / 1000))
            ' For example, 50% becomes 127.5, which Math.Round takes to the even value 128.
            WUBuffer = Math.Round(WindUp * 2.55)
            MnBuffer = Math.Round(MinOut * 2.55)
            MxBuffer = Math.Round(MaxOut * 2.55)
            ManBuffer = Math.Round(ManualValue * 2.55)
        Catch ex As Exception
            Return Nothing
        End Try

        ' Only the first two of the four bytes from GetBytes are copied, matching the Int16 read
        ' at the same offsets when parsing.
        Array.Copy(BitConverter.GetBytes(SetBuffer), 0, Buffer, 0, 2)
        Array.Copy(BitConverter.GetBytes(BPBuffer), 0, Buffer, 2, 2)
        Buffer(4) = TiBuffer
        Buffer(5) = TdBuffer
        Buffer(6) = WUBuffer
        Buffer(7) = MnBuffer
        Buffer(8) = MxBuffer
        Buffer(9) = TnBuffer
        Buffer(10) = ManBuffer
        Buffer(11) = 0 'CRC Value
        ' The CRC is computed over all 12 bytes with index 11 at zero, and only the first byte of
        ' its result is stored.
        Buffer(11) = BinaryConverter.CRC(Buffer)(0)

        S.Channel = Source.Channel
        S.Header = Source.Header
        S.FromAddress = ProgramBufferAddress
        ' The inclusive range +0..+11 covers all 12 bytes, including the CRC.
        S.ToAddress = ProgramBufferAddress + 11
        M = New WriteBufferMission(S, Buffer, OK, TimeOut)
        M.Tag = Me
        Return M

    End Function

    ''' <summary>
    ''' Reads two bytes, Buffer1Address and the next one, to form the Int16 that ParseInputBuffer
    ''' expects.
    ''' </summary>
    Public Overrides Function GetInputMission(ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As CalvoRix.Client.Network.ReadBufferMission
        Dim Mission As New ReadBufferMission, Buffer(1) As Byte, S As New Source
        S.Channel = Source.Channel
        S.Header = Source.Header
        S.FromAddress = Buffer1Address
        S.ToAddress = Buffer1Address + 1
        Mission.Source = S.ToString
        Mission.Buffer = Buffer
        Mission.Ok = OK
        Mission.TimeOut = TimeOut
        Mission.Tag = Me
        Mission.Polling = False
        Return Mission
    End Function

    ''' <summary>
    ''' Reads the single output byte at Buffer2Address.
    ''' </summary>
    Public Overrides Function GetOutputMission(ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As CalvoRix.Client.Network.ReadBufferMission
        Dim Mission As New ReadBufferMission, Buffer(0) As Byte, S As New Source
        S.Channel = Source.Channel
        S.Header = Source.Header
        S.FromAddress = Buffer2Address
        S.ToAddress = Buffer2Address
        Mission.Source = S.ToString
        Mission.Buffer = Buffer
        Mission.Ok = OK
        Mission.TimeOut = TimeOut
        Mission.Tag = Me
        Mission.Polling = False
        Return Mission
    End Function

    Public Overrides Sub UpdateLinkedUI()
        ' The base UI refresh is skipped while no system is open.
        If ClientEngine.OpenSystem Is Nothing Then Exit Sub
        MyBase.UpdateLinkedUI()
    End Sub


	Public Overrides Function GetWriteMission(ByRef Buffer() As Byte, ByVal OK As CalvoRix.Common.Network.ClientMission.OkCallBack, ByVal TimeOut As CalvoRix.Common.Network.ClientMission.TimeOutCallBack) As CalvoRix.Client.Network.WriteBufferMission
		Dim Mission As WriteBufferMission, Source As New Source
		' The local Source shadows the property, hence Me.Source. Parsing the string form gives a
		' separate object that carries over Channel and Header.
		Source = Source.Parse(Me.Source.ToString)
		Source.FromAddress = Me.ProgramBufferAddress
		' An N-byte buffer covers N addresses. For example, 12 bytes give the range +0..+11.
		Source.ToAddress = Me.ProgramBufferAddress + Buffer.Length - 1
		Mission = New WriteBufferMission(Source, Buffer, OK, TimeOut)
		Mission.Tag = Me
		Return Mission
	End Function

    ''' <summary>
    ''' Copies the tag by serializing it into a throwaway XmlDocument and deserializing that XML
    ''' into a fresh PICPIDTag.
    ''' </summary>
    Public Overrides Function Clone() As Tag
        Dim Tmp As XmlNode
        Dim Xml As New XmlDocument
        Dim CopyPICPid As New PICPIDTag
        Tmp = XmlSystemSerializer.SerializeTag(Xml, Me)
        XmlSystemSerializer.DeserializePICPIDTag(CopyPICPid, Tmp.OuterXml)
        Return CopyPICPid
    End Function
    Public Overrides Function CreatePollingMission() As CalvoRix.Common.Network.ClientMission
        ' The base mission is discarded, and only the read built here is returned. It sets no Ok
        ' or TimeOut callbacks.
        MyBase.CreatePollingMission()
        Dim Mission As New ReadBufferMission, Buffer(9) As Byte, S As New Source
        S.Channel = Me.Source.Channel
        S.Header = Me.Source.Header
        ' The buffer holds 10 bytes, spanning WorkBufferAddress + 2 through + 11. GetMission reads
        ' its offsets relative to this start.
        S.FromAddress = Me.WorkBufferAddress + 2
        S.ToAddress = S.FromAddress + 9
        Mission.Source = S.ToString
        Mission.Buffer = Buffer
        Mission.Tag = Me
        Return Mission
    End Function

    Public Overrides Sub GetMission(ByVal Mission As CalvoRix.Common.Network.ClientMission)
        ' Dispatch is on the runtime type name, and missions of any other type are ignored.
        Select Case TypeName(Mission)
            Case "ReadBufferMission"
                Dim M As ReadBufferMission
                M = Mission

                ' The response time and timestamp are recorded even when the reply is invalid.
                TimeResponse = Mission.TimeOfResponse
                TimeStamp = M.TimeStamp
                ' Offsets 0, 4 and 8 are work-buffer addresses +2, +6 and +10. Integral is kept
                ' raw, without going through Formula.
                If M.Invalid = False Then
                    Me.Value = CalcFormula(BitConverter.ToInt16(M.Buffer, 0))
                    Me.Error = CalcFormula(BitConverter.ToInt16(M.Buffer, 4))
                    Me.Integral = BitConverter.ToInt16(M.Buffer, 8)
                End If
                'invalidate the item
                InvalidSource = M.Invalid
        End Select
    End Sub

    Public Sub New()
        ' A Source is created up front because every mission builder copies Channel and Header
        ' from it.
        Me.Source = New Common.Network.Source
    End Sub

    ''' <summary>
    ''' One generator is shared by all instances.
    ''' </summary>
    Private Shared ReadOnly sRandom As New Random

    Public Overrides Sub RandomUpdate()
        ' Random.Next excludes the upper bound, so values run from 0 to 99.
        Value = sRandom.Next(0, 100)
        ' The simulated reading is marked valid.
        InvalidSource = False
    End Sub

End Class
End Namespace
