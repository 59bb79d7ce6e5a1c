''' <summary>
''' Ni1000 sensor (DIN 43760, 1000 ohm at 0 °C): temperature from resistance by linear
''' interpolation in the table, -60 to 250 °C every 10 °C. Outside the table it gives NaN.
''' </summary>
Public Class Ni1000
    Implements TTable

    Private Shared ReadOnly Ohms As Double() = {695.2, 742.55, 791.31, 841.46, 892.96, 945.82, 1000.0, _
        1055.52, 1112.36, 1170.56, 1230.11, 1291.05, 1353.4, 1417.21, 1482.5, 1549.34, 1617.79, 1687.89, _
        1759.72, 1833.35, 1908.87, 1986.35, 2065.89, 2147.58, 2231.53, 2317.83, 2406.6, 2497.95, 2592.0, _
        2688.87, 2788.68, 2891.56}
    Private Shared ReadOnly Degrees As Double() = {-60, -50, -40, -30, -20, -10, 0, 10, 20, 30, 40, 50, _
        60, 70, 80, 90, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 200, 210, 220, 230, 240, 250}

    Public Shared Function GetTemperature(ByVal ResistanceOhm As Double) As Double
        Return Interpolator.Interp(Ohms, Degrees, ResistanceOhm)
    End Function

    Public Function Temperature(ByVal ResistanceOhm As Double) As Double Implements TTable.Temperature
        Return GetTemperature(ResistanceOhm)
    End Function
End Class
