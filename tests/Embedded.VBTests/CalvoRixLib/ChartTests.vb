Imports System.Reflection
Imports CalvoRix.Lib

Namespace CalvoRixLib
    Public Class ChartTests
        Private Class ProbeChart
            Inherits TYChart
            Public Function Render(ByVal w As Integer, ByVal h As Integer) As Bitmap
                Dim bmp As New Bitmap(w, h)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.Black)
                    PaintMe(Me, New PaintEventArgs(g, New Rectangle(0, 0, w, h)))
                End Using
                Return bmp
            End Function
            Public ReadOnly Property YZoom() As Double()
                Get
                    Return New Double() {mdblMinY, mdblMaxY}
                End Get
            End Property
            Public ReadOnly Property XZoom() As DateTime()
                Get
                    Return New DateTime() {mdatMinX, mdatMaxX}
                End Get
            End Property
            Public WriteOnly Property Zoom() As enumZoomType
                Set(ByVal value As enumZoomType)
                    mintZoomType = value
                End Set
            End Property
            ''' <summary>Mouse events go to the inner picture, as a user's would.</summary>
            Public Sub Mouse(ByVal name As String, ByVal x As Integer, ByVal y As Integer)
                Dim pic As Object = GetType(Chart).GetProperty("picXYGraph", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Me)
                GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pic, _
                    New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
            End Sub
        End Class

        Private Shared Function CountColor(ByVal bmp As Bitmap, ByVal c As Color) As Integer
            Dim n As Integer = 0
            For x As Integer = 81 To bmp.Width - 41
                For y As Integer = 19 To bmp.Height - 81
                    If bmp.GetPixel(x, y).ToArgb() = c.ToArgb() Then n += 1
                Next
            Next
            Return n
        End Function

        <Fact>
        Public Sub DrawsTrackAddedPointByPointWithinSampleAndYLimits()
            Dim chart As New ProbeChart
            chart.TotalSamples = 3
            Dim t As New Track With {.Name = "Level"}
            chart.AddTrack(t)
            Dim t0 As New DateTime(2024, 1, 1, 8, 0, 0)
            For i As Integer = 0 To 4
                chart.AddPoint(t, t0.AddSeconds(10 * i), 20 + 10 * i)
            Next
            Assert.Equal(3, t.Count)
            Assert.Equal(New DateTime() {t0.AddSeconds(20), t0.AddSeconds(40)}, chart.XZoom)
            Assert.Equal(New Double() {0, 100}, chart.YZoom)
            Assert.True(CountColor(chart.Render(500, 400), t.Color) > 100)

            chart.AutoscaleY = True
            chart.AddPoint(t, t0.AddSeconds(50), 150)
            Assert.Equal(New Double() {50, 150}, chart.YZoom)
        End Sub

        <Fact>
        Public Sub ZoomDragsZoomToTheDraggedRowsAndColumns()
            Dim chart As New ProbeChart
            Dim t As New Track
            chart.AddTrack(t)
            chart.AddPoint(t, Date.Today, 10)
            chart.AddPoint(t, Date.Today.AddMinutes(1), 20)
            ' Plot 500x400: rows 18 (value 100) to 320 (value 0).
            chart.Render(500, 400)
            chart.Zoom = Chart.enumZoomType.ZOOMY
            chart.Mouse("OnMouseDown", 200, 169)
            chart.Mouse("OnMouseMove", 200, 5)
            chart.Mouse("OnMouseUp", 200, 5)
            Assert.Equal(50.0, chart.YZoom(0), 0)
            Assert.Equal(100.0, chart.YZoom(1), 6)

            ' Columns 80 to 460 span the minute, so 270 is its middle.
            chart.Zoom = Chart.enumZoomType.ZOOMX
            chart.Mouse("OnMouseDown", 460, 100)
            chart.Mouse("OnMouseMove", 270, 100)
            chart.Mouse("OnMouseUp", 270, 100)
            Assert.Equal(New DateTime() {Date.Today.AddSeconds(30), Date.Today.AddMinutes(1)}, chart.XZoom)
        End Sub
    End Class
End Namespace
