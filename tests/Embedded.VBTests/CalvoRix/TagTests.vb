Imports CalvoRix.Client.SystemStructure

Namespace CalvoRix
    Public Class TagTests
        <Fact>
        Public Sub NumericTagReadsBigAndLittleEndianBuffersWithTheirSign()
            Dim Tag As New NumericTag With {.LH = False, .Signed = True}
            Tag.SourceArray = New Byte() {&H12, &H34}
            Assert.Equal(&H1234L, Tag.BinaryValue)
            Tag.SourceArray = New Byte() {&HFF, &HFE}
            Assert.Equal(-2L, Tag.BinaryValue)
            Tag.LH = True
            Assert.Equal(-257L, Tag.BinaryValue)
        End Sub

        <Fact>
        Public Sub AReportEndsItsReadOnceEveryLineIsAnswered()
            Dim Field As Reflection.FieldInfo = GetType(Global.CalvoRix.Client.ClientEngine).GetField("mMissions", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            Dim Before As Object = Field.GetValue(Nothing)
            Dim Missions As New Global.CalvoRix.Common.Network.Missions
            Field.SetValue(Nothing, Missions)
            Try
                Dim Report As New Global.CalvoRix.Client.Reports.Report
                For Each Name As String In {"Livello", "Pressione"}
                    Report.ReportTags.Add(New Global.CalvoRix.Client.Reports.ReportTag With {.Format = "{0}", .Tag = New NumericTag With {.Name = Name, .Source = New Global.CalvoRix.Common.Network.Source With {.FromAddress = 32, .ToAddress = 33}}})
                Next
                Dim Answered As Integer = 0
                Dim Ends As New List(Of Integer)
                AddHandler Report.EndRead, Sub(r) Ends.Add(Answered)
                Dim Answer As Action = Sub()
                                           Dim m As Global.CalvoRix.Client.Network.ReadBufferMission = Missions.GetAt(0)
                                           m.Buffer = New Byte() {0, 7}
                                           Answered += 1
                                           Report.ReadOk(m)
                                       End Sub
                Dim Reading As New Threading.Thread(Sub() Report.BeginRead(Nothing))
                Reading.Start()
                While Missions.Count = 0
                    Threading.Thread.Sleep(5)
                End While
                ' The first line is answered while the second is not yet asked for.
                Answer()
                Reading.Join()
                Answer()
                Assert.Equal({2}, Ends)
            Finally
                Field.SetValue(Nothing, Before)
            End Try
        End Sub

        <Fact>
        Public Sub PIDTagsOfTypePWriteNoIntegralDerivativeOrWindUpTerms()
            Dim Exp As New EXPPIDTag With {.Type = PIDTag.PIDType.P, .TLoop = 200}
            Dim B() As Byte = Exp.CreateWriteParametersMission2(0, 0, 10, 4, 50, 0, 100, 0, False, Nothing, Nothing).Buffer
            Assert.Equal(New Byte() {0, 0, 0, 0, 0, 0}, New Byte() {B(4), B(5), B(6), B(7), B(12), B(13)})
            Dim Pic As New PICPIDTag With {.Type = PIDTag.PIDType.P, .TLoop = 200, .Source = New Global.CalvoRix.Common.Network.Source}
            B = Pic.CreateWriteParametersMission(0, 0, 10, 4, 50, 0, 100, 2, 0, Nothing, Nothing).Buffer
            Assert.Equal(New Byte() {0, 0, 0, 0}, New Byte() {B(4), B(5), B(6), B(9)})
        End Sub

        <Fact>
        Public Sub AnEXPProgramReadWithFewerSpecialDaysAndPeriodsDropsTheOnesReadBefore()
            Dim Exp As New EXPOnOffProgramTag
            Dim Status(6) As Boolean
            Dim Buffer() As Byte = Exp.ParseProgram(New ArrayList, Status, {New Date(2004, 12, 25), New Date(2004, 1, 1)}, True, False, Nothing, Nothing)
            Dim Days() As Date = {New Date(2004, 1, 6), New Date(2004, 4, 25), New Date(2004, 5, 1), New Date(2004, 6, 2), New Date(2004, 8, 15)}
            Dim Starts() As Date = {New Date(2004, 8, 1)}, Ends() As Date = {New Date(2004, 8, 20)}
            Assert.True(Exp.ParseProgramBuffer(Buffer, New ArrayList, Status, Days, False, False, Starts, Ends))
            Assert.Equal({New Date(2004, 12, 25), New Date(2004, 1, 1)}, Days.Where(Function(d) d <> Date.MinValue))
            Assert.All(Starts.Concat(Ends), Sub(d) Assert.Equal(Date.MinValue, d))
        End Sub

        <Fact>
        Public Sub APICProgramReadWithNoSpecialDaysDropsTheOnesReadBefore()
            Dim Pic As New PICOnOffProgramTag
            Dim Status(6) As Boolean
            Dim Buffer() As Byte = Pic.ParseProgram(New ArrayList, Status, Nothing, True, False, Nothing, Nothing)
            Dim Days() As Date = {New Date(2000, 1, 6), New Date(2000, 12, 25)}
            Assert.True(Pic.ParseProgramBuffer(Buffer, New ArrayList, Status, Days, False, False, Nothing, Nothing))
            Assert.Empty(If(Days, New Date() {}))
        End Sub

        ' The clock writes the year mod 4 above the BCD day and the weekday above the BCD month: 15 March 2025 reads back.
        <Fact>
        Public Sub APICClockReadsBackTheDateItWrites()
            Dim Clock As New PICClockTag
            Dim Read As Global.CalvoRix.Client.Network.ReadBufferMission = Clock.CreatePollingMission()
            Read.Buffer = CType(Clock.GetWriteMission(New Date(2025, 3, 15, 12, 45, 0), Nothing, Nothing), Global.CalvoRix.Client.Network.SpecialMission).BufferToSend
            Read.Invalid = False
            Clock.GetMission(Read)
            Assert.False(Clock.CorruptsData)
            Assert.Equal(New Date(2025, 3, 15, 12, 45, 0), Clock.Value)
            Assert.Equal(DayOfWeek.Saturday, Clock.DayOfWeek)
        End Sub
    End Class
End Namespace
