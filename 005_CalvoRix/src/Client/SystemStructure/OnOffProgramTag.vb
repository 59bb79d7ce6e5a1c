' Models a timer program tag that switches an output on and off in five-minute slots. It converts
' between a device byte image and editable bands, per-day enable flags, an auto/manual state and
' special calendar days. The base class holds the program mode, the output bit index and the live
' on/off value, and maps device day numbers (Monday 0 to Sunday 6) to System.DayOfWeek. In the PIC
' subclass, GetReadMission and GetWriteMission cover ProgramBufferAddress for the mode's buffer
' length, ParseProgramBuffer decodes such an image, and ParseProgram builds one. Polling is
' separate: it reads one byte at Buffer1Address, and GetMission takes the output state from one
' bit of it.
Imports CalvoRix.Common.Network
Imports CalvoRix.Client.Network
Imports CalvoRix.Client.UserInterface
Imports CalvoRix.Lib

Namespace Client.SystemStructure
Public Class OnOffProgramTag
    Inherits SpecialTag

    ''' <summary>
    ''' Each mode selects a buffer layout in the subclass: seven or one day of slots, with or
    ''' without the status bytes and the special-day bitmap.
    ''' </summary>
    Public Enum ProgramMode
        FULL = 0
        DAILYWEEKLY = 1
        DAILY = 2
        DAILYWITHOUTMANUAL = 3
        ' 006's names (HMI export)
        CONTINUOUS = FULL
        NO_SCALED = DAILY
    End Enum

    ''' <summary>
    ''' Decides buffer length, day count and which sections ParseProgramBuffer, ParseProgram and
    ''' GetReadMission handle.
    ''' </summary>
    Public Mode As ProgramMode
    ''' <summary>
    ''' Bit index tested in the single polled byte when GetMission sets Value.
    ''' </summary>
    Public OutputBit As Byte

    Protected mValue As Boolean
    Property Value() As Boolean
        Get
            Return mValue
        End Get
        Set(ByVal Val As Boolean)
            mValue = Val
        End Set
    End Property

    Overridable Function ParseProgramBuffer(ByVal Buffer() As Byte, _
                                            ByRef Bands As ArrayList, _
                                            ByRef Status() As Boolean, _
                                            ByRef SpecialDays() As DateTime, _
                                            ByRef AutoMan As Boolean, _
                                            ByRef Output As Boolean, _
                                            ByRef StartDays() As DateTime, _
                                            ByRef EndDays() As DateTime) As Boolean

    End Function

    Overridable Function ParseProgram(ByVal Bands As ArrayList, _
                                             ByVal Status() As Boolean, _
                                             ByVal SpecialDays() As DateTime, _
                                             ByVal AutoMan As Boolean, _
                                             ByVal Output As Boolean, _
                                             ByRef StartDays() As DateTime, _
                                             ByRef EndDays() As DateTime) As Byte()

    End Function
    ''' <summary>
    ''' Device day 0 to 5 becomes Monday to Saturday, and 6 becomes Sunday; for example, 2 gives 3
    ''' (Wednesday).
    ''' </summary>
    Protected Overridable Function DayToPC(ByVal d As Integer) As Global.System.DayOfWeek
        If d < 6 Then
            d += 1
        Else
            d = 0
        End If

        Return CType(d, Global.System.DayOfWeek)
    End Function
    ''' <summary>
    ''' Inverse of DayToPC: Sunday gives 6, and other days shift down by one, so Wednesday (3) gives
    ''' 2.
    ''' </summary>
    Protected Overridable Function PCToDay(ByVal d As Global.System.DayOfWeek) As Integer
        If d = Global.System.DayOfWeek.Sunday Then
            Return 6
        Else
            Return (d - 1)
        End If
    End Function

    Overridable Function GetWriteMission(ByRef Buffer() As Byte, _
                               ByVal OK As ClientMission.OkCallBack, _
                               ByVal TimeOut As ClientMission.TimeOutCallBack) As WriteBufferMission
    End Function
    Overridable Function GetReadMission(ByVal OK As ClientMission.OkCallBack, _
                                ByVal TimeOut As ClientMission.TimeOutCallBack) As ReadBufferMission
    End Function

    Private Shared ReadOnly sRandom As New Random

    Overrides Sub RandomUpdate()
        ' Next(0, 10) yields 0 to 9, so Value is True for 6 to 9, four times in ten.
        Value = sRandom.Next(0, 10) > 5
        InvalidSource = False
    End Sub


End Class

Public Class PICOnOffProgramTag
    Inherits OnOffProgramTag

    ''' <summary>
    ''' Seven days of 36 bytes take 252 bytes, plus three status bytes gives 255, plus 48
    ''' special-day bytes gives 303; one day plus status gives 39, and one day alone gives 36.
    ''' </summary>
    Enum BufferLength As Integer
        FULL = 303
        DAILYWEEKLY = 255
        DAILY = 39
        DAILYWITHOUTMANUAL = 36
    End Enum

    ''' <summary>
    ''' Set from Mode by both parse methods: 7 for the weekly layouts and 1 for the daily ones.
    ''' </summary>
    Public Days As Integer

    Public Sub New()
        Source = New CalvoRix.Common.Network.Source
    End Sub

    Public Overrides Function ParseProgramBuffer(ByVal Buffer() As Byte, _
                                            ByRef Bands As ArrayList, _
                                            ByRef Status() As Boolean, _
                                            ByRef SpecialDays() As DateTime, _
                                            ByRef AutoMan As Boolean, _
                                            ByRef Output As Boolean, _
                                            ByRef StartDays() As DateTime, _
                                            ByRef EndDays() As DateTime) As Boolean
        Dim HasManualMode, HasStatus, HasSpecialDays As Boolean
        ' Special-day bitmap starts at byte 255; the byte at ManualModeAddress is compared as a
        ' checksum, not as a mode flag.
        Dim ManualModeSumAddress As Integer = 255
        Dim StatusSumAddress As Integer = 252
        Dim StatusAddress As Integer = 253
        Dim ManualModeAddress As Integer = 254
        Dim Position, DayOffset, Count As Integer
        Dim b As Integer
        Try
            Select Case Mode
                Case ProgramMode.FULL
                    ' ReDim Preserve zero-pads a short buffer or truncates a long one to the
                    ' layout size, so later indexing stays in range; only this method's local
                    ' reference changes.
                    ReDim Preserve Buffer(302)
                    StatusSumAddress = 252
                    StatusAddress = 253
                    ManualModeAddress = 254
                    HasManualMode = True
                    HasStatus = True
                    Days = 7
                    HasSpecialDays = True
                Case ProgramMode.DAILYWEEKLY
                    ReDim Preserve Buffer(254)
                    StatusSumAddress = 252
                    StatusAddress = 253
                    ManualModeAddress = 254
                    HasManualMode = True
                    HasStatus = True
                    Days = 7
                    HasSpecialDays = False
                Case ProgramMode.DAILY
                    ReDim Preserve Buffer(38)
                    StatusSumAddress = 36
                    StatusAddress = 37
                    ManualModeAddress = 38
                    HasManualMode = True
                    HasStatus = True
                    Days = 1
                    HasSpecialDays = False
                Case ProgramMode.DAILYWITHOUTMANUAL
                    ReDim Preserve Buffer(35)
                    StatusSumAddress = 36
                    StatusAddress = 37
                    ManualModeAddress = 38
                    HasStatus = False
                    HasManualMode = False
                    Days = 1
                    HasSpecialDays = False
            End Select
            Dim b1 As Boolean
            Dim PositionModulo, PositionSum As Integer
            Dim val As Short
            Dim bubble As Boolean = False
            Dim c0, c1, c2 As Integer
            Dim bl As Byte
            Dim sp As Integer
            Dim b0 As Boolean
            Dim t As Band = Nothing
            Dim day As Integer

            ' Bands must already exist; a Nothing list throws and the method returns False.
            Bands.Clear()
            If HasStatus Then
                ' The checksum is the low byte of StatusSum plus Status; for example, 250 + 10 =
                ' 260 gives bytes 4 and 1, so 4 must be stored.
                val = CShort(CInt(Buffer(StatusSumAddress)) + Buffer(StatusAddress))
                Dim hbz As Byte()
                hbz = BitConverter.GetBytes(val)
                If hbz(0) <> Buffer(ManualModeAddress) Then
                    Return False
                End If
            End If


            ' Each day is 36 bytes, or 288 bits, one per five-minute slot, read least significant
            ' bit first; slot n starts at n*5 minutes.
            For day = 0 To Days - 1
                DayOffset = day * 36
                c2 = 0
                c1 = 0
                c0 = 0
                bubble = False
                b = 0
                Do ' byte
                    bl = 0
                    Do ' bit
                        b1 = CBool((Buffer(b + DayOffset)) And ((2 ^ bl)))
                        ' Rising edge: c1 counts runs within this day, and the n-th run of every
                        ' day goes into the n-th Band, so the band count equals the largest run
                        ' count on any day.
                        If Not bubble And b1 Then
                            c1 += 1
                            If c1 > Bands.Count Then
                                t = New Band
                                Bands.Add(t)
                            Else
                                t = Bands(c1 - 1)
                            End If
                            t.StartTime(day).Hours = c0
                            t.StartTime(day).Minutes = c2
                            bubble = True
                        End If
                        ' The stop time is the start of the first clear slot; for example, bits 96
                        ' to 107 set gives 8:00 to 9:00.
                        If bubble And Not b1 Then
                            bubble = False
                            t.StopTime(day).Hours = c0
                            t.StopTime(day).Minutes = c2
                        End If
                        c2 += 5
                        If c2 = 60 Then
                            c0 += 1
                            c2 = 0
                        End If

                        bl += 1
                    Loop While bl <= 7
                    b += 1
                Loop While b <= 35
                ' A run still on at the last slot is closed as 23:59, which CalcStopPosition maps
                ' back to the final slot.
                If bubble Then
                    bubble = False
                    t.StopTime(day).Hours = 23
                    t.StopTime(day).Minutes = 59
                End If


            Next day

            If HasManualMode Then
                ' Bit 0 of the status byte is the auto flag and bit 1 is the manual output state.
                If (Buffer(StatusAddress) And (2 ^ 0)) = (2 ^ 0) Then
                    AutoMan = True
                Else
                    AutoMan = False
                End If
                If (Buffer(StatusAddress) And (2 ^ 1)) = (2 ^ 1) Then
                    Output = True
                Else
                    Output = False
                End If

                For day = 0 To Days - 1
                    ' Day flags sit in bits 1 to 7 of StatusSum, and bit 0 is not read; Status
                    ' needs at least Days elements.
                    If (Buffer(StatusSumAddress) And CByte(2 ^ (day + 1))) = (2 ^ (day + 1)) Then
                        Status(day) = True
                    Else
                        Status(day) = False
                    End If
                Next
            End If


            Count = 0
            If HasSpecialDays Then
                ' Reset first; it stays Nothing when no special-day bit is set.
                SpecialDays = Nothing

                For j = 0 To 11
                    Position = j + 1
                    For k = 0 To 30
                        sp = k + 1
                        PositionSum = k \ 8
                        PositionModulo = k Mod 8
                        ' Each month takes 4 bytes (32 bits), and days 1 to 31 use bits 0 to 30;
                        ' for example, March 10 (j=2, k=9) is byte 255+8+1=264, bit 1.
                        b0 = (Buffer(ManualModeSumAddress + j * 4 + PositionSum) And CByte(2 ^ PositionModulo)) = (2 ^ PositionModulo)
                        If (b0) Then
                            Try

                                ' Year 2000 is a leap year, so February 29 is accepted, while
                                ' impossible dates such as April 31 throw and are skipped by the
                                ' inner Catch.
                                Dim m As New DateTime(2000, Position, sp) 'sp   eq   day+1
                                ReDim Preserve SpecialDays(Count)
                                SpecialDays(Count) = m
                                Count += 1
                            Catch ex As Exception
                            End Try
                        End If

                    Next
                Next

            End If

            ' This layout has no status bytes, so the program always reads as automatic.
            If Mode = ProgramMode.DAILYWITHOUTMANUAL Then
                AutoMan = True
            End If
            Return True
        Catch ex As Exception
            ' Any failure returns False, and the ByRef outputs may already be partly filled.
            Return False
        End Try
    End Function

    Public Overrides Function ParseProgram(ByVal Bands As ArrayList, _
                                             ByVal Status() As Boolean, _
                                             ByVal SpecialDays() As DateTime, _
                                             ByVal AutoMan As Boolean, _
                                             ByVal Output As Boolean, _
                                             ByRef StartDays() As DateTime, _
                                             ByRef EndDays() As DateTime) As Byte()
        Dim ManualModeByteNumber As Integer = 255
        Dim StatusSumByteNumber As Integer = 252
        Dim StatusByteNumber As Integer = 253
        Dim ManualModeBitNumber As Integer = 254
        Dim HasStatus, HasSpecialDays As Boolean
        Dim b As Band
        Dim c As Byte()

        Select Case Mode
            Case ProgramMode.FULL
                ' Each array starts zeroed, and all sections are then set by OR into it.
                ReDim c(CInt(BufferLength.FULL) - 1)
                StatusSumByteNumber = 252
                StatusByteNumber = 253
                ManualModeBitNumber = 254
                Days = 7
                HasStatus = True
                HasSpecialDays = True
            Case ProgramMode.DAILYWEEKLY
                ReDim c(CInt(BufferLength.DAILYWEEKLY) - 1)
                StatusSumByteNumber = 252
                StatusByteNumber = 253
                ManualModeBitNumber = 254
                Days = 7
                HasStatus = True
                HasSpecialDays = False
            Case ProgramMode.DAILY
                ReDim c(CInt(BufferLength.DAILY) - 1)
                StatusSumByteNumber = 36
                StatusByteNumber = 37
                ManualModeBitNumber = 38
                Days = 1
                HasStatus = True
                HasSpecialDays = False
            ' The default byte numbers remain but are never used, because HasStatus and
            ' HasSpecialDays are False here.
            Case ProgramMode.DAILYWITHOUTMANUAL
                ReDim c(CInt(BufferLength.DAILYWITHOUTMANUAL) - 1)
                HasStatus = False
                Days = 1
                HasSpecialDays = False
        End Select

        If HasStatus Then

            ' In manual mode, Output goes to bit 1; in automatic mode, only bit 0 is set and
            ' Output is not stored.
            If AutoMan = False Then
                c(StatusByteNumber) = 0
                If Output = True Then
                    c(StatusByteNumber) = c(StatusByteNumber) Or (2 ^ 1)
                End If
            Else
                c(StatusByteNumber) = c(StatusByteNumber) Or (2 ^ 0)
            End If

            c(StatusSumByteNumber) = 0
            For i = 0 To Days - 1
                If Status(i) = True Then
                    c(StatusSumByteNumber) = c(StatusSumByteNumber) Or (2 ^ (i + 1))
                End If
            Next

            Dim v As Short
            ' Same low-byte sum that ParseProgramBuffer checks, so an image built here passes its
            ' own parser.
            v = CShort(CInt(c(StatusSumByteNumber)) + c(StatusByteNumber))

            Dim vb As Byte()
            vb = BitConverter.GetBytes(v)

            c(ManualModeBitNumber) = vb(0)

        End If

        For Each b In Bands
            For i = 0 To Days - 1

                Dim ab As Integer = i * 36
                ' A band whose start and stop are both 00:00 on a day is treated as absent on that
                ' day.
                If b.StartTime(i).Hours = 0 And b.StartTime(i).Minutes = 0 And _
                b.StopTime(i).Hours = 0 And b.StopTime(i).Minutes = 0 Then
                    Continue For
                End If

                Dim start_len, end_len, start_pos, end_pos As Integer
                Dim t As OnOffTime

                t = b.StartTime(i)
                CalcStartPosition(t, start_len, start_pos)

                t = b.StopTime(i)
                CalcStopPosition(t, end_len, end_pos)
                ' Marks slots from start to stop, exclusive; for example, 8:00 to 9:00 gives byte
                ' 12 bits 0 to 7 and byte 13 bits 0 to 3. Bits are ORed, so overlapping bands
                ' merge, and a stop byte before the start byte marks nothing.
                For k = start_len To end_len
                    If Not start_len = end_len Then
                        If k = start_len Then
                            For j = start_pos To 7
                                c(ab + start_len) = CByte(c(ab + start_len) Or (2 ^ j))
                            Next

                        ElseIf Not k = end_len Then
                            c(ab + k) = 255
                        Else
                            For j = 0 To end_pos
                                c(ab + end_len) = CByte(c(ab + end_len) Or (2 ^ j))
                            Next
                        End If
                    Else
                        For j = start_pos To end_pos
                            c(ab + start_len) = CByte(c(ab + start_len) Or (2 ^ j))
                        Next
                    End If

                Next
            Next
        Next
        Dim tt As DateTime
        Dim Len, Positi As Integer
        If HasSpecialDays Then

            If Not SpecialDays Is Nothing Then
                For Each tt In SpecialDays
                    ' Mirrors the decoder's layout: the month picks a 4-byte group and the day
                    ' picks a bit, with the year ignored; December 31 is byte 255+44+3=302, bit 6.
                    Len = ManualModeByteNumber + ((tt.Month - 1) * 4 + (tt.Day - 1) \ 8)
                    Positi = (tt.Day - 1) Mod 8
                    c(Len) = CByte(c(Len) Or (2 ^ Positi))
                Next
            End If
        End If
        Return c
    End Function

    ''' <summary>
    ''' Rounds down to a five-minute slot, then splits it into byte and bit; for example, 8:03 gives
    ''' 480 minutes, slot 96, byte 12, bit 0.
    ''' </summary>
    Private Sub CalcStartPosition(ByVal t As OnOffTime, ByRef ByteNumber As Integer, ByRef BitNumber As Integer)
        Dim tt As Integer
        tt = t.Hours * 60 + t.Minutes
        tt = tt - tt Mod 5
        If tt = 0 Then
            ByteNumber = 0
            BitNumber = 0
            Exit Sub
        End If
        BitNumber = tt \ 5
        ByteNumber = (BitNumber - BitNumber Mod 8) \ 8
        BitNumber = BitNumber Mod 8
    End Sub

    ''' <summary>
    ''' The stop is exclusive, so the last marked slot is the one before it; for example, 9:00 gives
    ''' 540 minutes, slot 107, byte 13, bit 3, while 00:00 gives byte 0, bit 0.
    ''' </summary>
    Private Sub CalcStopPosition(ByVal t As OnOffTime, ByRef ByteNumber As Integer, ByRef BitNumber As Integer)
        Dim tt As Integer
        tt = t.Hours * 60 + t.Minutes

        tt = tt - tt Mod 5
        If tt = 0 Then
            ByteNumber = 0
            BitNumber = 0
            Exit Sub
        End If

        BitNumber = (tt - 5) \ 5
        ByteNumber = (BitNumber - BitNumber Mod 8) \ 8
        BitNumber = BitNumber Mod 8

        ' 23:59 rounds to 1435 minutes, slot 286 (byte 35, bit 6), and forcing bit 7 also covers
        ' slot 287, the end of the day, matching the decoder.
        If t.Hours = 23 And t.Minutes = 59 Then BitNumber = 7
    End Sub
    Public Overrides Sub UpdateLinkedUI()
        ' UI refresh is skipped while no system is open.
        If ClientEngine.OpenSystem Is Nothing Then Exit Sub
        MyBase.UpdateLinkedUI()
    End Sub

    Public Overrides Function GetWriteMission(ByRef Buffer() As Byte, _
                               ByVal OK As ClientMission.OkCallBack, _
                               ByVal TimeOut As ClientMission.TimeOutCallBack) As WriteBufferMission
        Dim s As Source = New Source

        ' Uses a Source parsed from the tag's own Source string, then replaces its address range
        ' with the buffer span; for example, 303 bytes covers ProgramBufferAddress to
        ' ProgramBufferAddress+302.
        s = CalvoRix.Common.Network.Source.Parse(Source.ToString)
        s.FromAddress = ProgramBufferAddress
        s.ToAddress = ProgramBufferAddress + Buffer.Length - 1

        Dim wmi As New WriteBufferMission(s, Buffer, OK, TimeOut)
        wmi.Tag = Me
        Return wmi
    End Function

    Public Overrides Function GetReadMission(ByVal OK As ClientMission.OkCallBack, _
                                      ByVal TimeOut As ClientMission.TimeOutCallBack) As ReadBufferMission
        Dim BufferLen As Long
        ' The lengths equal the BufferLength values that ParseProgram allocates.
        Select Case Mode
            Case ProgramMode.FULL
                BufferLen = 303
            Case ProgramMode.DAILYWEEKLY
                BufferLen = 255
            Case ProgramMode.DAILY
                BufferLen = 39
            Case ProgramMode.DAILYWITHOUTMANUAL
                BufferLen = 36
        End Select

        Dim s As Source = New Source
        s = CalvoRix.Common.Network.Source.Parse(Me.Source.ToString)

        s.FromAddress = Me.ProgramBufferAddress
        s.ToAddress = Me.ProgramBufferAddress + BufferLen - 1

        Dim m As New ReadBufferMission(s, OK, TimeOut)
        m.Tag = Me
        Return m
    End Function
    Public Overrides Function Clone() As Tag
        ' Clones by serializing this tag to XML and deserializing into a new instance, so the copy
        ' holds whatever that round trip carries.
        Dim d As New Global.System.Xml.XmlDocument
        Dim n As Global.System.Xml.XmlNode
        Dim ncl As New CalvoRix.Client.SystemStructure.PICOnOffProgramTag
        n = Client.Serializer.XmlSystemSerializer.SerializeTag(d, Me)

        Client.Serializer.XmlSystemSerializer.DeserializePICOnOffProgramTag(ncl, n.OuterXml)

        Return ncl
    End Function
    Public Overrides Function CreatePollingMission() As ClientMission
        ' The base result is discarded; the mission returned is a one-byte read.
        MyBase.CreatePollingMission()
        Dim m As New ReadBufferMission
        Dim b() As Byte
        ReDim b(0)

        Dim s As New Source
        s.Channel = Source.Channel
        s.Header = Source.Header
        ' Polling reads a single byte, keeping the tag's channel and header.
        s.FromAddress = Buffer1Address
        s.ToAddress = Buffer1Address

        m.Source = s.ToString
        m.Buffer = b
        m.Tag = Me
        Return m

    End Function

    Public Overrides Sub GetMission(ByVal Mission As ClientMission)
        Dim mName As String
        Dim bm As ReadBufferMission
        ' Only ReadBufferMission results are handled, and other mission types leave the tag
        ' unchanged.
        mName = TypeName(Mission)

        Select Case mName
            Case "ReadBufferMission"
                bm = Mission
                TimeResponse = Mission.TimeOfResponse

                TimeStamp = bm.TimeStamp
                If Not bm.Invalid Then
                    ' For example, with OutputBit 3, byte 0x08 gives True; an invalid read keeps
                    ' the previous Value but marks the source invalid.
                    Value = (bm.Buffer(0) And CByte(2 ^ OutputBit)) <> 0
                End If
                InvalidSource = bm.Invalid

        End Select
    End Sub

End Class
End Namespace
