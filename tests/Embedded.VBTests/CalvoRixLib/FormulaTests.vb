Imports CalvoRix.Lib

Namespace CalvoRixLib
    Public Class FormulaTests
        <Fact>
        Public Sub EvaluatesSensorFunctionsOfVariables()
            Dim f As New Formula("NI1000(R1) + PT100(R2)")
            CType(f.Variables(0), Formula.Variable).Value = 1055.52 ' 10 °C
            CType(f.Variables(1), Formula.Variable).Value = 138.51  ' 100 °C
            Assert.Equal(110.0, f.Evaluate(), 6)
        End Sub

        <Fact>
        Public Sub EvaluatesMinusBeforePowerAndProductAndConstants()
            Assert.Equal(-7.0, New Formula("2-3^2").Evaluate(), 6)
            Assert.Equal(16.0, New Formula("10-2*-3").Evaluate(), 6)
            Assert.Equal(Math.E, New Formula("exp(1)").Evaluate(), 6)
            Assert.Equal(2 * Math.PI, New Formula("2*pi").Evaluate(), 6)
        End Sub
    End Class

    Public Class TTableTests
        <Fact>
        Public Sub SensorTablesInterpolateAndGiveNaNOutside()
            Dim pt As TTable = New Pt100
            Dim ni As TTable = New Ni1000
            Assert.Equal(75.0, pt.Temperature((119.4 + 138.51) / 2), 6)
            Assert.Equal(-5.0, ni.Temperature((945.82 + 1000.0) / 2), 6)
            Assert.True(Double.IsNaN(ni.Temperature(100)))
        End Sub
    End Class
End Namespace
