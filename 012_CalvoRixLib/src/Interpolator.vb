''' <summary>
''' Linear interpolation: finds the first segment XTable(i)..XTable(i+1) containing x and returns
''' the point on the line between its y values. For example, X {0,10}, Y {0,100}, x = 2.5 gives 25.
''' An x outside every segment, or a table with fewer than two points, gives NaN.
''' </summary>
Public Class Interpolator
    Public Shared Function Interp(ByVal XTable As Double(), ByVal yTable As Double(), ByVal x As Double) As Double

        Dim i As Integer
        Dim index As Integer
        Dim found As Boolean = False
        For i = 0 To XTable.Length - 2
            If (x >= XTable(i) And x <= XTable(i + 1)) Then
                index = i
                found = True
                Exit For
            End If
        Next

        If (found) Then
            Dim m As Double = (yTable(index + 1) - yTable(index)) / (XTable(index + 1) - XTable(index))
            Return m * (x - XTable(index)) + yTable(index)
        Else
            Return Double.NaN
        End If

    End Function
End Class
