''' <summary>
''' Pt100 sensor (IEC 60751, 100 ohm at 0 °C): temperature from resistance by linear
''' interpolation in the table, -200 to 850 °C every 50 °C. Outside the table it gives NaN.
''' </summary>
Public Class Pt100
    Implements TTable

    Private Shared ReadOnly Ohms As Double() = {18.52, 39.72, 60.26, 80.31, 100.0, 119.4, 138.51, _
        157.33, 175.86, 194.1, 212.05, 229.72, 247.09, 264.18, 280.98, 297.49, 313.71, 329.64, 345.28, _
        360.64, 375.7, 390.48}
    Private Shared ReadOnly Degrees As Double() = {-200, -150, -100, -50, 0, 50, 100, 150, 200, 250, _
        300, 350, 400, 450, 500, 550, 600, 650, 700, 750, 800, 850}

    Public Shared Function GetTemperature(ByVal ResistanceOhm As Double) As Double
        Return Interpolator.Interp(Ohms, Degrees, ResistanceOhm)
    End Function

    Public Function Temperature(ByVal ResistanceOhm As Double) As Double Implements TTable.Temperature
        Return GetTemperature(ResistanceOhm)
    End Function
End Class
