' Builds read and write missions for one PID loop in a controller and turns the returned bytes
' into engineering values. Every mission copies the tag's channel and header into a new Source,
' sets an inclusive address range and a buffer sized to match, and carries the tag itself as its
' Tag. Raw signed words become values through Formula, where the variable ME is set to the raw
' value, and are written back through InvFormula. Percent words are scaled by about 655.35, and
' time constants are scaled through TLoop. Flag bits are read from single-byte buffers, and each
' Get…Mission has a Parse…Buffer counterpart that expects the same buffer length.
Imports CalvoRix.Common.Network
Imports CalvoRix.Client.Serializer
Imports CalvoRix.Client.Network
Imports System.Text
Imports CalvoRix.Lib.Formula
Imports System.Math

Namespace Client.SystemStructure

  Public Class EXPPIDTag
    Inherits PIDTag

    ''' <summary>
    ''' Gives the tag its own Source, because every mission builder reads its Channel and Header.
    ''' </summary>
    Sub New()
      Source = New Source
    End Sub

    ''' <summary>
    ''' Sets every variable named ME, in any letter case, to the raw value and then evaluates. When
    ''' no formula is set, the function falls through and yields 0.
    ''' </summary>
    Protected Overloads Function CalcFormula(ByVal MeValue As Long) As Double
      If Not Formula Is Nothing Then
        Dim Variable As Variable
        For Each Variable In Formula.Variables
          If Variable.Name.ToUpper = "ME" Then Variable.Value = MeValue
        Next

        Return Formula.Evaluate
      End If
    End Function

    ''' <summary>
    ''' CLng rounds to nearest with ties to even, so 12.5 gives 12 and 13.5 gives 14.
    ''' </summary>
    Protected Overloads Function CalcInvFormula(ByVal MeValue As Double) As Long
      If Not InvFormula Is Nothing Then
        Dim Variable As Variable
        For Each Variable In InvFormula.Variables
          If Variable.Name.ToUpper = "ME" Then Variable.Value = MeValue
        Next

        Return CLng(InvFormula.Evaluate)
      End If
    End Function

    ''' <summary>
    ''' Reads the single byte at Buffer4Address, which ParseDIBuffer decodes. A new Source is built
    ''' so that the tag's own Source addresses stay untouched.
    ''' </summary>
    Public Overrides Function GetDIMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
      Dim Mission As New ReadBufferMission
      Dim Buffer(0) As Byte
      Dim Source As Source = New Source()
      Source.Channel = Me.Source.Channel
      Source.Header = Me.Source.Header
      Source.FromAddress = Buffer4Address
      Source.ToAddress = Buffer4Address
      Mission.Source = Source.ToString
      Mission.Buffer = Buffer
      Mission.Ok = OK
      Mission.TimeOut = TimeOut
      Mission.Tag = Me
      Mission.Polling = False
      Return Mission
    End Function

    ''' <summary>
    ''' Reads the single byte at Buffer3Address, which ParseEBuffer decodes.
    ''' </summary>
    Public Function GetEMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
      Dim Mission As New ReadBufferMission
      Dim Buffer(0) As Byte
      Dim Source As Source = New Source()
      Source.Channel = Me.Source.Channel
      Source.Header = Me.Source.Header
      Source.FromAddress = Buffer3Address
      Source.ToAddress = Buffer3Address
      Mission.Source = Source.ToString
      Mission.Buffer = Buffer
      Mission.Ok = OK
      Mission.TimeOut = TimeOut
      Mission.Tag = Me
      Mission.Polling = False
      Return Mission
    End Function

    ''' <summary>
    ''' Reads the single byte at Buffer5Address, which ParseCorrectBuffer decodes.
    ''' </summary>
    Public Function GetCorrectMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Client.Network.ReadBufferMission
      Dim Mission As New ReadBufferMission
      Dim Buffer(0) As Byte
      Dim Source As Source = New Source()
      Source.Channel = Me.Source.Channel
      Source.Header = Me.Source.Header
      Source.FromAddress = Buffer5Address
      Source.ToAddress = Buffer5Address
      Mission.Source = Source.ToString
      Mission.Buffer = Buffer
      Mission.Ok = OK
      Mission.TimeOut = TimeOut
      Mission.Tag = Me
      Mission.Polling = False
      Return Mission
    End Function

    ''' <summary>
    ''' Buffer(16) holds 17 bytes, which matches the inclusive range from ProgramBufferAddress to
    ''' ProgramBufferAddress+16. ParseParametersBuffer2 requires exactly that length.
    ''' </summary>
    Public Overrides Function GetParametersMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As ReadBufferMission
      Dim Mission As New ReadBufferMission
      Dim Buffer(16) As Byte
      Dim Source As Source = New Source()
      Source.Channel = Me.Source.Channel
      Source.Header = Me.Source.Header
      Source.FromAddress = Me.ProgramBufferAddress
      Source.ToAddress = Me.ProgramBufferAddress + 16
      Mission.Source = Source.ToString
      Mission.Buffer = Buffer
      Mission.Ok = OK
      Mission.TimeOut = TimeOut
      Mission.Tag = Me
      Mission.Polling = False
      Return Mission
    End Function

    ''' <summary>
    ''' The layout uses eight 16-bit words at offsets 0 to 14 and a status byte at 16. Ti and Td are
    ''' loop counts times TLoop/1000, so a raw 500 with a TLoop of 200 gives 100. Percent words are
    ''' divided by 655.36 and rounded, so 32768 gives 50. Any other length leaves the ByRef values
    ''' unchanged and returns False.
    ''' </summary>
    Public Function ParseParametersBuffer2(ByVal Buffer() As Byte, ByRef SetPoint As Double, ByRef BP As Double, ByRef Ti As Double, ByRef Td As Double, ByRef WindUp As Double, ByRef MinOut As Double, ByRef MaxOut As Double, ByRef Tn As Integer, ByRef ManualValue As Double, ByRef ManStatus As Boolean) As Boolean
      If Buffer.Length = 17 Then
        Dim temp As Integer
        Dim tempu As UShort

        temp = BitConverter.ToInt16(Buffer, 0)
        SetPoint = CalcFormula(temp)

        temp = BitConverter.ToInt16(Buffer, 2)
        BP = CalcFormula(temp)

        tempu = BitConverter.ToUInt16(Buffer, 4)
        Ti = Convert.ToDouble(tempu) * TLoop / 1000

        tempu = BitConverter.ToUInt16(Buffer, 6)
        Td = Convert.ToDouble(tempu) * TLoop / 1000

        tempu = BitConverter.ToUInt16(Buffer, 8)
        MinOut = Math.Round(Convert.ToDouble(tempu) / 655.36)

        tempu = BitConverter.ToUInt16(Buffer, 10)
        MaxOut = Math.Round(Convert.ToDouble(tempu) / 655.36)

        tempu = BitConverter.ToUInt16(Buffer, 12)
        WindUp = Math.Round(Convert.ToDouble(tempu) / 655.36)

        tempu = BitConverter.ToUInt16(Buffer, 14)
        ManualValue = Math.Round(Convert.ToDouble(tempu) / 655.36)

        ' A clear bit 0 means manual, which mirrors CreateWriteParametersMission2 writing 0 for
        ' ManualState True.
        ManStatus = (Buffer(16) And 1) = 0
        Return True
      End If
    End Function
    ''' <summary>
    ''' Direct is True when bit BitNumber3 is clear. With BitNumber3 = 2 the mask is 4, so a byte of
    ''' 5 gives False. The bit number must stay between 0 and 7 for CByte to hold the mask.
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
    ''' <summary>
    ''' Enable uses the opposite polarity to Direct: a set BitNumber2 bit means enabled.
    ''' </summary>
    Public Function ParseEBuffer(ByVal Buffer() As Byte, ByRef Enable As Boolean) As Boolean
      If Buffer.Length = 1 Then
        If (Buffer(0) And CByte(Math.Pow(2, BitNumber2))) = 0 Then
          Enable = False
        Else
          Enable = True
        End If
      End If
    End Function
    ''' <summary>
    ''' Correct is True when bit BitNumber4 is set. Buffers that are not one byte long leave it
    ''' unchanged.
    ''' </summary>
    Public Function ParseCorrectBuffer(ByVal Buffer() As Byte, ByRef Correct As Boolean) As Boolean
      If Buffer.Length = 1 Then
        If (Buffer(0) And CByte(Math.Pow(2, BitNumber4))) = 0 Then
          Correct = False
        Else
          Correct = True
        End If
      End If
    End Function
    ''' <summary>
    ''' Expects the two bytes from GetInputMission and reads them as a signed word before applying
    ''' Formula.
    ''' </summary>
    Public Overrides Function ParseInputBuffer(ByVal Buffer() As Byte, ByRef Value As Double) As Boolean
      If Buffer.Length = 2 Then
        Value = CalcFormula(BitConverter.ToInt16(Buffer, 0))
        Return True
      End If
    End Function

    ''' <summary>
    ''' A one-byte output runs from 0 to 255, so 128 / 2.55 gives 50.2 and then 50. A two-byte
    ''' output divides by 655.35, so 65535 gives 100. The buffer length comes from the Y2Byte choice
    ''' in GetOutputMission.
    ''' </summary>
    Public Overrides Function ParseOutputBuffer(ByVal Buffer() As Byte, ByRef Value As Double) As Boolean
      If Buffer.Length = 1 Then
        Value = Math.Round(Buffer(0) / 2.55)
      End If
      If Buffer.Length = 2 Then
        Dim tempu As UShort

        tempu = BitConverter.ToUInt16(Buffer, 0)
        Value = Math.Round(Convert.ToDouble(tempu) / 655.35)
      End If
    End Function

    ''' <summary>
    ''' Ti and Td become loop counts, so Ti 100 with a TLoop of 200 gives 500. Percents are
    ''' multiplied by 655.35, so 50 gives 32767.5, which rounds to even as 32768. Any exception
    ''' during conversion, such as a CInt overflow, returns Nothing instead of a mission.
    ''' </summary>
    Public Function CreateWriteParametersMission2(ByVal SetPoint As Double, ByVal BP As Double, ByVal Ti As Double, ByVal Td As Double, ByVal WindUp As Double, ByVal MinOut As Double, ByVal MaxOut As Double, ByVal ManualValue As Double, ByVal ManualState As Boolean, ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As WriteBufferMission
      Dim Buffer(16) As Byte

      Dim tempu As UInt16
      Dim temp, th As Integer
      Dim Source As Source = New Source()
      Dim Ki, Kd, WindUpD, MinOutD, MaxOutD, ManualValueD As Integer
      Dim ManStatus As Byte

      Try
        th = CalcInvFormula(SetPoint)
        temp = CalcInvFormula(BP)

        If TLoop <> 0 Then
          Ki = CInt(Math.Round(Ti / TLoop * 1000))
          Kd = CInt(Math.Round(Td / TLoop * 1000))
        Else
          Ki = 0
          Kd = 0
        End If

        WindUpD = CInt(Math.Round((Math.Round(WindUp * 655.35))))
        MinOutD = CInt(Math.Round((Math.Round(MinOut * 655.35))))
        MaxOutD = CInt(Math.Round((Math.Round(MaxOut * 655.35))))
        ManualValueD = CInt(Math.Round((Math.Round(ManualValue * 655.35))))

        ' Status byte 0 means manual and 1 means automatic.
        If ManualState Then ManStatus = 0 Else ManStatus = 1
      Catch
        Return Nothing
      End Try

      ' Zeroes the terms the loop type does not use: P keeps only the proportional band, PD drops
      ' the integral and wind-up, and PI drops the derivative.
      Select Case Type
        Case PIDTag.PIDType.P
          Ki = 0
          WindUpD = 0
          Kd = 0
        Case PIDTag.PIDType.PD
          Ki = 0
          WindUpD = 0
        Case PIDTag.PIDType.PI
          Kd = 0
      End Select

      ' Only the first two bytes of each Integer are copied, which is the low word on a
      ' little-endian machine. Values outside 16 bits therefore wrap, while negative setpoints
      ' keep their two's-complement form.
      Array.Copy(BitConverter.GetBytes(th), 0, Buffer, 0, 2)
      Array.Copy(BitConverter.GetBytes(temp), 0, Buffer, 2, 2)
      Array.Copy(BitConverter.GetBytes(Ki), 0, Buffer, 4, 2)
      Array.Copy(BitConverter.GetBytes(Kd), 0, Buffer, 6, 2)
      Array.Copy(BitConverter.GetBytes(MinOutD), 0, Buffer, 8, 2)
      Array.Copy(BitConverter.GetBytes(MaxOutD), 0, Buffer, 10, 2)
      Array.Copy(BitConverter.GetBytes(WindUpD), 0, Buffer, 12, 2)
      Array.Copy(BitConverter.GetBytes(ManualValueD), 0, Buffer, 14, 2)
      Buffer(16) = ManStatus

      Source.Channel = Me.Source.Channel
      Source.Header = Me.Source.Header
      Source.FromAddress = Me.ProgramBufferAddress
      Source.ToAddress = Me.ProgramBufferAddress + 16
      ' Writes the same 17-byte range that GetParametersMission reads.
      Dim Mission As New WriteBufferMission(Source, Buffer, OK, TimeOut)
      Mission.Tag = Me

      Return Mission
    End Function

    Public Overrides Function GetInputMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As ReadBufferMission
      Dim Mission As New ReadBufferMission
      ' (2) - 1 is the upper bound, so the buffer holds two bytes for the inclusive range
      ' Buffer1Address to Buffer1Address+1.
      Dim Buffer((2) - 1) As Byte
      Dim Source As Source = New Source()
      Source.Channel = Me.Source.Channel
      Source.Header = Me.Source.Header
      Source.FromAddress = Me.Buffer1Address
      Source.ToAddress = Me.Buffer1Address + 1
      Mission.Source = Source.ToString
      Mission.Buffer = Buffer
      Mission.Ok = OK
      Mission.TimeOut = TimeOut
      Mission.Tag = Me
      Mission.Polling = False
      Return Mission
    End Function

    ''' <summary>
    ''' Y2Byte chooses a one-byte or a two-byte read, which selects the matching branch in
    ''' ParseOutputBuffer.
    ''' </summary>
    Public Overrides Function GetOutputMission(ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As ReadBufferMission
      Dim Mission As New ReadBufferMission
      Dim Buffer() As Byte
      ReDim Buffer(0)

      Dim Source As Source = New Source()
      Source.Channel = Me.Source.Channel
      Source.Header = Me.Source.Header
      Source.FromAddress = Me.Buffer2Address
      If Y2Byte Then
        ReDim Buffer(1)
        Source.ToAddress = Me.Buffer2Address + 1
      Else
        Source.ToAddress = Me.Buffer2Address
      End If
      Mission.Source = Source.ToString
      Mission.Buffer = Buffer
      Mission.Ok = OK
      Mission.TimeOut = TimeOut
      Mission.Tag = Me
      Mission.Polling = False
      Return Mission
    End Function

    '-----------UpdateLinkedUI--------------
    Public Overrides Sub UpdateLinkedUI()
      ' Skips the base update when no system is open.
      If ClientEngine.OpenSystem Is Nothing Then Exit Sub
      MyBase.UpdateLinkedUI()
    End Sub

    ''' <summary>
    ''' Copies channel and header by parsing the tag's Source string, then sizes the range to the
    ''' buffer. A 17-byte buffer covers ProgramBufferAddress to ProgramBufferAddress+16.
    ''' </summary>
    Public Overrides Function GetWriteMission(ByRef Buffer() As Byte, ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As Client.Network.WriteBufferMission
      Dim Source As New Source

      Source = Source.Parse(Me.Source.ToString)
      Source.FromAddress = Me.ProgramBufferAddress
      Source.ToAddress = Me.ProgramBufferAddress + Buffer.Length - 1

      Dim Mission As WriteBufferMission = New WriteBufferMission(Source, Buffer, OK, TimeOut)
      Mission.Tag = Me
      Return Mission

    End Function

    ''' <summary>
    ''' Copies the tag by serializing it to XML and deserializing the result into a new EXPPIDTag,
    ''' so the copy holds whatever survives that round trip.
    ''' </summary>
    Public Overrides Function Clone() As Tag
      Dim Xml As New Xml.XmlDocument
      Dim N As Xml.XmlNode
      Dim N1 As New EXPPIDTag

      N = XmlSystemSerializer.SerializeTag(Xml, Me)
      XmlSystemSerializer.DeserializeEXPPIDTag(N1, N.OuterXml)
      Return N1
    End Function

    '-----------Polling-Mission-------------
    Public Overrides Function CreatePollingMission() As Common.Network.ClientMission
      ' Discards the base mission. Reads 10 bytes from WorkBufferAddress+4 to +13, and sets no Ok
      ' or TimeOut callbacks.
      MyBase.CreatePollingMission()
      Dim Mission As New ReadBufferMission
      Dim Buffer() As Byte
      ReDim Buffer(9)
      Dim Source As Source = New Source()
      Source.Channel = Me.Source.Channel
      Source.Header = Me.Source.Header
      Source.FromAddress = WorkBufferAddress + 4
      Source.ToAddress = Source.FromAddress + 9
      Mission.Source = Source.ToString
      Mission.Buffer = Buffer
      Mission.Tag = Me
      Return Mission
    End Function

    '-----------GetMission-----------------
    Public Overrides Sub GetMission(ByVal Mission As Common.Network.ClientMission)
      ' Matches on the runtime type name, so only missions whose type is named exactly
      ' ReadBufferMission are handled.
      Dim Type As String = TypeName(Mission)
      Dim RB As ReadBufferMission
      If Type = "ReadBufferMission" Then
        RB = CType(Mission, ReadBufferMission)

        TimeResponse = Mission.TimeOfResponse
        TimeStamp = RB.TimeStamp
        If Not RB.Invalid Then
          ' Within the 10 polled bytes, Error is at offset 2, Value at offset 4, and a 24-bit
          ' integral at offsets 6 to 8. ToInt32 reads offsets 6 to 9, and the mask then drops byte
          ' 9.
          Value = CalcFormula(BitConverter.ToInt16(RB.Buffer, 4))
          [Error] = CalcFormula(BitConverter.ToInt16(RB.Buffer, 2))
          Integral = BitConverter.ToInt32(RB.Buffer, 6)
          Integral = Integral And &HFFFFFF
          ' Sign-extends bit 23, so a raw 0xFFFFFE becomes -2.
          If (Integral And &H800000) = &H800000 Then
            Integral = Integral Or &HFF000000
          End If
        End If
        ' Set even for invalid responses, in which case the last good Value, Error and Integral
        ' are kept.
        InvalidSource = RB.Invalid
      End If

    End Sub

    Private Shared ReadOnly sRandom As New Random

    ''' <summary>
    ''' Simulates a reading from 0 to 99, because the upper bound of Next is exclusive.
    ''' </summary>
    Public Overrides Sub RandomUpdate()
      Value = sRandom.Next(0, 100)
      InvalidSource = False
    End Sub

  End Class

End Namespace
