' Draws time-stamped numeric tracks on a chart whose X axis is a DateTime range. It extends the
' base Chart with time-to-pixel mapping, statistics, printing and live point appending. Two X
' ranges are kept: the span covering all tracks' data, set by SetXSpan, and the visible zoom
' window, set by SetXZoom, which also rebuilds the X labels and requests a repaint. PaintMe
' recomputes the plot rectangle and Y mapping on every paint, and XtoPixel and PixeltoX depend on
' that geometry plus the window width in 100 ms units. New samples enter through
' AddPointAndScroll, which filters them and hands accepted ones to AddPoint for trimming,
' rezooming and redrawing.
Imports System.Drawing.Printing

Public Class TYChart : Inherits Chart
  ''' <summary>
  ''' Start and end of the visible time window; XtoPixel and PixeltoX measure offsets from mdatMinX.
  ''' </summary>
  Protected mdatMinX As DateTime
  Protected mdatMaxX As DateTime
  ''' <summary>
  ''' Earliest start and latest end found across the tracks, used by ZoomToXSpan and AddTrack.
  ''' </summary>
  Protected mdatSpanMinX As DateTime
  Protected mdatSpanMaxX As DateTime
  Protected mdblaX As Double
  Protected mdblbX As Double
  ''' <summary>
  ''' Width of the visible window counted in 100 ms units (TotalMilliseconds / 100), kept at least 1
  ''' so the pixel mapping has a nonzero divisor.
  ''' </summary>
  Protected mintTotalCentSeconds As Integer
  Protected mPrintDocument As PrintDocument
  Public DefaultSpanX As TimeSpan
  Public DefaultSpanY As Double
  ''' <summary>
  ''' Width of the trailing window shown when X autoscaling is off; the window ends at the newest
  ''' time.
  ''' </summary>
  Public DefaultXTimeSpan As TimeSpan

  ''' <summary>Uses the default span to zoom the time in X axis</summary>
  Protected Overrides Sub SetAutoscaleX()
    ' With autoscale the window covers the whole current track; otherwise only the last
    ' DefaultXTimeSpan up to the track's latest time is shown, e.g. a 10-minute default with
    ' latest 12:30 gives 12:20 to 12:30.
    If AutoscaleX Then
      SetXZoom(mCurrentTrack.MinSpanX, mCurrentTrack.MaxSpanX)
    Else
      SetXZoom(mCurrentTrack.MaxSpanX.Subtract(DefaultXTimeSpan), mCurrentTrack.MaxSpanX)
    End If
  End Sub

  ''' <summary>Add a track to the track collection.</summary>
  ''' <param name="Track">Track to be added to the track collection</param>
  ''' <remarks>Track must be added the maximum and minimum values at the moment of resetting the 
  ''' maximum and minimum span in X and Y axis</remarks>
  Public Overrides Sub AddTrack(ByVal Track As Track)
    MyBase.AddTrack(Track)
    ' Scan all complete tracks to find the minimum and maximum values for x axis
    UpdateGraphSpan()
    ' The stored span is refreshed by UpdateGraphSpan only when the current track can draw, so
    ' otherwise the earlier span is zoomed to.
    SetXZoom(mdatSpanMinX, mdatSpanMaxX)
  End Sub

  ' Find the minimum and maximun values in X axis.
  Private Sub UpdateGraphSpan()
    ' Nothing runs unless the current track has something to draw; the union covers every track,
    ' but the two text boxes below show only the current track's own limits.
    If mCurrentTrack IsNot Nothing AndAlso mCurrentTrack.CanDraw Then
      Dim XMin, XMax As DateTime
      XMin = marrTracks(0).MinSpanX
      XMax = marrTracks(0).MaxSpanX
      Dim Track As Track
      ' Starts from track 0 and widens the range with each further track.
      For n As Integer = 1 To marrTracks.Count - 1
        Track = marrTracks(n)
        If XMin >= Track.MinSpanX Then XMin = Track.MinSpanX
        If Track.MaxSpanX >= XMax Then XMax = Track.MaxSpanX
      Next
      SetXSpan(XMin, XMax)
      txtMinXSpan.Text = mCurrentTrack.MinSpanX.ToShortDateString & vbCrLf & mCurrentTrack.MinSpanX.ToLongTimeString
      txtMaxXSpan.Text = mCurrentTrack.MaxSpanX.ToShortDateString & vbCrLf & mCurrentTrack.MaxSpanX.ToLongTimeString
    End If
  End Sub

  Public Overrides Sub SelectTrack(ByVal Track As Track)
    MyBase.SelectTrack(Track)
  End Sub

  ''' <summary>Sets the X span (minimum and maximum values)</summary>
  Public Sub SetXSpan(ByVal Min As DateTime, ByVal Max As DateTime)
    ' A zero-width span is widened to one second so a later zoom still has a time range to divide
    ' into labels.
    If Min = Max Then
      Max = Min.AddSeconds(1)
    End If
    mdatSpanMaxX = Max
    mdatSpanMinX = Min
  End Sub

  ''' <summary>Zooms the chart to the X span</summary>
  Protected Overrides Sub ZoomToXSpan()
    SetXZoom(mdatSpanMinX, mdatSpanMaxX)
  End Sub

  ''' <summary>Sets the X zoom (minimum and maximum values) for the graph representation</summary>
  Public Sub SetXZoom(ByVal Min As DateTime, ByVal Max As DateTime)
    ' Labels are rebuilt from scratch on each zoom; entries left Nothing are skipped by PaintMe.
    ReDim marrXLabel(mintRows)
    ' Example: a 10-minute window is 600,000 ms, giving 6,000 units.
    mintTotalCentSeconds = CInt(Max.Subtract(Min).TotalMilliseconds / 100.0)
    If mintTotalCentSeconds < 1 Then
      mintTotalCentSeconds = 1
    End If
    ' Label step in 100 ms units, rounded by CLng; 6,000 units over 10 rows gives 600, one minute
    ' per grid column. For windows that don't divide evenly, the rounding lets the last label
    ' drift from Max.
    Dim AddPart As Long = CLng(mintTotalCentSeconds / mintRows)
    Dim CurrentDateTime As DateTime = Min
    For line As Integer = 0 To mintLines
      marrXLabel(line) = CurrentDateTime.ToShortDateString & vbCrLf & CurrentDateTime.ToLongTimeString
      CurrentDateTime = CurrentDateTime.AddMilliseconds(AddPart * 100)
    Next
    mdatMinX = Min
    mdatMaxX = Max
    ' Only requests a repaint; PaintMe does the drawing.
    picXYGraph.Invalidate()
  End Sub

  ''' <summary>Calculates the graph pixel value for a time coordinate value.</summary>
  Private Function XtoPixel(ByVal X As DateTime) As Integer
    Dim Period As Long
    ' Pixels per 100 ms unit. Example: a plot from x=50 to x=650 with a 6,000-unit window gives
    ' 0.1, so a time 5 minutes after mdatMinX (3,000 units) lands at 3000*0.1+50 = 350. Times
    ' outside the window map outside the plot and are clipped while painting.
    Dim Factor As Double = (mintMaxX - mintMinX) / mintTotalCentSeconds
    ' The offset is rounded to whole 100 ms units, so finer time differences don't move a point.
    Period = CLng(X.Subtract(mdatMinX).TotalMilliseconds / 100.0)
    Return CInt((Period) * Factor + mintMinX)
  End Function

  ''' <summary>Calculates the time value for a graph pixel value.</summary>
  Private Function PixeltoX(ByVal XPixel As Integer) As DateTime
    Dim Period As Long
    ' Inverse of XtoPixel: with the same numbers the factor is 10 units per pixel, so pixel 350
    ' gives 3,000 units, i.e. mdatMinX plus 5 minutes. Both conversions use the geometry from the
    ' latest PaintMe call, which may be a print page.
    Dim Factor As Double = mintTotalCentSeconds / (mintMaxX - mintMinX)
    Period = CLng(Factor * (XPixel - mintMinX))
    PixeltoX = mdatMinX
    PixeltoX = PixeltoX.AddMilliseconds(Period * 100)
  End Function

  ''' <summary>Paints the line track.</summary>
  Protected Sub ScreenPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picXYGraph.Paint
    Dim Width As Integer
    Dim Height As Integer
    Dim sf As New StringFormat()
    If marrTracks.Count = 0 Then
      Return
    End If
    ' Nothing is drawn without tracks or in the designer.
    If Me.DesignMode Then Return
    Width = picXYGraph.Size.Width
    Height = picXYGraph.Size.Height
    ' The whole control area is repainted, not only the invalidated region, because PaintMe
    ' derives the plot geometry from the rectangle it receives.
    PaintMe(sender, New System.Windows.Forms.PaintEventArgs(e.Graphics, New Rectangle(0, 0, Width, Height)))
  End Sub

  ''' <summary>Draws grid, labels, tracks, statistics, cursor, zoom lines and the point under the
  ''' mouse inside e.ClipRectangle, and fills the statistics boxes of the current track.</summary>
  Protected Sub PaintMe(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
    Dim g As Graphics = e.Graphics
    Dim area As Rectangle = e.ClipRectangle
    ' Plot edges are inset by the borders; screen Y grows downward, so mintMaxY is the top pixel
    ' and mintMinY the bottom one.
    mintMinX = area.Left + mintLeftBorder
    mintMaxX = area.Right - mintRightBorder
    mintMaxY = area.Top + mintTopBorder
    mintMinY = area.Bottom - mintBottomBorder
    ' An area too small for a plot draws nothing.
    If mintMaxX <= mintMinX OrElse mintMinY <= mintMaxY Then Return
    mobjGraphRectangle = New Rectangle(mintMinX, mintMaxY, mintMaxX - mintMinX, mintMinY - mintMaxY)
    ' Value to row: Min lands on the bottom edge and Max on the top one.
    If mdblMaxY <> mdblMinY Then
      ' Example: rows 400 (bottom) to 20 (top) and values 0 to 100 give a slope of -3.8 and an
      ' offset of 400, so 50 maps to row 210. A flat range puts everything on the middle row.
      mdblaY = (mintMaxY - mintMinY) / (mdblMaxY - mdblMinY)
      mdblbY = mintMinY - mdblaY * mdblMinY
    Else
      mdblaY = 0
      mdblbY = (mintMinY + mintMaxY) / 2
    End If

    Dim sf As New StringFormat()
    sf.Alignment = StringAlignment.Center
    Using yBrush As New SolidBrush(mobjYLabelColor), xBrush As New SolidBrush(mobjXLabelColor)
      ' mintLines+1 horizontal grid lines, evenly spaced from bottom to top, each with its Y label
      ' at the left edge.
      For i As Integer = 0 To mintLines
        Dim y As Integer = mintMinY - CInt(i * (mintMinY - mintMaxY) / mintLines)
        g.DrawLine(mobjGridPen, mintMinX, y, mintMaxX, y)
        If marrYLabel(i) IsNot Nothing Then g.DrawString(marrYLabel(i), mobjLabelFont, yBrush, area.Left + 2, y - 6)
      Next
      ' mintRows+1 vertical grid lines with centered X labels under the plot.
      For i As Integer = 0 To mintRows
        Dim x As Integer = mintMinX + CInt(i * (mintMaxX - mintMinX) / mintRows)
        g.DrawLine(mobjGridPen, x, mintMaxY, x, mintMinY)
        If marrXLabel(i) IsNot Nothing Then g.DrawString(marrXLabel(i), mobjLabelFont, xBrush, x, mintMinY + 4, sf)
      Next
    End Using
    g.DrawRectangle(mobjBorderPen, mobjGraphRectangle)
    Using b As New SolidBrush(mobjXLegendColor)
      g.DrawString(mXLabel, mobjLegendFont, b, CSng((mintMinX + mintMaxX) / 2), mintMinY + 40, sf)
    End Using
    Using b As New SolidBrush(mobjYLegendColor)
      g.DrawString(mYLabel, mobjLegendFont, b, area.Left + 2, area.Top)
    End Using

    ' Tracks, statistics and cursors are confined to the plot rectangle until ResetClip.
    g.SetClip(mobjGraphRectangle)
    Dim n As Integer = 0
    Dim sum As Double = 0, sum2 As Double = 0
    For Each t As Track In marrTracks
      ' Tracks that can't draw are skipped entirely.
      If Not t.CanDraw Then Continue For
      Dim pts As New List(Of Point)
      For i As Integer = 0 To t.Count - 1
        Dim p As TimeYTrackPoint = CType(t(i), TimeYTrackPoint)
        ' Digital values hold until the next sample, so they are drawn as steps.
        If mDigital AndAlso pts.Count > 0 Then pts.Add(New Point(XtoPixel(p.X), pts(pts.Count - 1).Y))
        pts.Add(New Point(XtoPixel(p.X), YtoPixel(p.Y)))
        ' Statistics count only current-track points inside the visible time window, whatever
        ' their Y; the first such point seeds the min and max.
        If t Is mCurrentTrack AndAlso p.X >= mdatMinX AndAlso p.X <= mdatMaxX Then
          If n = 0 OrElse p.Y < mMinValue Then mMinValue = p.Y
          If n = 0 OrElse p.Y > mMaxValue Then mMaxValue = p.Y
          n += 1
          sum += p.Y
          sum2 += p.Y * p.Y
        End If
      Next
      mobjTrackPen.Color = t.Color
      ' Digital tracks always use straight segments, keeping the step shape.
      If Interpolation = InterpolationType.SPLINE AndAlso Not mDigital Then
        g.DrawCurve(mobjTrackPen, pts.ToArray())
      Else
        g.DrawLines(mobjTrackPen, pts.ToArray())
      End If
    Next

    If n > 0 Then
      Dim average As Double = sum / n
      ' Population deviation, computed as the mean of squares minus the squared mean and clamped
      ' at 0 because rounding can make that difference slightly negative. Example: values 2 and 4
      ' give mean 3, mean of squares 10, deviation 1.
      Dim deviation As Double = Math.Sqrt(Math.Max(0, sum2 / n - average * average))
      txtSamples.Text = n.ToString()
      txtAverage.Text = String.Format(mCurrentTrack.YFormat, average)
      txtStandardDeviation.Text = String.Format(mCurrentTrack.YFormat, deviation)
      ' The Min and Max boxes are left untouched for digital tracks.
      If Not mDigital Then
        txtMin.Text = String.Format(mCurrentTrack.YFormat, mMinValue)
        txtMax.Text = String.Format(mCurrentTrack.YFormat, mMaxValue)
      End If
      ' Draws the average line plus lines one deviation above and below it.
      If mbolShowStatistic Then
        g.DrawLine(mobjAveragePen, mintMinX, YtoPixel(average), mintMaxX, YtoPixel(average))
        g.DrawLine(mobjStandardDeviationPen, mintMinX, YtoPixel(average + deviation), mintMaxX, YtoPixel(average + deviation))
        g.DrawLine(mobjStandardDeviationPen, mintMinX, YtoPixel(average - deviation), mintMaxX, YtoPixel(average - deviation))
      End If
    End If

    ' Crosshair at the selected track point, chosen from the scrollbar or set to the newest
    ' sample.
    If mbolShowCursor AndAlso mobjCurrentTrackPoint IsNot Nothing Then
      Dim cp As TimeYTrackPoint = CType(mobjCurrentTrackPoint, TimeYTrackPoint)
      g.DrawLine(mobjCursorPen, XtoPixel(cp.X), mintMaxY, XtoPixel(cp.X), mintMinY)
      g.DrawLine(mobjCursorPen, mintMinX, YtoPixel(cp.Y), mintMaxX, YtoPixel(cp.Y))
    End If
    ' Guides for a zoom drag in progress: vertical lines for a time zoom, horizontal lines for a
    ' value zoom.
    If mbolDrawZoom Then
      If mintZoomType = enumZoomType.ZOOMX Then
        g.DrawLine(mobjZoomPen, mobjZoomLineStart.X, mintMaxY, mobjZoomLineStart.X, mintMinY)
        g.DrawLine(mobjZoomPen, mobjZoomLineEnd.X, mintMaxY, mobjZoomLineEnd.X, mintMinY)
      ElseIf mintZoomType = enumZoomType.ZOOMY Then
        g.DrawLine(mobjZoomPen, mintMinX, mobjZoomLineStart.Y, mintMaxX, mobjZoomLineStart.Y)
        g.DrawLine(mobjZoomPen, mintMinX, mobjZoomLineEnd.Y, mintMaxX, mobjZoomLineEnd.Y)
      End If
    End If
    ' Crosshair under the mouse, labeled with the time and value read back from the pixel
    ' position.
    If mbolDrawCurrentPoint AndAlso mCurrentTrack IsNot Nothing Then
      Dim x As DateTime = PixeltoX(CInt(mobjCurrentPoint.X))
      g.DrawLine(mobjCursorPen, mobjCurrentPoint.X, mintMaxY, mobjCurrentPoint.X, mintMinY)
      g.DrawLine(mobjCursorPen, mintMinX, mobjCurrentPoint.Y, mintMaxX, mobjCurrentPoint.Y)
      g.DrawString(x.ToLongTimeString & "  " & String.Format(mCurrentTrack.YFormat, PixeltoY(CInt(mobjCurrentPoint.Y))), _
                   mobjLabelFont, mobjTextBrush, mobjCurrentPoint.X + 4, mobjCurrentPoint.Y - 14)
    End If
    ' Clears the clip so later drawing on the same Graphics is not confined to the plot.
    g.ResetClip()
  End Sub

  ''' <summary>Opens UIChartOptions on the chart's settings and applies them on OK.</summary>
  Protected Overrides Sub ShowOptions()
    ' The dialog is prefilled from current settings; values are written back only on OK, and the
    ' dialog is disposed either way.
    Dim dlg As New UIChartOptions
    dlg.txtMinY.Value = DefaultMinY
    dlg.txtMaxY.Value = DefaultMaxY
    dlg.txtTotalMinutes.Value = DefaultXTimeSpan.TotalMinutes
    dlg.cmbTotalSamples.Text = TotalSamples.ToString()
    dlg.txtXFilter.Value = XFilter
    dlg.txtYFilter.Value = YFilter
    dlg.colBackground.SelectedColor = GraphBackColor
    dlg.colGrid.SelectedColor = GridColor
    dlg.colLegendX.SelectedColor = XLegendColor
    dlg.colLegendY.SelectedColor = YLegendColor
    dlg.colLabelX.SelectedColor = XLabelColor
    dlg.colLabelY.SelectedColor = YLabelColor
    If dlg.ShowDialog(Me) = DialogResult.OK Then
      DefaultMinY = dlg.txtMinY.Value
      DefaultMaxY = dlg.txtMaxY.Value
      DefaultXTimeSpan = TimeSpan.FromMinutes(dlg.txtTotalMinutes.Value)
      ' If the text is not a whole number, TryParse sets TotalSamples to 0.
      Integer.TryParse(dlg.cmbTotalSamples.Text, TotalSamples)
      XFilter = dlg.txtXFilter.Value
      YFilter = dlg.txtYFilter.Value
      GraphBackColor = dlg.colBackground.SelectedColor
      GridColor = dlg.colGrid.SelectedColor
      XLegendColor = dlg.colLegendX.SelectedColor
      YLegendColor = dlg.colLegendY.SelectedColor
      XLabelColor = dlg.colLabelX.SelectedColor
      YLabelColor = dlg.colLabelY.SelectedColor
    End If
    dlg.Dispose()
  End Sub

  Protected Overrides Sub Print()
    ' A new document with the page handler is built on each call; PrintPreview reuses the last one
    ' when present.
    mPrintDocument = New PrintDocument
    AddHandler mPrintDocument.PrintPage, AddressOf PrintDocument
    Dim PrintDialog As New PrintDialog
    With PrintDialog
      .AllowPrintToFile = True
      .AllowSelection = False
      .AllowSomePages = False
      ' The dialog starts with default settings; the chosen ones are copied to the document only
      ' on OK.
      .PrinterSettings = New System.Drawing.Printing.PrinterSettings
    End With
    If PrintDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
      mPrintDocument.PrinterSettings = PrintDialog.PrinterSettings
      mPrintDocument.Print()
    End If
  End Sub

  Public Sub PrintPreview(ByVal owner As System.Windows.Forms.IWin32Window)
    Dim PrintPreviewDialog As New PrintPreviewDialog

    If mPrintDocument Is Nothing Then
      mPrintDocument = New PrintDocument
      AddHandler mPrintDocument.PrintPage, AddressOf PrintDocument
    End If
    PrintPreviewDialog.Document = mPrintDocument
    ' Closing the preview with OK sends the same document to the printer.
    If PrintPreviewDialog.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
      mPrintDocument.Print()
    End If
  End Sub

  Private Sub PrintDocument(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    Dim g As Graphics
    Dim LegendColor As Color
    Dim YLegendColor As Color
    Dim LabelColor As Color
    Dim YLabelColor As Color
    g = e.Graphics
    e.PageSettings.Landscape = True

    ' The chart is drawn a quarter turn rotated and shifted back onto the page, with a 20-unit
    ' margin.
    g.RotateTransform(90, System.Drawing.Drawing2D.MatrixOrder.Append)
    g.TranslateTransform(e.PageSettings.Bounds.Height - 20, 20, System.Drawing.Drawing2D.MatrixOrder.Append)

    ' Legend and label colors are switched to black for printing and restored at the end, so the
    ' screen keeps its own colors.
    LegendColor = mobjXLegendColor
    mobjXLegendColor = Color.Black
    YLegendColor = mobjYLegendColor
    mobjYLegendColor = Color.Black
    LabelColor = mobjXLabelColor
    mobjXLabelColor = Color.Black
    YLabelColor = mobjYLabelColor
    mobjYLabelColor = Color.Black
    ' PaintMe also overwrites the plot geometry and Y mapping with page values; the next screen
    ' paint recomputes them.
    PaintMe(Me, New System.Windows.Forms.PaintEventArgs(g, New Rectangle(0, 0, e.PageSettings.Bounds.Width - 60, e.PageSettings.Bounds.Height - 40)))
    g.ResetClip()
    g.ResetTransform()
    ' Footer with the product name and print time, drawn in untransformed page coordinates.
    g.DrawString(System.Windows.Forms.Application.ProductName & "  " & Now.ToLongDateString & " " & Now.ToShortTimeString, mobjLabelFont, Brushes.Black, 40, e.PageSettings.Bounds.Width - 45)
    mobjXLegendColor = LegendColor
    mobjYLegendColor = YLegendColor
    mobjXLabelColor = LabelColor
    mobjYLabelColor = YLabelColor
  End Sub

  ''' <summary>Adds a point to an existing track.</summary>
  ''' <remarks>This is not performed online so it won't check for conditions.</remarks>
  Public Sub AddPoint(ByVal Track As Track, ByVal x As DateTime, ByVal y As Double)
    Dim YMax As Double
    Dim YMin As Double
    ' The oldest point is dropped first so the track holds at most TotalSamples points after the
    ' add.
    If Track.Count + 1 > TotalSamples Then
      Track.RemoveFirstPoint()
    End If
    Track.AddPoint(x, y)
    ' Only the current track drives zoom and statistics; other tracks just store the point.
    If Track Is mCurrentTrack Then
      UpdateSamples()
      UpdateGraphSpan()
      If AutoscaleX Then
        ' Autoscale stretches the window from the track's first time to this sample; otherwise a
        ' fixed DefaultXTimeSpan window scrolls so it ends at x.
        SetXZoom(Track.MinSpanX, x)
      Else
        SetXZoom(x.Subtract(DefaultXTimeSpan), x)
      End If
      If AutoscaleY Then
        ' Y is rescaled only when the new value leaves the current range, using the track's own
        ' extremes.
        If y > mdblMaxY Or y < mdblMinY Then
          Track.MaxMinY(YMax, YMin)
          SetYZoom(YMax, YMin)
        End If
      Else
        SetYZoom(DefaultMinY, DefaultMaxY)
      End If
    End If
    ' Repaints for every track, current or not.
    picXYGraph.Invalidate()
  End Sub
  ''' <summary>Adds a point to an existing track.</summary>
  Public Sub AddPointAndScroll(ByVal Track As Track, ByVal x As DateTime, ByVal y As Double)
    Dim SpanX As TimeSpan
    Dim SpanXSample As TimeSpan
    ' Samples are dropped while StopUpdating is set.
    If Not StopUpdating Then
      If Track.CanDraw Then
        SpanX = x.Subtract(Track.MaxSpanX)
        ' A sample is accepted only when it is at least XFilter seconds after the track's latest
        ' time and differs from the last value by at least YFilter and by more than zero. Example:
        ' XFilter 1, YFilter 0.1, last point 5.0 at 10:00:00; 10:00:00.5 fails on time, 5.05 at
        ' 10:00:02 fails on value, 5.2 at 10:00:02 is accepted.
        If SpanX.TotalSeconds >= XFilter AndAlso (Math.Abs(y - CType(Track(Track.Count - 1), TimeYTrackPoint).Y) >= YFilter) Then
          If (Math.Abs(y - CType(Track(Track.Count - 1), TimeYTrackPoint).Y) = 0) = False Then
            AddPoint(Track, x, y)
            If Track Is mCurrentTrack Then
              ' The new last point becomes the cursor point and its data is shown.
              SelectCurrentPoint(Track.Count - 1)
            End If
          End If
        End If
      Else
        ' On a track that can't draw yet, the first two points are stored unfiltered and later
        ' ones pass the same filters. All of these go straight to Track.AddPoint, skipping the
        ' TotalSamples trim, zoom and repaint done by AddPoint.
        If Track.Count > 1 Then
          SpanXSample = x.Subtract(Track.MaxSpanX)
          If SpanXSample.TotalSeconds >= XFilter AndAlso (Math.Abs(y - CType(Track(Track.Count - 1), TimeYTrackPoint).Y) >= YFilter) Then
            If (Math.Abs(y - CType(Track(Track.Count - 1), TimeYTrackPoint).Y) = 0) = False Then
              Track.AddPoint(x, y)
            End If
          End If
        Else
          Track.AddPoint(x, y)
        End If
      End If
    End If
  End Sub

  ''' <summary>Zooms the Graph in accoridn to the pixel values selected in the screen (uses x values</summary>
  Private Sub CTimeYGraph_XZoom(ByVal min As Integer, ByVal max As Integer) Handles MyBase.XZoom
    Dim minx, maxx As DateTime
    ' Drag ends arrive as pixel positions and are turned into times with the current mapping.
    minx = PixeltoX(min)
    maxx = PixeltoX(max)
    SetXZoom(minx, maxx)
  End Sub


  Private Sub SelectCurrentPoint(ByVal Index As Integer)
    Dim TrackPoint As TimeYTrackPoint
    ' The index goes directly into the current track, so it must be within its points.
    TrackPoint = CType(mCurrentTrack(Index), TimeYTrackPoint)
    mobjCurrentTrackPoint = TrackPoint
    ShowPointData(TrackPoint.X, TrackPoint.Y)
    ' Only the plot area is invalidated.
    picXYGraph.Invalidate(mobjGraphRectangle)
  End Sub

  ''' <summary>Shows the point data in the dialog box</summary>
  Private Overloads Sub ShowPointData(ByVal x As DateTime, ByVal Y As Double)
    ' Time comes before date here, the reverse of the axis labels.
    txtX.Text = x.ToLongTimeString & vbCrLf & x.ToShortDateString
    If mDigital = False Then
      txtY.Text = String.Format(mCurrentTrack.YFormat, Y)
    Else
      ' Digital values above 0.5 show the logic-one text; all others show logic-zero.
      txtY.Text = IIf(Y > 0.5, _
                      LibStringResources.StringName(LibStringResources.StringNames.Logic1), _
                      LibStringResources.StringName(LibStringResources.StringNames.Logic0))
    End If
    If mDigital = False Then
      txtMin.Text = String.Format(mCurrentTrack.YFormat, mMinValue)
      txtMax.Text = String.Format(mCurrentTrack.YFormat, mMaxValue)
    End If
  End Sub

  Private Sub scrSample_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles scrSample.ValueChanged
    ' The scrollbar position is used as the point index.
    SelectCurrentPoint(scrSample.Value)
  End Sub

End Class
