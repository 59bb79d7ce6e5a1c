// The members of the runtime Chart that its other parts and the trend
// icon (009 Chart) call: the data range and redraw, legends, series list,
// cursor/command strips, size, scroll and zoom handling, play timer and stop. Drawing itself is
// DrawSeries (Chart.SeriesAndCursors.cs); this part keeps the ranges and calls it.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;

namespace SelriVo.Runtime.Controls
{
    public partial class Chart : UserControl
    {
        /// <summary>Adds series to the chart; Update draws them.</summary>
        public void AddSeries(params ChartSeries[] series)
        {
            foreach (ChartSeries s in series)
            {
                foreach (ChartPoint p in s.Points) p.ParentSeries = s;
                Series.Add(s);
            }
        }

        public void ClearSeries()
        {
            Series.Clear();
            Redraw();
        }

        /// <summary>
        /// Redraws the chart; with recalc the visible range first becomes the whole data range
        /// (the one scrolling and zooming move within).
        /// </summary>
        public void Update(bool recalc)
        {
            if (avoidRedraw || Series == null) return;
            if (recalc && !NoData())
            {
                double minx = double.MaxValue, maxx = double.MinValue, miny = double.MaxValue, maxy = double.MinValue;
                foreach (ChartSeries s in Series)
                {
                    if (s.Hidden) continue;
                    foreach (ChartPoint p in s.Points)
                    {
                        minx = Math.Min(minx, p.X); maxx = Math.Max(maxx, p.X);
                        miny = Math.Min(miny, p.Y); maxy = Math.Max(maxy, p.Y);
                    }
                }
                if (minx <= maxx)
                {
                    if (maxx == minx) maxx = minx + 1;
                    if (maxy == miny) { maxy += 1; miny -= 1; }
                    double margin = (maxy - miny) * 0.05;
                    m_minChartX = MinX = minx;
                    m_maxChartX = MaxX = maxx;
                    m_minChartY = MinY = miny - margin;
                    m_maxChartY = MaxY = maxy + margin;
                    m_windowX = m_maxChartX - m_minChartX;
                    m_windowY = m_maxChartY - m_minChartY;
                }
            }
            Redraw();
            DrawLegends();
        }

        public void Redraw()
        {
            if (Series == null) return;
            cvsBadChart.Children.Clear();
            DrawSeries();
        }

        /// <summary>Shows the whole data range again after scrolling or zooming.</summary>
        public void Pan()
        {
            MinX = m_minChartX; MaxX = m_maxChartX;
            MinY = m_minChartY; MaxY = m_maxChartY;
            Redraw();
        }

        /// <summary>Tells the user that the chosen interval holds no data.</summary>
        public void SetNoDataMessage()
        {
            cvsChart.Children.Clear();
            cvsBadChart.Children.Clear();
            cvsBadChart.Children.Add(new TextBlock() { Text = Strings.ERROR_CANNOTDRAWCHARTNODATA, Margin = new Thickness(10) });
        }

        /// <summary>One legend per series shown, in its line colour; DrawSeries adds the statistics tooltip.</summary>
        private void DrawLegends()
        {
            grdLegends.Children.Clear();
            foreach (ChartSeries s in Series)
            {
                if (s.Hidden) continue;
                Border legend = new Border() { Tag = s, Margin = new Thickness(4, 0, 4, 0) };
                legend.Child = new TextBlock() { Text = s.Name, Foreground = new SolidColorBrush(s.LineColor), FontSize = m_LabelFontSize > 0 ? m_LabelFontSize : 11 };
                s.Legend = legend;
                grdLegends.Children.Add(legend);
            }
        }

        private void ShowCursors()
        {
            grdCursors.Visibility = Visibility.Visible;
        }

        private void HideCursors()
        {
            SetCursor1 = false;
            SetCursor2 = false;
            m_cursorpoint1 = null;
            m_cursorpoint2 = null;
            m_cursorLine1.Visibility = m_cursorLine2.Visibility = Visibility.Collapsed;
            m_cursormarker1.Visibility = m_cursormarker2.Visibility = Visibility.Collapsed;
            grdCursors.Visibility = Visibility.Collapsed;
        }

        private void ShowCommands()
        {
            stkCommands.Visibility = Visibility.Visible;
        }

        private void HideCommands()
        {
            stkCommands.Visibility = Visibility.Collapsed;
        }

        private void Chart_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            brdChart.UpdateLayout();
            m_avalilablesize = new Size(Math.Max(1, cvsChart.ActualWidth), Math.Max(1, cvsChart.ActualHeight));
            Redraw();
        }

        /// <summary>The horizontal bar moved: its Value and Span, on its Minimum..Maximum scale, select the X window.</summary>
        private void scrH_Scroll(object sender, ScrollZoomBarH.ScrollEventArgs e)
        {
            SetWindow(e.Value, e.Span, scrH.Minimum, scrH.Maximum, m_minChartX, m_maxChartX, out double min, out double max);
            MinX = min; MaxX = max;
            Redraw();
        }

        private void scrH_Zoom(object sender, ScrollZoomBarH.ScrollEventArgs e)
        {
            scrH_Scroll(sender, e);
        }

        private void scrV_Scroll(object sender, ScrollZoomBarV.ScrollEventArgs e)
        {
            SetWindow(e.Value, e.Span, scrV.Minimum, scrV.Maximum, m_minChartY, m_maxChartY, out double min, out double max);
            MinY = min; MaxY = max;
            Redraw();
        }

        private void scrV_Zoom(object sender, ScrollZoomBarV.ScrollEventArgs e)
        {
            scrV_Scroll(sender, e);
        }

        static void SetWindow(double value, double span, double minimum, double maximum, double datamin, double datamax, out double min, out double max)
        {
            double scale = (datamax - datamin) / (maximum - minimum);
            min = datamin + (value - minimum) * scale;
            max = span > 0 ? min + span * scale : datamax;
        }

        /// <summary>While playing, each tick asks the owner for new data.</summary>
        private void m_tmr_Tick(object sender, EventArgs e)
        {
            if (PlayChart != null) PlayChart(this, EventArgs.Empty);
        }

        private void btnStop_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            m_tmr.Stop();
            brdStop.Visibility = Visibility.Collapsed;
            if (m_showRefreshCommand && ChartType != ChartTypes.Bar) brdPlay.Visibility = Visibility.Visible;
            if (StopChart != null) StopChart(this, EventArgs.Empty);
        }

        /// <summary>A click on a line selects its series, drawn thicker and on top.</summary>
        private void path_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            foreach (ChartSeries s in Series)
                if (s.m_path == sender) m_selectedseries = s;
            Redraw();
        }
    
        /// <summary>Places the cursor being set at the clicked X, on its series' value there.</summary>
        private void pathSetPosition(object sender, MouseButtonEventArgs e)
        {
            double x = ScreenXToPoint(e.GetPosition(cvsChart).X);
            if (SetCursor1 && m_selectedseries1 != null)
            {
                m_cursorpoint1 = new ChartPoint(x, LookValue(m_selectedseries1, x));
                m_cursorLine1.Visibility = m_cursormarker1.Visibility = Visibility.Visible;
            }
            else if (SetCursor2 && m_selectedseries2 != null)
            {
                m_cursorpoint2 = new ChartPoint(x, LookValue(m_selectedseries2, x));
                m_cursorLine2.Visibility = m_cursormarker2.Visibility = Visibility.Visible;
            }
            CalcDifference();
        }
    }
}
