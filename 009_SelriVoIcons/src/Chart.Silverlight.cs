/*
 * Exposes the chart icon's settings as dependency properties. Most change callbacks copy the new
 * value onto the inner chart control; the two font-size callbacks also redraw it. Trend,
 * ShowTrackNumber and Update have no callback and are read only while trend data is loaded. In
 * design mode, changing Interval or ShowAllTracks rebuilds the sample series. Interval also
 * derives a QuantumTime from the length of the span its query would cover.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using SelriVo.Runtime;
using SelriVo.Runtime.Controls;
using SelriVo.Runtime.ScadaServices;
using static SelriVo.Runtime.UIEngine;
using System.Windows.Threading;
using SelriVo.IO.OPCNet;

namespace SelriVo.Icons
{
    public partial class Chart : IconBase
    {
        #region Dependency Properties
        /// <summary>
        /// Dependency-property callbacks run only when a value changes, so the registered defaults
        /// are never forwarded here. The inner chart keeps its own settings until each property is
        /// actually set.
        /// </summary>
        public static readonly DependencyProperty TitleProperty =
            DependencyProperty.Register("Title", typeof(string), typeof(Chart),
                                      new PropertyMetadata("", OnTitleChanged));
        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        /// <summary>
        /// Copies the new title onto the inner chart without forcing an Update.
        /// </summary>
        public static void OnTitleChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.Title = (string)e.NewValue;
        }

        /// <summary>
        /// Names the data-logger trend to show. It has no change callback: it is read when the
        /// template is applied and again when the browse reply is matched, so changing it later
        /// does not start a new load.
        /// </summary>
        public static readonly DependencyProperty TrendProperty =
            DependencyProperty.Register("Trend", typeof(string), typeof(Chart),
                                      new PropertyMetadata("", null));
        public string Trend
        {
            get { return (string)GetValue(TrendProperty); }
            set { SetValue(TrendProperty, value); }
        }

        /// <summary>
        /// Defaults to true. The callback only mirrors the flag onto the inner chart.
        /// </summary>
        public static readonly DependencyProperty ShowChartCommandsProperty =
            DependencyProperty.Register("ShowChartCommands", typeof(bool), typeof(Chart),
                                      new PropertyMetadata(true, OnShowChartCommandsChanged));
        public bool ShowChartCommands
        {
            get { return (bool)GetValue(ShowChartCommandsProperty); }
            set { SetValue(ShowChartCommandsProperty, value); }
        }

        /// <summary>
        /// Defaults to false. The callback forwards the flag to the inner chart, which decides how
        /// bars are laid out.
        /// </summary>
        public static readonly DependencyProperty TileBarsProperty =
            DependencyProperty.Register("TileBars", typeof(bool), typeof(Chart),
                                      new PropertyMetadata(false, OnTileBarsChanged));
        public bool TileBars
        {
            get { return (bool)GetValue(TileBarsProperty); }
            set { SetValue(TileBarsProperty, value); }
        }

        public static void OnShowChartCommandsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.ShowChartCommands = (bool)e.NewValue;
        }

        public static void OnTileBarsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.TileBars = (bool)e.NewValue;
        }

        /// <summary>
        /// Defaults to true. Forwarded unchanged to the inner chart by OnShowScrollBarsChanged.
        /// </summary>
        public static readonly DependencyProperty ShowScrollBarsProperty =
            DependencyProperty.Register("ShowScrollBars", typeof(bool), typeof(Chart),
                                      new PropertyMetadata(true, OnShowScrollBarsChanged));
        public bool ShowScrollBars
        {
            get { return (bool)GetValue(ShowScrollBarsProperty); }
            set { SetValue(ShowScrollBarsProperty, value); }
        }

        public static void OnShowScrollBarsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.ShowScrollBars = (bool)e.NewValue;
        }

        /// <summary>
        /// Defaults to true. OnEnableZoomChanged passes the flag straight to the inner chart.
        /// </summary>
        public static readonly DependencyProperty EnableZoomProperty =
            DependencyProperty.Register("EnableZoom", typeof(bool), typeof(Chart),
                                      new PropertyMetadata(true, OnEnableZoomChanged));
        public bool EnableZoom
        {
            get { return (bool)GetValue(EnableZoomProperty); }
            set { SetValue(EnableZoomProperty, value); }
        }

        public static void OnEnableZoomChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.EnableZoom = (bool)e.NewValue;
        }

        /// <summary>
        /// The default "ALL" matches none of the named cases in GetIntevalQuery or
        /// CreateSampleTracks. It therefore selects the trend's full recorded range, and in design
        /// mode the plain sine sample.
        /// </summary>
        public static readonly DependencyProperty IntervalProperty =
            DependencyProperty.Register("Interval", typeof(string), typeof(Chart),
                                      new PropertyMetadata("ALL", OnIntervalChanged));
        public string Interval
        {
            get { return (string)GetValue(IntervalProperty); }
            set { SetValue(IntervalProperty, value); }
        }

        /// <summary>
        /// Acts only in design mode. At runtime a new Interval is not applied until the next load
        /// reads it.
        /// </summary>
        public static void OnIntervalChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            if (DesignMode)
            {
                Chart.CreateSampleTracks();
                // GetIntevalQuery computes every span from m_trend's dates, so a placeholder
                // covering the last 24 hours is created before it is first called.
                if (Chart.m_trend == null)
                {
                    Chart.m_trend = new TrendDescriptor();
                    Chart.m_trend.StartDate = DateTime.Now.Subtract(TimeSpan.FromDays(1));
                    Chart.m_trend.EndDate = DateTime.Now;
                }

                // Besides building the query, GetIntevalQuery sets BarTWidth and XBarType for the
                // monthly and daily cases. This can replace the values CreateSampleTracks has just
                // set.
                QueryTrendDescriptor qt = Chart.GetIntevalQuery((string)e.NewValue);
                TimeSpan ts = qt.EndDate.Subtract(qt.StartDate);
                // QuantumTime grows with the span length in hours. With the 24-hour placeholder,
                // "LASTDAY" gives 24 h and so 200000. "LASTWEEK" gives 168 h and lands in the
                // below-500 band, so 2000000. The year-long monthly cases exceed 2000 h and get
                // 100000000.
                if (ts.TotalHours < 1) Chart.chart.QuantumTime = 1000;
                else if (ts.TotalHours < 10) Chart.chart.QuantumTime = 20000;
                else if (ts.TotalHours < 100) Chart.chart.QuantumTime = 200000;
                else if (ts.TotalHours < 500) Chart.chart.QuantumTime = 2000000;
                else if (ts.TotalHours < 1000) Chart.chart.QuantumTime = 5000000;
                else if (ts.TotalHours < 2000) Chart.chart.QuantumTime = 10000000;
                else Chart.chart.QuantumTime = 100000000;
                // Redraws the sample data with the new quantum.
                Chart.chart.Update(true);
            }
        }

        /// <summary>
        /// Defaults to a line chart. The callback forwards the enum value without redrawing.
        /// </summary>
        public static readonly DependencyProperty ChartTypeProperty =
            DependencyProperty.Register("ChartType", typeof(Runtime.Controls.Chart.ChartTypes), typeof(Chart),
                                      new PropertyMetadata(Runtime.Controls.Chart.ChartTypes.Line, OnChartTypeChanged));
        public Runtime.Controls.Chart.ChartTypes ChartType
        {
            get { return (Runtime.Controls.Chart.ChartTypes)GetValue(ChartTypeProperty); }
            set { SetValue(ChartTypeProperty, value); }
        }

        public static void OnChartTypeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.ChartType = (Runtime.Controls.Chart.ChartTypes)e.NewValue;
        }

        /// <summary>
        /// The default brush lives in the property metadata, so one instance is shared as the
        /// default by every Chart.
        /// </summary>
        public static readonly DependencyProperty BackgroundTitleColorProperty =
            DependencyProperty.Register("BackgroundTitleColor", typeof(Brush), typeof(Chart),
                                      new PropertyMetadata(new SolidColorBrush(Color.FromArgb(255, 0x66, 0x89, 0xFF)), OnBackgroundTitleColorChanged));
        public Brush BackgroundTitleColor
        {
            get { return (Brush)GetValue(BackgroundTitleColorProperty); }
            set { SetValue(BackgroundTitleColorProperty, value); }
        }

        public static void OnBackgroundTitleColorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.BackgroundTitleColor = (Brush)e.NewValue;
        }

        /// <summary>
        /// Default title text brush is white. Forwarded unchanged to the inner chart.
        /// </summary>
        public static readonly DependencyProperty ForegroundTitleColorProperty =
            DependencyProperty.Register("ForegroundTitleColor", typeof(Brush), typeof(Chart),
                                      new PropertyMetadata(new SolidColorBrush(Colors.White), OnForegroundTitleColorChanged));
        public Brush ForegroundTitleColor
        {
            get { return (Brush)GetValue(ForegroundTitleColorProperty); }
            set { SetValue(ForegroundTitleColorProperty, value); }
        }

        public static void OnForegroundTitleColorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.ForegroundTitleColor = (Brush)e.NewValue;
        }

        /// <summary>
        /// When false, only the column at index ShowTrackNumber is turned into a series and filled
        /// with data. The callback only rebuilds the design-time samples.
        /// </summary>
        public static readonly DependencyProperty ShowAllTracksProperty =
            DependencyProperty.Register("ShowAllTracks", typeof(bool), typeof(Chart),
                                      new PropertyMetadata(true, OnShowAllTracksChanged));
        public bool ShowAllTracks
        {
            get { return (bool)GetValue(ShowAllTracksProperty); }
            set { SetValue(ShowAllTracksProperty, value); }
        }

        public static void OnShowAllTracksChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (DesignMode)
            {
                Chart Chart = (Chart)d;
                Chart.CreateSampleTracks();
            }
        }

        /// <summary>
        /// Zero-based column index, used only while ShowAllTracks is false. The default of 0
        /// selects the first column.
        /// </summary>
        public static readonly DependencyProperty ShowTrackNumberProperty =
            DependencyProperty.Register("ShowTrackNumber", typeof(int), typeof(Chart),
                                      new PropertyMetadata(0, null));
        public int ShowTrackNumber
        {
            get { return (int)GetValue(ShowTrackNumberProperty); }
            set { SetValue(ShowTrackNumberProperty, value); }
        }

        /// <summary>
        /// When true, a 5-second timer starts after the initial download finishes. It then keeps
        /// appending data newer than the last received record.
        /// </summary>
        public static readonly DependencyProperty UpdateProperty =
            DependencyProperty.Register("Update", typeof(bool), typeof(Chart),
                                      new PropertyMetadata(false, null));
        public bool Update
        {
            get { return (bool)GetValue(UpdateProperty); }
            set { SetValue(UpdateProperty, value); }
        }

        /// <summary>
        /// Defaults to 14. The callback also calls Update(true) so the new size takes effect
        /// immediately.
        /// </summary>
        public static readonly DependencyProperty LabelFontSizeProperty =
            DependencyProperty.Register("LabelFontSize", typeof(double), typeof(Chart),
                                      new PropertyMetadata(14.0, OnLabelFontSizeChanged));
        public double LabelFontSize
        {
            get { return (double)GetValue(LabelFontSizeProperty); }
            set { SetValue(LabelFontSizeProperty, value); }
        }

        public static void OnLabelFontSizeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.LabelFontSize = (double)e.NewValue;
            Chart.chart.Update(true);
        }

        /// <summary>
        /// Defaults to 16. It is redrawn right away, in the same way as LabelFontSize.
        /// </summary>
        public static readonly DependencyProperty TitleFontSizeProperty =
            DependencyProperty.Register("TitleFontSize", typeof(double), typeof(Chart),
                                      new PropertyMetadata(16.0, OnTitleFontSizeChanged));
        public double TitleFontSize
        {
            get { return (double)GetValue(TitleFontSizeProperty); }
            set { SetValue(TitleFontSizeProperty, value); }
        }

        public static void OnTitleFontSizeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.TitleFontSize = (double)e.NewValue;
            Chart.chart.Update(true);
        }

        /// <summary>
        /// Defaults to false. The callback forwards the flag to the inner chart's ShowPrintButton.
        /// </summary>
        public static readonly DependencyProperty ShowPrintButtonProperty =
            DependencyProperty.Register("ShowPrintButton", typeof(bool), typeof(Chart),
                                      new PropertyMetadata(false, OnShowShowPrintButtonChanged));
        public bool ShowPrintButton
        {
            get { return (bool)GetValue(ShowPrintButtonProperty); }
            set { SetValue(ShowPrintButtonProperty, value); }
        }

        public static void OnShowShowPrintButtonChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Chart Chart = (Chart)d;
            Chart.chart.ShowPrintButton = (bool)e.NewValue;
        }
        #endregion
    }
}
