' Converts a weekly or daily on/off schedule between Band objects and a fixed byte layout held in
' a remote program buffer, and builds the network missions that read, write and poll that buffer.
' ParseProgramBuffer decodes a buffer fetched by GetReadMission into bands, day status bits,
' special days and date periods. ParseProgram encodes the same data into a new array for
' GetWriteMission. The inherited Mode picks the layout, and both parse methods set the shared Days
' field from it, so Mode must be set before either runs. GetMission takes the one-byte read built
' by CreatePollingMission and stores the output bit in Value.
Imports CalvoRix.Lib
Imports CalvoRix.Client.Network

Namespace Client.SystemStructure
    Public Class EXPOnOffProgramTag
        Inherits OnOffProgramTag

        ''' <summary>
        ''' Number of 32-byte day sections in the layout. Each parse method sets it to 7 for FULL or
        ''' 1 for DAILY, and both loop over it.
        ''' </summary>
        Public Days As Integer

        ''' <summary>
        ''' Used as the upper bound in ReDim, so FULL arrays have 293 elements and DAILY arrays 33,
        ''' but used as a byte count in GetReadMission. FULL layout: days at 0, 32, ..., 192, the
        ''' day-status byte at 224, special-day pairs from 225 and date periods from 273.
        ''' </summary>
        Public Enum BufferLength
            FULL = 292 'Exp Big
            DAILY = 32 'Exp
        End Enum

        ''' <summary>
        ''' Fills the ByRef outputs from Buffer and returns True. It returns False on any exception,
        ''' such as an impossible date or a Status array with fewer than seven elements, and outputs
        ''' written before the failure stay as they are. Bands is cleared and rebuilt, Status must
        ''' already be sized by the caller, and SpecialDays, StartDays and EndDays are reallocated
        ''' in FULL mode.
        ''' </summary>
        Public Overrides Function ParseProgramBuffer(ByVal Buffer() As Byte, ByRef Bands As Global.System.Collections.ArrayList, ByRef Status() As Boolean, ByRef SpecialDays() As Date, ByRef AutoMan As Boolean, ByRef Output As Boolean, ByRef StartDays() As Date, ByRef EndDays() As Date) As Boolean
            Dim buf_index As Integer
            Dim band As Band
            Dim res As Boolean

            Dim daymask As Integer = 255
            Dim SpecialDaysPrgStart As Integer = 252 ' 11111100

            Dim i As Integer

            Try

                Select Case Mode
                    Case ProgramMode.FULL
                        ' ReDim Preserve gives Buffer a new array of 293 elements, padding a short
                        ' read with zeros or dropping extra bytes, so the fixed offsets below stay
                        ' inside it; the caller's array is not resized.
                        ReDim Preserve Buffer(BufferLength.FULL)
                        SpecialDaysPrgStart = 224 '224
                        Days = 7
                    Case ProgramMode.DAILY
                        ReDim Preserve Buffer(BufferLength.DAILY)
                        ' DAILY has no status, special-day or period bytes, so the FULL-only block
                        ' below is skipped.
                        SpecialDaysPrgStart = 0
                        Days = 1
                End Select

                Dim count As Integer
                Dim band_index As Integer
                Dim myBand As Band
                Dim b As Integer

                Dim cycle_reset As Boolean = False

                Bands.Clear()

                count = 0
                band_index = 0
                ' buf_index starts at 0. Each day is a 32-byte section of up to eight bands, each
                ' four bytes: start minutes, start hours, stop minutes, stop hours.
                For b = 0 To Days - 1

                    ' A day ends at a 255 byte or after 32 bytes, whichever comes first. Example:
                    ' bytes 0, 8, 30, 12, 255 give one band from 08:00 to 12:30 and stop at index
                    ' 4.
                    Do Until Buffer(buf_index) = 255 Or count >= 32
                        band_index = band_index + 1

                        ' band_index restarts at 1 each day, so a day's n-th band goes into the
                        ' n-th Band in the list. A Band is created only when a day has more bands
                        ' than any earlier day, and its earlier days keep whatever values the Band
                        ' was created with.
                        If band_index > Bands.Count Then
                            myBand = New Band
                            Bands.Add(myBand)
                        End If

                        band = CType(Bands(band_index - 1), Band)

                        band.StartTime(b).Minutes = Buffer(buf_index)
                        buf_index = buf_index + 1
                        band.StartTime(b).Hours = Buffer(buf_index)
                        buf_index = buf_index + 1

                        band.StopTime(b).Minutes = Buffer(buf_index)
                        buf_index = buf_index + 1
                        band.StopTime(b).Hours = Buffer(buf_index)
                        buf_index = buf_index + 1

                        count = count + 4
                    Loop

                    ' Jumps to the next section start wherever the terminator was: after day 0
                    ' stops at index 4, day 1 still starts at 32.
                    buf_index = (b + 1) * 32
                    band_index = 0
                    count = 0
                Next

                If Mode = ProgramMode.FULL Then

                    Dim mask As Byte = 1

                    For b = 0 To Days - 1
                        ' Bit b of the status byte is day b's status. A status byte of 5 (binary
                        ' 101) sets Status(0) and Status(2).
                        Status(b) = (Buffer(SpecialDaysPrgStart) And mask) = mask
                        mask = mask * 2
                    Next

                    buf_index = SpecialDaysPrgStart + 1


                    ' Slots after the terminator are DateTime.MinValue.
                    ReDim SpecialDays(14)

                    Dim myDay, myMonth As Integer
                    Dim myStart, myEnd As DateTime

                    ' Reads up to 15 day-month pairs from 225 to 254 and stops at a 255 day byte.
                    For i = 0 To 14
                        If Buffer(buf_index) = 255 Then
                            Exit For
                        End If
                        myDay = Buffer(buf_index) : buf_index = buf_index + 1
                        myMonth = Buffer(buf_index) : buf_index = buf_index + 1
                        ' The year is fixed at 2004, a leap year, so 29 February is accepted. An
                        ' invalid day or month throws, and the method returns False.
                        myStart = New DateTime(2004, myMonth, myDay)
                        SpecialDays(i) = myStart
                    Next


                    ReDim StartDays(2)
                    ReDim EndDays(2)

                    ' Reads up to three periods of four bytes (start day, start month, end day,
                    ' end month) from 273 to 284 and stops at a 255 start-day byte.
                    buf_index = 273

                    For i = 0 To 2
                        If Buffer(buf_index) = 255 Then
                            Exit For
                        End If

                        myDay = Buffer(buf_index)
                        buf_index = buf_index + 1
                        myMonth = Buffer(buf_index)
                        buf_index = buf_index + 1
                        myStart = New DateTime(2004, myMonth, myDay)

                        myDay = Buffer(buf_index)
                        buf_index = buf_index + 1
                        myMonth = Buffer(buf_index)
                        buf_index = buf_index + 1

                        StartDays(i) = myStart
                        myEnd = New DateTime(2004, myMonth, myDay)
                        EndDays(i) = myEnd
                    Next

                End If

                res = True

            Catch
                res = False
            End Try

            Return res
        End Function

        ''' <summary>
        ''' Builds a new zero-filled array in the layout ParseProgramBuffer reads. There is no Try
        ''' block here, so an index past a section or a value CByte can't convert raises to the
        ''' caller.
        ''' </summary>
        Public Overrides Function ParseProgram(ByVal Bands As Global.System.Collections.ArrayList, ByVal Status() As Boolean, ByVal SpecialDays() As Date, ByVal AutoMan As Boolean, ByVal Output As Boolean, ByRef StartDays() As Date, ByRef EndDays() As Date) As Byte()
            Dim res As Boolean
            Dim band As Band
            Dim buffer() As Byte

            Dim buf_index, day As Integer

            Dim daymask As Integer = 255
            Dim SpecialDaysPrgStart As Integer = 252 ' 11111100

            Dim i As Int32
            Dim myTime As OnOffTime

            buffer = Nothing

            Select Case Mode
                Case ProgramMode.FULL
                    ReDim buffer(BufferLength.FULL)
                    SpecialDaysPrgStart = 224 '224
                    Days = 7
                    res = True
                Case ProgramMode.DAILY
                    ReDim buffer(BufferLength.DAILY)
                    Days = 1
                    res = True
            End Select


            ' Each day's bands are written from day*32 in list order, followed by a 255.
            For day = 0 To Days - 1

                buf_index = day * 32

                For Each band In Bands

                    ' A band whose start and stop are both 00:00 for this day is written as a
                    ' single 255, the same byte at which the parser ends a day, and takes one byte
                    ' instead of four.
                    If band.StartTime(day).Hours = 0 And band.StartTime(day).Minutes = 0 _
                    And band.StopTime(day).Hours = 0 And band.StopTime(day).Minutes = 0 _
                    Then
                        buffer(buf_index) = &HFF
                        buf_index = buf_index + 1
                    Else
                        myTime = band.StartTime(day)
                        buffer(buf_index) = CType(myTime.Minutes, Byte)
                        buf_index = buf_index + 1
                        buffer(buf_index) = CType(myTime.Hours, Byte)
                        buf_index = buf_index + 1
                        myTime = band.StopTime(day)
                        buffer(buf_index) = CByte(myTime.Minutes)
                        buf_index = buf_index + 1
                        buffer(buf_index) = CByte(myTime.Hours)
                        buf_index = buf_index + 1
                    End If

                Next

                ' With eight four-byte bands the terminator lands on the next section's first
                ' byte, which the next day then overwrites. For day 6 that byte is 224, which the
                ' status byte below overwrites.
                buffer(buf_index) = 255

            Next

            If Mode = ProgramMode.FULL Then
                Dim mask As Byte = 1

                ' Status(0) sets bit 0, Status(1) sets bit 1, and so on. For example, Status =
                ' {True, False, True} gives 5.
                buf_index = 224
                buffer(buf_index) = 0

                'set day status
                For day = 0 To Status.Length - 1
                    If Status(day) Then buffer(buf_index) = buffer(buf_index) Or mask
                    mask = mask * 2
                Next

                buf_index = 225

                If Not SpecialDays Is Nothing Then
                    'set Days calendar

                    Dim myDay As DateTime
                    ' Entries equal to DateTime.MinValue are skipped, matching the empty slots the
                    ' parser leaves. Only day and month are stored; the year is dropped.
                    For Each myDay In SpecialDays

                        If myDay = DateTime.MinValue Then
                            Continue For
                        End If

                        buffer(buf_index) = CByte(myDay.Day)
                        buf_index = buf_index + 1
                        buffer(buf_index) = CByte(myDay.Month)
                        buf_index = buf_index + 1
                    Next

                    buffer(buf_index) = &HFF
                Else
                    buffer(buf_index) = &HFF
                End If

                buf_index = 273
                ' A period is written only when both its start and end are set. EndDays is indexed
                ' by StartDays' positions, so it needs at least as many elements.
                If Not StartDays Is Nothing And Not EndDays Is Nothing Then
                    For i = 0 To StartDays.Length - 1
                        If StartDays(i) = DateTime.MinValue Or EndDays(i) = DateTime.MinValue Then Continue For

                        buffer(buf_index) = CByte(StartDays(i).Day)
                        buf_index += 1
                        buffer(buf_index) = CByte(StartDays(i).Month)
                        buf_index += 1
                        buffer(buf_index) = CByte(EndDays(i).Day)
                        buf_index += 1
                        buffer(buf_index) = CByte(EndDays(i).Month)
                        buf_index += 1

                    Next
                    buffer(buf_index) = &HFF
                Else
                    buffer(buf_index) = &HFF
                End If

            End If

            Return buffer

        End Function

        ''' <summary>
        ''' Maps a time to a five-minute slot in a 288-slot day, eight slots per byte, rounding
        ''' down. 10:07 gives minute 605, slot 121, byte 15, bit 1.
        ''' </summary>
        Private Sub CalcStartPosition(ByVal t As CalvoRix.Lib.OnOffTime, ByRef ByteNumber As Integer, ByRef BitNumber As Integer)

            Dim pos As Integer
            pos = t.Hours * 60 + t.Minutes
            pos = pos - (pos Mod 5)

            If pos = 0 Then
                ByteNumber = 0 : BitNumber = 0
            Else
                BitNumber = pos \ 5
                ByteNumber = CInt((BitNumber - (BitNumber Mod 8)) / 8)
                BitNumber = BitNumber Mod 8
            End If

        End Sub

        ''' <summary>
        ''' Returns the slot that ends at the time. 10:07 gives minute 605, slot (605-5)\5 = 120,
        ''' byte 15, bit 0, and midnight gives byte 0, bit 0 instead of slot -1. 23:59 rounds to
        ''' slot 286 (byte 35, bit 6), and the last step sets bit 7, the day's final slot 287.
        ''' </summary>
        Private Sub CalcStopPosition(ByVal t As CalvoRix.Lib.OnOffTime, ByRef ByteNumber As Integer, ByRef BitNumber As Integer)

            Dim pos As Integer
            pos = t.Hours * 60 + t.Minutes
            pos = pos - (pos Mod 5)

            If pos = 0 Then
                ByteNumber = 0 : BitNumber = 0
            Else
                BitNumber = (pos - 5) \ 5
                ByteNumber = CInt((BitNumber - (BitNumber Mod 8)) / 8)
                BitNumber = BitNumber Mod 8
            End If

            'Exception for last slot
            If t.Hours = 23 And t.Minutes = 59 Then BitNumber = 7

        End Sub

        Public Overrides Sub UpdateLinkedUI()
            ' Without an open system the base update is skipped entirely.
            If ClientEngine.OpenSystem Is Nothing Then Exit Sub
            MyBase.UpdateLinkedUI()

        End Sub

        ''' <summary>
        ''' Builds a write of Buffer to consecutive addresses from ProgramBufferAddress. A 293-byte
        ''' FULL buffer covers ProgramBufferAddress to ProgramBufferAddress+292.
        ''' </summary>
        Public Overrides Function GetWriteMission(ByRef Buffer() As Byte, ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As WriteBufferMission
            Dim mySource As New Common.Network.Source
            Dim m As WriteBufferMission

            ' The mission's Source starts from this tag's Source, passed through its string form;
            ' only the address range is then set.
            mySource = Common.Network.Source.Parse(Source.ToString)
            mySource.FromAddress = ProgramBufferAddress
            mySource.ToAddress = ProgramBufferAddress + Buffer.Length - 1

            m = New WriteBufferMission(mySource, Buffer, OK, TimeOut)
            m.Tag = Me

            Return m

        End Function

        ''' <summary>
        ''' Reads BufferLength bytes from ProgramBufferAddress: 292 for FULL and 32 for DAILY, one
        ''' fewer than the arrays ParseProgram builds. ParseProgramBuffer pads the result back to
        ''' 293 or 33 elements.
        ''' </summary>
        Public Overrides Function GetReadMission(ByVal OK As Common.Network.ClientMission.OkCallBack, ByVal TimeOut As Common.Network.ClientMission.TimeOutCallBack) As ReadBufferMission
            Dim mySource As New Common.Network.Source

            Dim l As Int64
            Dim m As ReadBufferMission

            Select Case Mode
                Case ProgramMode.FULL
                    l = BufferLength.FULL
                Case ProgramMode.DAILY
                    l = BufferLength.DAILY
            End Select

            mySource = Common.Network.Source.Parse(Source.ToString)
            mySource.FromAddress = ProgramBufferAddress
            mySource.ToAddress = ProgramBufferAddress + l - 1
            m = New ReadBufferMission(mySource, OK, TimeOut)
            m.Tag = Me

            Return m

        End Function

        ''' <summary>
        ''' Copies the tag by serializing it to XML and deserializing into a new instance, so the
        ''' clone holds exactly what the serializer writes and reads.
        ''' </summary>
        Public Overrides Function Clone() As Tag
            Dim xmlDoc As New Global.System.Xml.XmlDocument
            Dim o As New EXPOnOffProgramTag
            Dim xmlNode As Global.System.Xml.XmlNode

            xmlNode = Serializer.XmlSystemSerializer.SerializeTag(xmlDoc, Me)

            Serializer.XmlSystemSerializer.DeserializeEXPOnOffProgramTag(o, xmlNode.OuterXml)

            Return o
        End Function


        Public Overrides Function CreatePollingMission() As CalvoRix.Common.Network.ClientMission
            ' The base mission is created and discarded. The returned mission reads the single
            ' byte at Buffer1Address into a one-element buffer, on this tag's channel and header.
            MyBase.CreatePollingMission()

            Dim m As New ReadBufferMission
            Dim mySource As Common.Network.Source

            Dim buffer(0) As Byte
            mySource = New Common.Network.Source

            mySource.Channel = Source.Channel
            mySource.Header = Source.Header
            mySource.FromAddress = Buffer1Address
            mySource.ToAddress = Buffer1Address

            m.Source = mySource.ToString()
            m.Buffer = buffer
            m.Tag = Me

            Return m

        End Function

        Public Overrides Sub GetMission(ByVal Mission As Common.Network.ClientMission)
            ' Missions are matched by type name, so any other mission type leaves the tag
            ' unchanged.
            Select Case TypeName(Mission)
                Case "ReadBufferMission"
                    Dim myMission As ReadBufferMission
                    myMission = CType(Mission, ReadBufferMission)

                    ' Response time and timestamp are updated even when the read is invalid.
                    Me.TimeResponse = Mission.TimeOfResponse
                    Me.TimeStamp = myMission.TimeStamp

                    If Not myMission.Invalid Then
                        ' Value becomes the masked bit's weight, not 1. With OutputBit 3 and byte
                        ' 0 equal to 12, the result is 8. On an invalid read the previous Value
                        ' stays and only InvalidSource changes.
                        Me.Value = myMission.Buffer(0) And CByte(2 ^ OutputBit)
                    End If

                    Me.InvalidSource = myMission.Invalid
            End Select

        End Sub


        Public Sub New()
            MyBase.New()
            ' A new tag starts with an empty Source, which the mission builders read from.
            Me.Source = New CalvoRix.Common.Network.Source()
        End Sub

    End Class

End Namespace
