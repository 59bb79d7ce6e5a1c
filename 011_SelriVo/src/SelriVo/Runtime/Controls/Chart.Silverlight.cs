/*
 * Converts between data coordinates and pixel positions of the plotting area, formats X values as
 * sample numbers, elapsed times or dates, and builds hover tooltips for chart paths. The
 * conversions scale by m_avalilablesize against the MinX/MaxX and MinY/MaxY ranges. path_MouseMove
 * uses them: it maps the mouse X back to a data X, then labels it through GetXValue or
 * GetXBarValue and adds the series value and statistics. ClearData resets the control by calling
 * existing button handlers in a fixed order.
 */
using SelriVo.IO.OPCNet;
using System;
using System.ServiceModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using System.Windows.Shapes;

using System.IO;
using SelriVo.Runtime.Controls;


namespace SelriVo.Runtime.Controls
{
    public partial class Chart : UserControl
    {
        #region Values, Properties and Delegates
        /// <summary>
        /// Daily and Monthly are aliases with the same values as Day and Month, so they land in the
        /// same switch cases in GetXBarValue.
        /// </summary>
        public enum XBarTypes
        {
            Day, Hour, Month,
            // Names the trend icon uses.
            Daily = Day, Monthly = Month
        }

        public enum ChartTypes
        {
            Line, Bar
        }

        public enum XType
        {
            Samples, Timespan, DateTime
        }

        public int MaxTracks = 4;
        private bool Resampled = false;
        #endregion

        public Chart()
        {
            InitializeComponent();
            // Init runs after InitializeComponent, so any element declared in markup that Init
            // touches already exists.
            Init();
        }

        #region Events

        private void path_MouseMove(object sender, System.Windows.Input.MouseEventArgs e)
        {
            try
            {
                double px, pV;
                Point p;
                System.Windows.Shapes.Path path = sender as System.Windows.Shapes.Path;
                // The path's Tag must hold its ChartSeries; if it does not, the next use of s
                // throws and the catch below shows the message.
                ChartSeries s = path.Tag as ChartSeries;

                if (ChartType == ChartTypes.Bar)
                {
                    p = e.GetPosition(path);
                    // In bar mode half of m_barwidth is added to the data X before it is labelled
                    // and looked up.
                    px = ScreenXToPoint(p.X) + m_barwidth / 2;
                }
                else
                {
                    // In line mode the hovered path's stroke is widened by MOUSEMOVE_RATIO
                    // relative to the series' own thickness.
                    path.StrokeThickness = s.LineTickness * MOUSEMOVE_RATIO;
                    p = e.GetPosition(path);
                    px = ScreenXToPoint(p.X);
                }

                string msg = s.Name + "\n";

                if (ChartType == ChartTypes.Bar)
                    msg += GetXBarValue(px);
                else
                    msg += GetXValue(px);

                // Digital series report 0 or 1 from the mouse Y via ScreenYToDigitalPoint instead
                // of looking up a stored value.
                if (!s.DigitalMode)
                {
                    pV = LookValue(s, px);
                    // FormatY is spliced into the format item; with FormatY "0.0", UMY "°C" and a
                    // value of 21.46 the line reads "21.5°C".
                    msg += string.Format("\n{0:" + s.FormatY + "}" + s.UMY, pV);
                }
                else
                {
                    msg += string.Format("\n{0}", ScreenYToDigitalPoint(p.Y));

                }

                if (ChartType != ChartTypes.Bar)
                {
                    msg = msg + "\n" + Strings.STRING_STATISTICS;
                    msg += string.Format("\nMin/Max/Avg {0:" + s.FormatY + "}/{1:" + s.FormatY + "}/{2:" + s.FormatY + "} " + s.UMY, s.StatisticMinValue, s.StatisticMaxValue, s.StatisticAvgValue);
                }

                // The tooltip text is rebuilt on every mouse move, so it tracks the current
                // position.
                ToolTipService.SetToolTip(path, msg);
            }
            catch (Exception ec)
            {
                // Any exception while building the tooltip is shown in a message box instead of
                // propagating out of the event handler.
                MessageBox.Show(ec.Message, "SelriVo", MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            }
        }

        private void marker_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            ((sender as Ellipse)).StrokeThickness = 1;
        }

        private void marker_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
        {
            ((sender as Ellipse)).StrokeThickness = 2;
        }

        #endregion

        #region X/Y Conversions

        /// <summary>
        /// Passing true puts a line break between the time and the date in DateTime mode.
        /// </summary>
        private string GetXValue(double val)
        {
            return GetXValue(val, true);
        }

        private string GetXBarValue(double val)
        {
            DateTime t;

            // Each case turns X into a time as val * QuantumTime milliseconds after StartDateTime;
            // an unmatched XBarType returns an empty string.
            switch (XBarType)
            {
                case XBarTypes.Day:
                    t = StartDateTime.AddMilliseconds(val * QuantumTime);
                    return string.Format("{0}/{1}", t.Day, t.Month);
                case XBarTypes.Hour:
                    t = StartDateTime.AddMilliseconds(val * QuantumTime);
                    return string.Format("{0}:00 {1}/{2}", t.Hour, t.Day, t.Month);
                case XBarTypes.Month:
                    t = StartDateTime.AddMilliseconds(val * QuantumTime);
                    string[] m = { "Gen", "Feb", "Mar", "Apr", "Mag", "Giu", "Lug", "Ago", "Set", "Ott", "Nov", "Dic" };
                    // t.Month runs 1 to 12, so subtracting one indexes the twelve-entry month
                    // table.
                    return m[t.Month - 1];
            }
            return "";
        }

        private string GetXValue(double val, bool lf)
        {
            switch (XTypeMode)
            {
                case XType.Samples: return string.Format("{0:" + LabelFormatX + "}", val);
                case XType.Timespan:
                    // With QuantumTime 1000 and val 90, this is 90000 ms and prints
                    // "0.0:1:30.000".
                    TimeSpan s = TimeSpan.FromMilliseconds(val * QuantumTime);
                    return string.Format("{0}.{1}:{2}:{3}.{4:000}", s.Days, s.Hours, s.Minutes, s.Seconds, s.Milliseconds);
                case XType.DateTime:
                    DateTime t = StartDateTime.AddMilliseconds(val * QuantumTime);
                    if (lf == true)
                        return string.Format("{0:00}:{1:00}:{2:00}", t.Hour, t.Minute, t.Second) + "\n" + t.ToShortDateString();
                    else
                        return string.Format("{0:00}:{1:00}:{2:00}", t.Hour, t.Minute, t.Second) + " " + t.ToShortDateString();
            }
            return "";

        }

        private string GetXSpanValue(double val1, double val2)
        {
            switch (XTypeMode)
            {
                case XType.Samples: return string.Format("{0:" + LabelFormatX + "}", Math.Abs(val1 - val2));
                case XType.Timespan:
                case XType.DateTime:
                    TimeSpan t1 = TimeSpan.FromMilliseconds(val1 * QuantumTime);
                    TimeSpan t2 = TimeSpan.FromMilliseconds(val2 * QuantumTime);
                    TimeSpan t;
                    // The span is always non-negative and printed only to whole seconds; DateTime
                    // mode shares this branch because only the difference matters.
                    if (val2 > val1)
                        t = t2.Subtract(t1);
                    else
                        t = t1.Subtract(t2);
                    return string.Format("{0}.{1}:{2}:{3}", t.Days, t.Hours, t.Minutes, t.Seconds);
            }
            return "";

        }

        public double PointToScreenX(double x)
        {
            // With MinX 0, MaxX 100 and a width of 500, x = 20 maps to 20 * 5 = 100 pixels.
            return (x - MinX) * (m_avalilablesize.Width / (MaxX - MinX));
        }

        public double ScreenXToPoint(double x)
        {
            // Inverse of PointToScreenX: with the same numbers, pixel 100 maps back to 20.
            return x / (m_avalilablesize.Width / (MaxX - MinX)) + MinX;
        }

        public double ScreenYToPoint(double y)
        {
            // Screen Y grows downward, so Height maps to MinY and 0 maps to MaxY; with Height 200,
            // MinY 0 and MaxY 100, pixel 50 gives 75.
            return MinY - (y - m_avalilablesize.Height) * (MaxY - MinY) / m_avalilablesize.Height;
        }

        public double PointToScreenY(double y)
        {
            return m_avalilablesize.Height - (y - MinY) * (m_avalilablesize.Height / (MaxY - MinY));
        }

        public double ScreenYToDigitalPoint(double y)
        {
            // d is the distance from the vertical middle of the plot; points above the middle give
            // 1, points at or below it give 0.
            double d = (y - (PointToScreenY(MaxY) + PointToScreenY(MinY)) / 2);

            if (d >= 0)
                return 0;
            else
                return 1;
        }

        public double DigitalPointToScreenY(double y)
        {
            // A digital 0 is drawn a quarter of the range above MinY and any other value a quarter
            // below MaxY; with MinY 0 and MaxY 100 these are 25 and 75.
            if (y == 0)
                return PointToScreenY(MinY + (MaxY - MinY) * 1 / 4);
            else
                return PointToScreenY(MaxY - (MaxY - MinY) * 1 / 4);
        }
        #endregion

        #region Commands

        public void ClearData()
        {
            // The handlers are called with null sender and arguments to stop acquisition, clear
            // the series, empty the grid and switch back to the chart view, in that order.
            btnStop_MouseLeftButtonDown(null, null);
            ClearSeries();
            datagrid.ItemsSource = null;
            btnChangeToChart_MouseLeftButtonDown(null, null);
        }
        #endregion
    }
}
