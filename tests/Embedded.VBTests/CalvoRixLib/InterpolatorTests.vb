Imports CalvoRix.Lib

Namespace CalvoRixLib
    Public Class InterpolatorTests
        <Fact>
        Public Sub InterpolatesInsideTheTableAndGivesNaNOutside()
            Dim xs = New Double() {0, 10, 20}
            Dim ys = New Double() {0, 100, 300}
            Assert.Equal(25.0, Interpolator.Interp(xs, ys, 2.5), 6)
            Assert.Equal(200.0, Interpolator.Interp(xs, ys, 15), 6)
            Assert.True(Double.IsNaN(Interpolator.Interp(xs, ys, 25)))
        End Sub
    End Class
End Namespace
