/*
 * Draws every visible series of the chart as WPF path geometry on the chart canvas and drives the
 * mouse interaction built on top of it: rubber-band zooming, the two measuring cursors and their
 * readouts, and hover highlighting. DrawSeries is the central pass. It clears the canvases,
 * computes per-series statistics, thins series that have more points in view than the canvas has
 * pixels, and then builds line figures, markers and legend tooltips. The cursor and lookup helpers
 * share its state: MinX/MaxX/MinY/MaxY, the selected series fields and the Point/Screen conversion
 * methods. Zoom state lives in m_zooming, m_startzoomingpoint and m_zoomingrectangle, which the
 * mouse down, move and up handlers hand on in that order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using SelriVo.IO.OPCNet;
using System.Windows.Controls.Primitives;

namespace SelriVo.Runtime.Controls
{
    public partial class Chart : UserControl
    {

        #region Private Procedure

        /// <summary>
        /// Rebuilds the chart from scratch. Each call clears cvsChart and cvsMarkers and builds new
        /// Path and Ellipse objects, so earlier elements and their handlers are dropped rather than
        /// updated. Resampled reports afterwards whether any series had to be thinned.
        /// </summary>
        private void DrawSeries()
        {
            Resampled = false;
            cvsChart.Children.Clear();
            cvsMarkers.Children.Clear();
            // All three canvases are clipped to the available size, so figures that reach past
            // MinX/MaxX toward out-of-view points are cut at the plot edge.
            cvsChart.Clip = new System.Windows.Media.RectangleGeometry() { Rect = new Rect(0, 0, m_avalilablesize.Width, m_avalilablesize.Height) };
            cvsMarkers.Clip = new System.Windows.Media.RectangleGeometry() { Rect = new Rect(0, 0, m_avalilablesize.Width, m_avalilablesize.Height) };
            cvsCursors.Clip = new System.Windows.Media.RectangleGeometry() { Rect = new Rect(0, 0, m_avalilablesize.Width, m_avalilablesize.Height) };
            // Cursor lines and markers are repositioned before drawing, so they follow the current
            // axis range even when NoData leaves the chart empty.
            SetCursors();
            if (!NoData())
            {
                scrH.IsEnabled = true;
                scrV.IsEnabled = true;
                brdChart.Visibility = Visibility.Visible;
                bool quality;
                double samplestime = 0;
                ChartPoint lastpoint = null;
                // The pixel width is the thinning threshold. A series with more in-range points
                // than this is resampled.
                int screen_width = (int)m_avalilablesize.Width;
                double TotalTime = 0;
                double totalvalue = 0;
                // calculo de estadisticas
                foreach (ChartSeries series in Series)
                {
                    // sampled_series starts as the real series and is replaced by a thinned copy
                    // only when resampling happens. Statistics are always computed on the full
                    // point list.
                    ChartSeries sampled_series = series;
                    if (sampled_series.Hidden) continue;
                    int pointscount = 0;
                    samplestime = 0;
                    TotalTime = 0;
                    totalvalue = 0;
                    sampled_series.StatisticAvgValue = 0;
                    // Digital series reuse the Min and Max statistic fields as accumulated OFF
                    // time and ON time, so both start at zero. Analog series start at the extreme
                    // doubles so the first good value replaces them.
                    if (sampled_series.DigitalMode)
                    {
                        sampled_series.StatisticMinValue = 0;
                        sampled_series.StatisticMaxValue = 0;
                    }
                    else
                    {
                        sampled_series.StatisticMinValue = double.MaxValue;
                        sampled_series.StatisticMaxValue = double.MinValue;
                    }
                    for (int i = 0; i < series.Points.Count; i++)
                    {
                        lastpoint = series.Points[i];
                        // Only points with good OPC quality feed the statistics. Bad points are
                        // skipped without moving TotalTime, so their time interval is credited to
                        // the next good point.
                        quality = OPCGroup.IsQualityGood(lastpoint.Status);
                        if (quality)
                        {
                            if (!sampled_series.DigitalMode)
                            {
                                if (lastpoint.Y < sampled_series.StatisticMinValue) series.StatisticMinValue = lastpoint.Y;
                                if (lastpoint.Y > sampled_series.StatisticMaxValue) series.StatisticMaxValue = lastpoint.Y;
                                // The average is time-weighted: each good Y is multiplied by the
                                // gap since the previous good point. Example: (0,10), (2,20),
                                // (5,30) gives 0 + 40 + 90 = 130 over 5 time units, so the average
                                // is 26.
                                sampled_series.StatisticAvgValue += lastpoint.Y * (lastpoint.X - TotalTime);
                                samplestime += lastpoint.X - TotalTime;
                            }
                            else
                            {
                                // totalvalue holds the previous good Y, so the elapsed interval is
                                // credited to OFF when that state was 0 and to ON otherwise.
                                if (totalvalue == 0) series.StatisticMinValue += lastpoint.X - TotalTime;
                                else series.StatisticMaxValue += lastpoint.X - TotalTime;
                            }

                            TotalTime = lastpoint.X;
                            totalvalue = lastpoint.Y;
                        }
                        // pointscount counts only points inside the visible X range. The
                        // resampling below still walks the whole series.
                        if (sampled_series.Points[i].X >= MinX && sampled_series.Points[i].X <= MaxX) pointscount++;
                    }
                    // A series with no usable interval keeps an average of 0 instead of dividing
                    // by zero.
                    if (samplestime != 0) sampled_series.StatisticAvgValue = sampled_series.StatisticAvgValue / samplestime;
                    // agregamos puntos por resampleo
                    if (pointscount > screen_width) // muestrear
                    {
                        Resampled = true;
                        // The thinned copy carries over display settings and the statistics
                        // already computed, so legends and tooltips stay the same whichever list
                        // is drawn.
                        sampled_series = new ChartSeries();
                        sampled_series.Name = series.Name;
                        sampled_series.LineTickness = series.LineTickness;
                        sampled_series.DigitalMode = series.DigitalMode;
                        sampled_series.FormatY = series.FormatY;
                        sampled_series.UMY = series.UMY;
                        sampled_series.LineColor = series.LineColor;
                        sampled_series.StatisticAvgValue = series.StatisticAvgValue;
                        sampled_series.StatisticMinValue = series.StatisticMinValue;
                        sampled_series.StatisticMaxValue = series.StatisticMaxValue;
                        List<ChartPoint> sampled = new List<ChartPoint>();
                        // mintime is half a pixel's worth of X span across the whole series.
                        // Example: a span of 1000 over 500 pixels gives 1000 / 1000 = 1, so a
                        // point is kept only when it lies more than 1 after the last kept point.
                        double mintime = (series.Points[series.Points.Count - 1].X - series.Points[0].X) / (screen_width * 2);
                        int j = 0;
                        sampled.Add(series.Points[0]);
                        for (int i = 1; i < series.Points.Count - 1; i++)
                        {
                            double time = series.Points[i].X - series.Points[j].X;
                            // Points whose status is not Good are always kept, so quality gaps
                            // stay visible after thinning. The first and last points are added
                            // outside the loop and so always survive.
                            if (time > mintime || series.Points[i].Status != SelriVo.IO.OPCNet.Quality.Good)
                            {
                                sampled.Add(series.Points[i]);
                                j = i;
                            }
                        }
                        sampled.Add(series.Points[series.Points.Count - 1]);
                        sampled_series.Points.AddRange(sampled);
                    }
                    // final de muestrear
                    string description = "";
                    // Markers are drawn only for the selected series while IsShowMarkers is on. A
                    // resampled series is a new object, so it never equals m_selectedseries here
                    // and gets no markers.
                    bool ismarkerseries = (sampled_series == m_selectedseries && IsShowMarkers);
                    double lastpointx = 0;
                    double lastpointy = 0;
                    bool lastpointokay = false;
                    bool LimitInChart = false;
                    // distance is the minimum on-screen spacing in pixels between markers.
                    // markx/marky start one spacing before the chart minimum so the first eligible
                    // point gets a marker.
                    double distance = 8;
                    double markdistance = 0;
                    double markx = m_minChartX - distance;
                    double marky = m_minChartY - distance;
                    // j2 counts points already handled inside the drawing window. While it is 0
                    // the first point is accepted even if it lies outside the range.
                    int j2 = 0;
                    // magia de dibujar
                    System.Windows.Media.PathGeometry pathGeometry = new System.Windows.Media.PathGeometry();
                    Path mypath = new Path();
                    mypath.IsHitTestVisible = false;
                    // The previous-point coordinates are seeded with the first point so that the
                    // first figure has a valid start.
                    if (sampled_series.Points.Count > 0)
                    {
                        lastpointx = sampled_series.Points[0].X;
                        lastpointy = sampled_series.Points[0].Y;
                    }
                    lastpoint = null;
                    quality = false;
                    for (int j1 = 0; j1 < sampled_series.Points.Count; j1++)
                    {
                        lastpoint = sampled_series.Points[j1];
                        quality = OPCGroup.IsQualityGood(lastpoint.Status);
                        // Drawing stops at the first point whose X is lower than the last
                        // remembered X. Points after a backwards step in time are not drawn.
                        if (lastpoint.X < lastpointx)
                        {
                            break;
                        }
                        lastpoint.Marker = null;
                        // A point is processed when it is in view, when it is the first one to the
                        // right of an out-of-range predecessor (LimitInChart), or when it is the
                        // very first point.
                        if ((lastpoint.X >= MinX && lastpoint.X <= MaxX) || (lastpoint.X >= MinX && LimitInChart) || j2 == 0)
                        {
                            // Marker spacing is measured in screen pixels, not data units, so
                            // marker density stays the same at any zoom level.
                            if (ismarkerseries) markdistance = Math.Sqrt(Math.Pow(PointToScreenX(lastpoint.X) - PointToScreenX(markx), 2) + Math.Pow(PointToScreenY(lastpoint.Y) - PointToScreenY(marky), 2));
                            lastpointokay = true;
                            if (ismarkerseries && quality != false && markdistance >= distance)
                            {
                                markx = lastpoint.X;
                                marky = lastpoint.Y;
                                Ellipse marker = new Ellipse();
                                marker.Width = 7;
                                marker.Height = 7;
                                marker.StrokeThickness = 1;
                                marker.Stroke = new SolidColorBrush(Color.FromArgb(255, 32, 32, 32));
                                marker.Fill = new SolidColorBrush(Color.FromArgb(255, 240, 240, 240));
                                marker.SetValue(Canvas.LeftProperty, PointToScreenX(lastpoint.X) - marker.Width / 2);
                                // Digital series map Y through DigitalPointToScreenY, so markers
                                // sit on the step levels rather than on the analog scale.
                                if (!sampled_series.DigitalMode) marker.SetValue(Canvas.TopProperty, PointToScreenY(lastpoint.Y) - marker.Height / 2);
                                else marker.SetValue(Canvas.TopProperty, DigitalPointToScreenY(lastpoint.Y) - marker.Height / 2);
                                marker.Cursor = Cursors.Hand;
                                marker.RenderTransform = null;
                                marker.IsHitTestVisible = false;
                                // The handlers are attached but IsHitTestVisible is false, so the
                                // tooltip and hover events do not fire unless hit testing is
                                // turned on elsewhere.
                                marker.MouseEnter += new MouseEventHandler(marker_MouseEnter);
                                marker.MouseLeave += new MouseEventHandler(marker_MouseLeave);
                                lastpoint.Marker = marker;
                                description = sampled_series.Name + "\n";
                                description += GetXValue(lastpoint.X);
                                if (!sampled_series.DigitalMode) description += string.Format("\n{0:" + sampled_series.FormatY + "}" + sampled_series.UMY, lastpoint.Y);
                                else description += string.Format("\n{0:0}", lastpoint.Y);
                                ToolTipService.SetToolTip(marker, description);
                                cvsMarkers.Children.Add(marker);
                            }
                            // Each segment is its own PathFigure, starting from the last good
                            // point. A bad-quality point produces no segment and does not become
                            // the new start, so the line bridges over it from the last good point.
                            if ((j2 > 0 || LimitInChart) && quality != false)
                            {
                                System.Windows.Media.PathFigure lineFigure = new System.Windows.Media.PathFigure();
                                if (!sampled_series.DigitalMode)
                                {
                                    lineFigure.StartPoint = new System.Windows.Point(PointToScreenX(lastpointx), PointToScreenY(lastpointy));
                                    System.Windows.Media.LineSegment lineSeg = new System.Windows.Media.LineSegment();
                                    lineSeg.Point = new System.Windows.Point(PointToScreenX(lastpoint.X), PointToScreenY(lastpoint.Y));
                                    lineFigure.Segments.Add(lineSeg);
                                }
                                else
                                {
                                    lineFigure.StartPoint = new System.Windows.Point(PointToScreenX(lastpointx), DigitalPointToScreenY(lastpointy));
                                    System.Windows.Media.LineSegment lineSeg = new System.Windows.Media.LineSegment();
                                    lineSeg.Point = new System.Windows.Point(PointToScreenX(lastpoint.X), DigitalPointToScreenY(lastpointy));
                                    lineFigure.Segments.Add(lineSeg);
                                    lineSeg = new System.Windows.Media.LineSegment();
                                    lineSeg.Point = new System.Windows.Point(PointToScreenX(lastpoint.X), DigitalPointToScreenY(lastpoint.Y));
                                    lineFigure.Segments.Add(lineSeg);
                                }
                                pathGeometry.Figures.Add(lineFigure);
                            }
                            // LimitInChart applies only to the first point after an out-of-range
                            // predecessor, so it is reset once that connecting segment has been
                            // drawn.
                            LimitInChart = false;
                            if (quality)
                            {
                                lastpointx = lastpoint.X;
                                lastpointy = lastpoint.Y;
                            }
                            j2++;
                        }
                        // lastpointokay records that the line is currently inside the visible
                        // window.
                        if (lastpoint.X >= MinX && lastpoint.X <= MaxX)
                        {
                            lastpointokay = true;
                        }
                        else
                        {
                            // When the line leaves the window, one extra segment is drawn to the
                            // out-of-range point so the line runs to the clipped edge.
                            // lastpointokay is then cleared so this happens only once per exit.
                            if (lastpointokay)
                            {
                                System.Windows.Media.PathFigure lineFigure = new System.Windows.Media.PathFigure();
                                if (!sampled_series.DigitalMode)
                                {
                                    lineFigure.StartPoint = new System.Windows.Point(PointToScreenX(lastpointx), PointToScreenY(lastpointy));
                                    System.Windows.Media.LineSegment lineSeg = new System.Windows.Media.LineSegment();
                                    lineSeg.Point = new System.Windows.Point(PointToScreenX(lastpoint.X), PointToScreenY(lastpoint.Y));
                                    lineFigure.Segments.Add(lineSeg);
                                }
                                else
                                {
                                    lineFigure.StartPoint = new System.Windows.Point(PointToScreenX(lastpointx), DigitalPointToScreenY(lastpointy));
                                    System.Windows.Media.LineSegment lineSeg = new System.Windows.Media.LineSegment();
                                    lineSeg.Point = new System.Windows.Point(PointToScreenX(lastpoint.X), DigitalPointToScreenY(lastpointy));
                                    lineFigure.Segments.Add(lineSeg);
                                    lineSeg = new System.Windows.Media.LineSegment();
                                    lineSeg.Point = new System.Windows.Point(PointToScreenX(lastpoint.X), DigitalPointToScreenY(lastpoint.Y));
                                    lineFigure.Segments.Add(lineSeg);
                                }
                                pathGeometry.Figures.Add(lineFigure);
                            }
                            lastpointokay = false;
                        }
                        // Points left of MinX become the start for the next segment, even if their
                        // quality is bad, so the first in-view segment comes in from the left
                        // edge.
                        if (lastpoint.X < MinX)
                        {
                            LimitInChart = true;
                            lastpointx = lastpoint.X;
                            lastpointy = lastpoint.Y;
                        }
                    }
                    // The real series and the drawn copy share the same Path object, so later
                    // highlighting through m_path works either way. Tag holds the drawn copy, so
                    // mouse handlers see the thinned points.
                    sampled_series.m_path = mypath;
                    series.m_path = mypath;
                    mypath.IsHitTestVisible = true;
                    mypath.Cursor = Cursors.Hand;
                    mypath.Data = pathGeometry;
                    mypath.MouseMove += new MouseEventHandler(path_MouseMove);
                    mypath.MouseLeave += new MouseEventHandler(path_MouseLeave);
                    mypath.MouseLeftButtonDown += new MouseButtonEventHandler(path_MouseLeftButtonDown);
                    mypath.StrokeLineJoin = PenLineJoin.Round;
                    mypath.StrokeStartLineCap = PenLineCap.Round;
                    mypath.StrokeEndLineCap = PenLineCap.Round;
                    mypath.Stroke = new System.Windows.Media.SolidColorBrush(sampled_series.LineColor);
                    mypath.Tag = sampled_series;
                    // The selected series is drawn at double thickness and appended last so it
                    // renders on top. Other series are inserted at index 0, behind everything
                    // drawn so far.
                    if (m_selectedseries == series)
                    {
                        mypath.StrokeThickness = sampled_series.LineTickness * 2;
                        cvsChart.Children.Add(mypath);
                    }
                    else
                    {
                        mypath.StrokeThickness = sampled_series.LineTickness;
                        cvsChart.Children.Insert(0, mypath);
                    }
                }
                // Every legend border is expected to carry its ChartSeries in Tag. The tooltip
                // shows the statistics computed above, including those of hidden series, which
                // keep their previous values.
                foreach (Border brd in grdLegends.Children)
                {
                    ChartSeries series = brd.Tag as ChartSeries;
                    if (!series.DigitalMode)
                    {
                        string FormatY = series.FormatY;
                        string tooltip = string.Format("{0}\nMin:{1:" + FormatY + "}" + series.UMY + "\nMax:{2:" + FormatY + "}" + series.UMY + "\nAvg:{3:" + FormatY + "}" + series.UMY, series.Description, series.StatisticMinValue, series.StatisticMaxValue, series.StatisticAvgValue);
                        ToolTipService.SetToolTip(brd, tooltip);
                    }
                    else
                    {
                        // The OFF and ON shares are percentages of the total accumulated time.
                        // Example: OFF 30 and ON 90 give 25.0% and 75.0%. With no accumulated time
                        // both stay at 0.
                        double persoff = 0;
                        double persoon = 0;
                        double total = series.StatisticMinValue + series.StatisticMaxValue;
                        if (total != 0)
                        {
                            persoff = series.StatisticMinValue / total * 100;
                            persoon = series.StatisticMaxValue / total * 100;
                        }
                        string statoff = GetXSpanValue(0, series.StatisticMinValue);
                        string staton = GetXSpanValue(0, series.StatisticMaxValue);
                        string tooltip = string.Format("{0}\nT OFF:{1} ({3:0.0}%)\nT ON:{2} ({4:0.0}%)", series.Description, statoff, staton, persoff, persoon);
                        ToolTipService.SetToolTip(brd, tooltip);
                    }
                }
            }
            else
            {
                // With no drawable data the scrollbars are disabled but brdChart's visibility is
                // left unchanged.
                scrH.IsEnabled = false;
                scrV.IsEnabled = false;
            }
        }

        /// <summary>
        /// Returns true when there are no series or when any series, hidden ones included, has
        /// fewer than two points. A single short series blanks the whole chart.
        /// </summary>
        private bool NoData()
        {
            if (Series.Count == 0) return true;
            foreach (ChartSeries series in Series)
            {
                if (series.Points.Count <= 1) return true;
            }
            return false;
        }

        /// <summary>
        /// Plain Euclidean distance between two screen points.
        /// </summary>
        private double ScreenDistance(double x1, double y1, double x2, double y2)
        {
            return System.Math.Sqrt((x1 - x2) * (x1 - x2) + (y1 - y2) * (y1 - y2));
        }

        /// <summary>
        /// Updates the rubber-band rectangle while a zoom drag is active. Dragging left or up moves
        /// the rectangle's Left or Top to the mouse position and keeps the size positive. Example:
        /// start X 100 and mouse X 60 give Left 60 and Width 40.
        /// </summary>
        private void cvsCursors_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_zooming)
            {
                Point mousepos = e.GetPosition(cvsChart);
                if (mousepos.X - m_startzoomingpoint.X > 0) m_zoomingrectangle.Width = mousepos.X - m_startzoomingpoint.X;
                else
                {
                    m_zoomingrectangle.SetValue(Canvas.LeftProperty, m_startzoomingpoint.X + (mousepos.X - m_startzoomingpoint.X));
                    m_zoomingrectangle.Width = -(mousepos.X - m_startzoomingpoint.X);
                }
                if (mousepos.Y - m_startzoomingpoint.Y > 0) m_zoomingrectangle.Height = mousepos.Y - m_startzoomingpoint.Y;
                else
                {
                    m_zoomingrectangle.SetValue(Canvas.TopProperty, m_startzoomingpoint.Y + (mousepos.Y - m_startzoomingpoint.Y));
                    m_zoomingrectangle.Height = -(mousepos.Y - m_startzoomingpoint.Y);
                }
            }
        }

        private void cvsChart_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (m_DisableCommands) return;
            // A drag must be larger than 5 pixels in both directions to zoom. Smaller drags only
            // end zoom mode.
            if (m_zooming && m_zoomingrectangle.Width > 5 && m_zoomingrectangle.Height > 5)
            {
                cvsChart.ReleaseMouseCapture();
                m_zooming = false;
                cvsChart.Children.Remove(m_zoomingrectangle);
                double zoomleft = Canvas.GetLeft(m_zoomingrectangle);
                double zoomtop = Canvas.GetTop(m_zoomingrectangle);
                MinX = ScreenXToPoint(zoomleft);
                MaxX = ScreenXToPoint(zoomleft+m_zoomingrectangle.Width);
                // Screen Y grows downward, so the rectangle's bottom edge gives MinY and its top
                // edge gives MaxY.
                MinY = ScreenYToPoint(zoomtop+m_zoomingrectangle.Height);
                MaxY = ScreenYToPoint(zoomtop);
                // The scrollbars receive the new start and span before Redraw, so their thumbs
                // match the zoomed range.
                scrH.SetZoomAndValue(MinX,MaxX-MinX);
                scrV.SetZoomAndValue(MinY, MaxY - MinY);
                Redraw();

            }
            // Mouse capture is released and zoom mode cleared on every button-up, whether or not a
            // zoom was applied.
            cvsChart.ReleaseMouseCapture();
            m_zooming = false;

        }

        private void cvsCursors_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (m_DisableCommands) return;
            // A double click calls Update(true) instead of starting a zoom or placing a cursor.
            if (e.ClickCount == 2)
            {
                Update(true);
            }
            else
            {
                // When neither cursor is being placed, a click hides the cursors and, if zoom is
                // enabled, captures the mouse and starts a dashed rubber-band rectangle at the
                // click point. cvsCursors_MouseMove resizes it and cvsChart_MouseLeftButtonUp
                // applies it.
                if (!SetCursor1 && !SetCursor2)
                {
                    HideCursors();
                    if (!m_zooming)
                    {
                        if (!m_EnableZoom) return;
                        cvsChart.CaptureMouse();
                        m_startzoomingpoint = e.GetPosition(cvsChart);
                        m_zoomingrectangle = new Rectangle();
                        m_zoomingrectangle.SetValue(Canvas.LeftProperty, m_startzoomingpoint.X);
                        m_zoomingrectangle.SetValue(Canvas.TopProperty, m_startzoomingpoint.Y);
                        m_zoomingrectangle.Stroke = new SolidColorBrush(Color.FromArgb(255, 112, 112, 112));
                        m_zoomingrectangle.StrokeThickness = 1;
                        System.Windows.Media.DoubleCollection dc = new System.Windows.Media.DoubleCollection();
                        dc.Add(2);
                        dc.Add(2);
                        m_zoomingrectangle.StrokeDashArray = dc;
                        m_zoomingrectangle.Fill = new SolidColorBrush(Color.FromArgb(175, 255, 255, 243));
                        cvsChart.Children.Add(m_zoomingrectangle);
                        m_zooming = true;
                    }
                }
                else
                {
                    if (SetCursor1)
                    {
                        // A cursor without an assigned series adopts the currently selected series
                        // before pathSetPosition places it.
                        if (m_selectedseries1 == null) m_selectedseries1 = m_selectedseries;
                        pathSetPosition(sender, e);
                    }
                    else if (SetCursor2)
                    {
                        if (m_selectedseries2 == null) m_selectedseries2 = m_selectedseries;
                        pathSetPosition(sender, e);
                    }
                }
            }
        }

        private void SetAxisYTitle(string title)
        {
            lblAxisY.Text = title;
            // UpdateLayout forces a measure pass so ActualWidth reflects the new text. The second
            // transform in the label's TransformGroup is then shifted by half that width to center
            // the title.
            lblAxisY.UpdateLayout();
            ((lblAxisY.RenderTransform as TransformGroup).Children[1] as TranslateTransform).Y = -lblAxisY.ActualWidth / 2;
        }

        /// <summary>
        /// Refreshes the cursor readouts. Each cursor's X/Y text is shown only when its line is
        /// visible and it has both a series and a point. The delta texts need both cursors
        /// complete.
        /// </summary>
        private void CalcDifference()
        {

            if (m_cursorLine1.Visibility == System.Windows.Visibility.Visible && m_selectedseries1 != null && m_cursorpoint1 != null)
            {
                txtXCursor1.Text = string.Format("X1:{0}", GetXValue(m_cursorpoint1.X, false));
                txtYCursor1.Text = string.Format("Y1:{0: " + m_selectedseries1.FormatY + "} " + m_selectedseries1.UMY, m_cursorpoint1.Y);
                m_cursormarker1.Visibility = System.Windows.Visibility.Visible;
            }
            if (m_cursorLine2.Visibility == System.Windows.Visibility.Visible && m_selectedseries2 != null && m_cursorpoint2 != null)
            {
                txtXCursor2.Text = string.Format("X2:{0}", GetXValue(m_cursorpoint2.X, false));
                txtYCursor2.Text = string.Format("Y2:{0: " + m_selectedseries2.FormatY + "} " + m_selectedseries2.UMY, m_cursorpoint2.Y);
                m_cursormarker2.Visibility = System.Windows.Visibility.Visible;
            }
            if (m_cursorLine1.Visibility == System.Windows.Visibility.Visible && m_cursorLine2.Visibility == System.Windows.Visibility.Visible && m_selectedseries1 != null && m_selectedseries2 != null && m_cursorpoint1 != null && m_cursorpoint2 != null)
            {
                txtDXCursor.Text = string.Format("DX:{0}", GetXSpanValue(m_cursorpoint1.X, m_cursorpoint2.X));
                // The unit suffix is added to DY only when both cursors' series share the same Y
                // unit. Otherwise the bare difference is shown.
                if (m_selectedseries2.UMY == m_selectedseries1.UMY) txtDYCursor.Text = string.Format("DY:{0: " + m_selectedseries.FormatY + "} " + m_selectedseries1.UMY, m_cursorpoint2.Y - m_cursorpoint1.Y);
                else txtDYCursor.Text = string.Format("DY:{0: " + m_selectedseries.FormatY + "} ", m_cursorpoint2.Y - m_cursorpoint1.Y);
            }
            // The cursors are shown and repositioned after every readout update, even when some of
            // the texts above were skipped.
            ShowCursors();
            SetCursors();
        }

        /// <summary>
        /// Places each cursor's vertical line at its point's screen X and centers its marker on the
        /// point. It does nothing while cvsCursors is hidden.
        /// </summary>
        private void SetCursors()
        {
            if (cvsCursors.Visibility == System.Windows.Visibility.Visible)
            {
                if (m_cursorpoint1 != null)
                {
                    double xx;
                    m_cursorLine1.X1 = m_cursorLine1.X2 = PointToScreenX(m_cursorpoint1.X);
                    xx = PointToScreenX(m_cursorpoint1.X) - m_cursormarker1.Width / 2;
                    double yy;
                    // When a cursor has no series assigned, its Y is mapped with the digital
                    // scale.
                    if (m_selectedseries1 != null && !m_selectedseries1.DigitalMode) yy = PointToScreenY(m_cursorpoint1.Y) - m_cursormarker1.Height / 2;
                    else yy = DigitalPointToScreenY(m_cursorpoint1.Y) - m_cursormarker1.Height / 2;
                    m_cursormarker1.SetValue(Canvas.LeftProperty, xx);
                    m_cursormarker1.SetValue(Canvas.TopProperty, yy);
                }
                if (m_cursorpoint2 != null)
                {
                    double xx;
                    m_cursorLine2.X1 = m_cursorLine2.X2 = PointToScreenX(m_cursorpoint2.X);
                    xx = PointToScreenX(m_cursorpoint2.X) - m_cursormarker2.Width / 2;
                    double yy;
                    if (m_selectedseries2 != null && !m_selectedseries2.DigitalMode) yy = PointToScreenY(m_cursorpoint2.Y) - m_cursormarker2.Height / 2;
                    else yy = DigitalPointToScreenY(m_cursorpoint2.Y) - m_cursormarker2.Height / 2;
                    m_cursormarker2.SetValue(Canvas.LeftProperty, xx);
                    m_cursormarker2.SetValue(Canvas.TopProperty, yy);
                }
            }
        }

        /// <summary>
        /// Returns one interpolated value at x for each visible series with a non-transparent line
        /// color. It returns an empty list when x is outside MinX..MaxX or no good segment contains
        /// x.
        /// </summary>
        private List<ChartPoint> LookValues(double x)
        {
            List<ChartPoint> values = new List<ChartPoint>();
            if (x >= MinX && x <= MaxX)
            {
                foreach (ChartSeries s in Series)
                {
                    if (s.Hidden) continue;
                    if (s.LineColor.A == 0) continue;
                    ChartPoint point0 = null;
                    ChartPoint point1 = null;
                    for (int i = 0; i < s.Points.Count; i++)
                    {
                        point1 = s.Points[i];
                        // Bad-quality points are skipped without replacing point0, so point0 is
                        // always the last good point and the bracketing pair can span a quality
                        // gap.
                        if ((point0 != null && !OPCGroup.IsQualityGood(point0.Status)) || (point1 != null && !OPCGroup.IsQualityGood(point1.Status)))
                        {
                            continue;
                        }
                        if (point0 != null && point1 != null && x >= point0.X && x <= point1.X)
                        {
                            // Digital series hold the left value across the interval. Analog
                            // series interpolate linearly. Example: between (10,100) and (20,200),
                            // x = 15 gives a slope of 10, an intercept of 0 and a value of 150.
                            if (s.DigitalMode)
                            {
                                ChartPoint cp = new ChartPoint(x, point0.Y);
                                cp.ParentSeries = s;
                                values.Add(cp);
                            }
                            else
                            {
                                double m = (point1.Y - point0.Y) / (point1.X - point0.X);
                                double b = point0.Y - m * point0.X;
                                ChartPoint cp = new ChartPoint(x, m * x + b);
                                cp.ParentSeries = s;
                                values.Add(cp);

                            }
                            // Only the first bracketing pair is used, so a series contributes at
                            // most one value.
                            break;
                        }
                        else
                        {
                            point0 = point1;
                        }
                    }
                }
            }
            return values;
        }

        /// <summary>
        /// Same search as LookValues for a single series, returning the value itself. Digital
        /// series return the left value and analog series interpolate.
        /// </summary>
        private double LookValue(ChartSeries s, double x)
        {
            if (x >= MinX && x <= MaxX)
            {
                ChartPoint point0 = null;
                ChartPoint point1 = null;
                for (int i = 0; i < s.Points.Count; i++)
                {
                    point1 = s.Points[i];
                    if ((point0 != null && !OPCGroup.IsQualityGood(point0.Status)) || (point1 != null && !OPCGroup.IsQualityGood(point1.Status)))
                    {
                        continue;
                    }
                    if (point0 != null && point1 != null && x >= point0.X && x <= point1.X)
                    {
                        if (s.DigitalMode)
                        {
                            ChartPoint cp = new ChartPoint(x, point0.Y);
                            cp.ParentSeries = s;
                            return point0.Y;
                        }
                        // For bar charts, x within half a bar width of the left point's X takes
                        // that bar's value. Otherwise the right point's value is used.
                        if (ChartType == ChartTypes.Bar)
                        {
                            if (x >= point0.X - (BarTWidth.TotalSeconds / 2) && x <= point0.X + (BarTWidth.TotalSeconds / 2)) return point0.Y;
                            else return point1.Y;
                        }
                        double m = (point1.Y - point0.Y) / (point1.X - point0.X);
                        double b = point0.Y - m * point0.X;
                        ChartPoint cp2 = new ChartPoint(x, m * x + b);
                        cp2.ParentSeries = s;
                        return m * x + b;

                    }
                    else
                    {
                        point0 = point1;
                    }
                }
            }
            // When x is outside the view range or no good segment brackets it, bar charts clamp to
            // the first or last point's Y if x lies beyond the ends. Every other case returns 0.
            if (ChartType == ChartTypes.Bar && s.Points.Count > 0)
            {
                if (x <= s.Points[0].X) return s.Points[0].Y;
                else if (x >= s.Points[s.Points.Count - 1].X) return s.Points[s.Points.Count - 1].Y;
                else return 0;
            }
            else return 0;
        }

        #endregion


        #region Private Events

        /// <summary>
        /// Restores the normal thickness of the path the mouse left, then re-applies double
        /// thickness to the selected series, so the selected series stays emphasized even when it
        /// is the one being left. Bar charts are left untouched.
        /// </summary>
        private void path_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            Path p = sender as Path;
            ChartSeries series = p.Tag as ChartSeries;
            if (ChartType != ChartTypes.Bar)
            {
                p.StrokeThickness = series.LineTickness;
                m_selectedseries.m_path.StrokeThickness = m_selectedseries.LineTickness * 2;
            }
        }

        #endregion

    }
}
