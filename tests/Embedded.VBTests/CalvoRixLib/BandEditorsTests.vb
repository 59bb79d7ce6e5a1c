Imports CalvoRix.Lib

Namespace CalvoRixLib
    Public Class BandEditorsTests
        Private Shared Function Host(ByVal c As Control) As Form
            Dim f As New Form
            f.Controls.Add(c)
            f.Show()
            Return f
        End Function

        Private Shared Function NewBand(ByVal StartHour As Short, ByVal StopHour As Short) As Band
            Dim b As New Band
            For d As Integer = 0 To 6
                b.StartTime(d).Hours = StartHour
                b.StopTime(d).Hours = StopHour
            Next
            Return b
        End Function

        <Fact>
        Public Sub WeekProgramKeepsBandsUpToMaxBands()
            Dim w As New WeekProgram
            w.Days = 7
            w.MaxBands = 2
            w.VisibleBands = 3
            Using f As Form = Host(w)
                Dim list As New ArrayList From {NewBand(6, 8), NewBand(12, 14), NewBand(18, 20)}
                Assert.Throws(Of TooMuchBandsException)(Sub() w.Bands = list)
                Assert.Equal(2, w.Bands.Count)
                Dim second As Band = CType(w.Bands(1), Band)
                Assert.Equal(12, second.UI.GetStartTime()(3).Hours)
                Assert.True(w.ValidateData())
                Assert.Equal(14, second.StopTime(6).Hours)

                ' A band starting before the previous one stops is refused.
                w.Bands = New ArrayList From {NewBand(6, 13), NewBand(12, 14)}
                Assert.False(w.ValidateData())
            End Using
        End Sub

        <Fact>
        Public Sub YearDaysSplitsHolidaysAndPeriodsAndRefusesTooMany()
            Dim y As New YearDays
            Using f As Form = Host(y)
                Dim days As New List(Of DateTime) From {New DateTime(2024, 1, 6), New DateTime(2024, 4, 25)}
                For d As Integer = 1 To 7
                    days.Add(New DateTime(2024, 8, d))
                Next
                days.Add(New DateTime(2024, 12, 25))
                y.Days = days.ToArray()
                Assert.Equal(New DateTime(2024, 8, 1), y.StartDates(0))
                Assert.Equal(New DateTime(2024, 8, 7), y.StopDates(0))
                Assert.Equal(days.ToArray(), y.Days)

                Dim many(15) As DateTime
                For i As Integer = 0 To 15
                    many(i) = New DateTime(2024, 1, 1).AddDays(2 * i)
                Next
                Assert.Throws(Of TooMuchSpecialDaysException)(Sub() y.Days = many)
            End Using
        End Sub

        <Fact>
        Public Sub YearDaysDropsThePeriodOfAnEarlierSet()
            Dim y As New YearDays
            Using f As Form = Host(y)
                Dim days As New List(Of DateTime)
                For d As Integer = 1 To 7
                    days.Add(New DateTime(2024, 8, d))
                Next
                y.Days = days.ToArray()
                y.Days = New DateTime() {New DateTime(2024, 1, 6), New DateTime(2024, 12, 25)}
                Assert.Equal(New DateTime() {New DateTime(2024, 1, 6), New DateTime(2024, 12, 25)}, y.Days)
            End Using
        End Sub
    End Class
End Namespace
