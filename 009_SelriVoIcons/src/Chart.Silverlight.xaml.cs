/*
 * Loads a named data-logger trend through the runtime UI engine and plots it in the inner chart;
 * in design mode it draws sample curves instead. Loading is a chain of asynchronous steps: browse
 * the logger for the trend descriptor, query the chosen interval, then download the result chunk
 * by chunk until the server flags the end. Each step attaches its own one-shot completion handler
 * and detaches it on its reply. Every completion handler discards replies whose client request ID
 * differs from the one this icon obtained. With Update set, a timer then repeats the query and
 * download for data after the last known timestamp. Dispose detaches all handlers and stops that
 * timer.
 */
using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using SelriVo.IO.OPCNet;
using SelriVo.Runtime;
using SelriVo.Runtime.ScadaServices;
using static SelriVo.Runtime.UIEngine;
using Math = System.Math;
using SelriVo.Runtime.Controls;
using System.Collections.Generic;

namespace SelriVo.Icons
{
    public partial class Chart : IconBase
    {
        /// <summary>
        /// Server-side ID returned by the initial query. It is reused for every chunk of the first
        /// download.
        /// </summary>
        private int m_ID;
        /// <summary>
        /// Copy of the matched descriptor plus its chart series. During polling, its EndDate
        /// advances and RequestID holds the latest server query ID.
        /// </summary>
        private TrendItem CurrentTrend;
        /// <summary>
        /// Created only when the initial download ends with Update true. It stays null otherwise.
        /// </summary>
        private DispatcherTimer m_updatetimer;
        /// <summary>
        /// Obtained once per template application and reused for every later request, including the
        /// polling ones. Replies carrying any other ID are discarded.
        /// </summary>
        private int m_clientrequestid;
        /// <summary>
        /// Descriptor whose Name matches Trend. GetIntevalQuery reads its dates, so it must be set
        /// before that method runs.
        /// </summary>
        private TrendDescriptor m_trend;
        /// <summary>
        /// Aggregation of the current query. TrendItem.IsEnergyTrend on this value decides whether
        /// series use the energy or the plain unit and description.
        /// </summary>
        private TrendAggregationType m_currentaggregation;

        public Chart()
        {
            InitializeComponent();
            Init();
        }
        public void Init()
        {
        }

        /// <summary>
        /// Removes all five completion handlers this class can attach across the three engine
        /// events, so replies no longer reach a disposed icon. It then stops the polling timer if
        /// one exists.
        /// </summary>
        public override void Dispose()
        {
            SelriVo.Runtime.RuntimeHelper.UIEngine.BrowseDataLoggerCompleted -= new UIEngine.BrowseDataLogger2CompletedDelegate(UIEngine_BrowseDataLoggerCompleted);
            SelriVo.Runtime.RuntimeHelper.UIEngine.DownloadTrendCompleted -= new UIEngine.DownloadTrendCompletedDelegate(UIEngine_DownloadTrendCompleted);
            SelriVo.Runtime.RuntimeHelper.UIEngine.DownloadTrendCompleted -= new UIEngine.DownloadTrendCompletedDelegate(UIEngine_PlayDownloadTrendCompleted);
            SelriVo.Runtime.RuntimeHelper.UIEngine.QueryTrendCompleted -= new UIEngine.QueryTrendCompletedDelegate(UIEngine_QueryTrendCompleted);
            SelriVo.Runtime.RuntimeHelper.UIEngine.QueryTrendCompleted -= new UIEngine.QueryTrendCompletedDelegate(UIEngine_PlayQueryTrendCompleted);
            if (m_updatetimer != null) m_updatetimer.Stop();
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            progress.Visibility = Visibility.Collapsed;
            // The refresh command is hidden on the inner chart.
            chart.ShowRefreshCommand = false;

            if (DesignMode)
                CreateSampleTracks();
            else
            {
                // A load starts only when a trend name is set and the runtime engine exists.
                // Otherwise the chart stays empty with the progress bar hidden.
                if (Trend != null & Trend != "" && RuntimeHelper.UIEngine != null)
                {
                    m_clientrequestid = SelriVo.Runtime.RuntimeHelper.UIEngine.GetUniqueIDRequest();

                    Debug.WriteLine("Request:" + m_clientrequestid);
                    progress.Value = 0;
                    progress.Visibility = Visibility.Visible;
                    // The handler is attached before the browse starts, so the reply finds it
                    // already subscribed.
                    SelriVo.Runtime.RuntimeHelper.UIEngine.BrowseDataLoggerCompleted += new UIEngine.BrowseDataLogger2CompletedDelegate(UIEngine_BrowseDataLoggerCompleted);
                    SelriVo.Runtime.RuntimeHelper.UIEngine.BeginBrowseDataLogger(m_clientrequestid);
                }
            }
        }

        /// <summary>
        /// Builds up to three synthetic series for design mode. X values are seconds from
        /// StartDateTime, and the spacing follows Interval. For example, "LASTDAY" gives 24 points
        /// 3600 s apart. "LASTWEEK" steps i by 24, giving 7 points at i = 1, 25, ..., 145.
        /// </summary>
        private void CreateSampleTracks()
        {
            // Clearing first keeps repeated design-time calls from stacking series.
            chart.ClearData();
            ChartSeries s1 = new ChartSeries();
            ChartSeries s2 = new ChartSeries();
            ChartSeries s3 = new ChartSeries();
            s1.Description = "S1";
            s2.Description = "S2";
            s3.Description = "S3";
            //Samples
            if (Interval == "ALL_MONTHLY" ||
                Interval == "LASTYEAR_MONTHLY" ||
                Interval == "AVERAGETOTALMONTH_LASTYEAR" ||
                Interval == "AVERAGEMONTH_LASTYEAR")
            {
                // Twelve points, each 30 days (2592000 s) after the previous one, matching the
                // 30-day bar width.
                for (int i = 1; i <= 12; i++)
                {
                    s1.Points.Add(new ChartPoint(i * 60 * 60 * 24 * 30, 1 + Math.Sin((double)i / 6)));
                    if (ShowAllTracks)
                    {
                        s2.Points.Add(new ChartPoint(i * 60 * 60 * 24 * 30, 1 + Math.Cos((double)i / 6)));
                        s3.Points.Add(new ChartPoint(i * 60 * 60 * 24 * 30, (double)i / 3));
                    }
                }
                chart.BarTWidth = TimeSpan.FromDays(30);
            }
            else if (Interval == "LASTDAY")
            {
                for (int i = 1; i <= 24; i++)
                {
                    s1.Points.Add(new ChartPoint(i * 60 * 60, 1 + Math.Sin((double)i / 6)));
                    if (ShowAllTracks)
                    {
                        s2.Points.Add(new ChartPoint(i * 60 * 60, 1 + Math.Cos((double)i / 6)));
                        s3.Points.Add(new ChartPoint(i * 60 * 60, (double)i / 3));
                    }
                }
                chart.BarTWidth = TimeSpan.FromHours(1);
            }
            else if (Interval == "LASTTWODAYS")
            {
                for (int i = 1; i <= 48; i++)
                {
                    s1.Points.Add(new ChartPoint(i * 60 * 60, 1 + Math.Sin((double)i / 6)));
                    if (ShowAllTracks)
                    {
                        s2.Points.Add(new ChartPoint(i * 60 * 60, 1 + Math.Cos((double)i / 6)));
                        s3.Points.Add(new ChartPoint(i * 60 * 60, (double)i / 3));
                    }
                }
                chart.BarTWidth = TimeSpan.FromHours(1);
            }
            else if (Interval == "LASTTHREEDAYS")
            {
                for (int i = 1; i <= 72; i++)
                {
                    s1.Points.Add(new ChartPoint(i * 60 * 60, 1 + Math.Sin((double)i / 6)));
                    if (ShowAllTracks)
                    {
                        s2.Points.Add(new ChartPoint(i * 60 * 60, 1 + Math.Cos((double)i / 6)));
                        s3.Points.Add(new ChartPoint(i * 60 * 60, (double)i / 3));
                    }
                }
                chart.BarTWidth = TimeSpan.FromHours(1);
            }
            else if (Interval == "LASTWEEK")
            {
                for (int i = 1; i <= 168; i += 24)
                {
                    s1.Points.Add(new ChartPoint(i * 60 * 60, 1 + Math.Sin((double)i / 6)));
                    if (ShowAllTracks)
                    {
                        s2.Points.Add(new ChartPoint(i * 60 * 60, 1 + Math.Cos((double)i / 6)));
                        s3.Points.Add(new ChartPoint(i * 60 * 60, (double)i / 3));
                    }
                }
                chart.BarTWidth = TimeSpan.FromHours(24);
            }
            else if (Interval == "LASTMONTH")
            {
                for (int i = 1; i <= 30; i++)
                {
                    s1.Points.Add(new ChartPoint(i * 2 * 60 * 60, 1 + Math.Sin((double)i / 6)));
                    if (ShowAllTracks)
                    {
                        s2.Points.Add(new ChartPoint(i * 24 * 60 * 60, 1 + Math.Cos((double)i / 6)));
                        s3.Points.Add(new ChartPoint(i * 2 * 60 * 60, (double)i / 3));
                    }
                }
                chart.BarTWidth = TimeSpan.FromHours(24);
            }
            else if (Interval == "LASTWEEK_DAILY")
            {
                for (int i = 1; i <= 168; i += 24)
                {
                    s1.Points.Add(new ChartPoint(i * 60 * 60, 1 + Math.Sin((double)i / 6)));
                    if (ShowAllTracks)
                    {
                        s2.Points.Add(new ChartPoint(i * 60 * 60, 1 + Math.Cos((double)i / 6)));
                        s3.Points.Add(new ChartPoint(i * 60 * 60, (double)i / 3));
                    }
                }
                chart.XBarType = Runtime.Controls.Chart.XBarTypes.Daily;
                chart.BarTWidth = TimeSpan.FromHours(24);
            }
            else if (Interval == "LASTMONTH_DAILY")
            {
                for (int i = 1; i <= 30; i++)
                {
                    s1.Points.Add(new ChartPoint(i * 24 * 60 * 60, 1 + Math.Sin((double)i / 6)));
                    if (ShowAllTracks)
                    {
                        s2.Points.Add(new ChartPoint(i * 24 * 60 * 60, 1 + Math.Cos((double)i / 6)));
                        s3.Points.Add(new ChartPoint(i * 24 * 60 * 60, (double)i / 3));
                    }
                }
                chart.XBarType = Runtime.Controls.Chart.XBarTypes.Daily;
                chart.BarTWidth = TimeSpan.FromHours(24);
            }
            else
            {

                // i runs from 0 to 6.2 in 0.2 steps, which is 32 points. At i*60 seconds that is
                // 12 s apart, the same as the bar width set below.
                for (double i = 0; i < 6.28; i += 0.2)
                {
                    s1.Points.Add(new ChartPoint(i * 60, 1 + Math.Sin(i)));
                    if (ShowAllTracks)
                    {
                        s2.Points.Add(new ChartPoint(i * 60, 1 + Math.Cos(i)));
                        s3.Points.Add(new ChartPoint(i * 60, i * 0.4));
                    }
                }
                chart.BarTWidth = TimeSpan.FromSeconds(12);
            }
            // Only the first series is added when ShowAllTracks is false; s2 and s3 are then empty
            // and dropped.
            if (ShowAllTracks)
                chart.AddSeries(s1, s2, s3);
            else
                chart.AddSeries(s1);
            chart.StartDateTime = DateTime.Now;
            chart.QuantumTime = 1000;
            chart.Update(true);
            // Commands are disabled so the sample chart can only be viewed.
            chart.DisableCommands = true;
        }
        #region Read Trend

        //Called when the server has returned the list of trends.
        private void UIEngine_BrowseDataLoggerCompleted(object sender, SelriVo.Runtime.UIEngine.BrowseDataLogger2CompletedEventArgs e)
        {
            // Handlers are shared on the engine, so replies meant for another requester are
            // skipped before anything is changed.
            if (e.ClientRequestID != m_clientrequestid) return;
            // Detached after the first matching reply, so this handler runs at most once per
            // request.
            SelriVo.Runtime.RuntimeHelper.UIEngine.BrowseDataLoggerCompleted -= new UIEngine.BrowseDataLogger2CompletedDelegate(UIEngine_BrowseDataLoggerCompleted);
            if (e.Success)
            {
                // The first descriptor whose Name equals Trend exactly (ordinal, case-sensitive)
                // is used.
                foreach (TrendDescriptor trend in e.Trends)
                {
                    if (trend.Name == Trend)
                    {
                        m_trend = trend;
                        break;
                    }
                }
                if (m_trend != null)
                {
                    // A start date of MinValue or an end date of MaxValue is treated as a trend
                    // with no recorded range. The no-data message is shown and no query is made.
                    if (m_trend.StartDate == DateTime.MinValue ||
                        m_trend.EndDate == DateTime.MaxValue)
                    {
                        progress.Visibility = Visibility.Collapsed;
                        chart.SetNoDataMessage();
                    }
                    else
                    {
                        // Computes the query span. For the monthly and daily intervals it also
                        // sets the chart's bar width and x-axis type.
                        QueryTrendDescriptor qt = GetIntevalQuery(Interval);
                        m_currentaggregation = qt.Aggregation;

                        // Copies the descriptor's fields into a TrendItem and converts each column
                        // descriptor into a TrendColumn.
                        CurrentTrend = new TrendItem();
                        CurrentTrend.Name = m_trend.Name;
                        CurrentTrend.Description = m_trend.Description;
                        CurrentTrend.Points = m_trend.Points;
                        CurrentTrend.StartDate = m_trend.StartDate;
                        CurrentTrend.EndDate = m_trend.EndDate;
                        CurrentTrend.MaxShowTracks = m_trend.MaxShowTracks;
                        CurrentTrend.CacheMode = m_trend.CacheMode;
                        CurrentTrend.CacheSize = m_trend.CacheSize;
                        CurrentTrend.SampleTime = m_trend.SampleTime;
                        CurrentTrend.Modify = m_trend.Modify;
                        CurrentTrend.PermittedAggregation = m_trend.PermittedAggregation;
                        CurrentTrend.Columns = new List<TrendColumn>();
                        foreach (TrendColumnDescriptor col in m_trend.Columns)
                            CurrentTrend.Columns.Add(TrendColumn.CreateTrendColumn(col));

                        CurrentTrend.Series = new List<ChartSeries>();
                        // When ShowAllTracks is false, only the column at ShowTrackNumber gets a
                        // series and the loop stops. The chart then holds one series at index 0.
                        int tracknumber = 0;
                        foreach (TrendColumnDescriptor col in m_trend.Columns)
                        {
                            ChartSeries serie = new ChartSeries();
                            serie.Name = col.Description;
                            serie.DigitalMode = col.DigitalMode;
                            // Energy aggregations label the series with the column's energy
                            // description and unit. Other aggregations use the item ID and plain
                            // unit.
                            if (TrendItem.IsEnergyTrend(m_currentaggregation))
                            {
                                serie.Description = col.EnergyDescription;
                                serie.UMY = col.EnergyUM;
                            }
                            else
                            {
                                serie.Description = col.ItemID;
                                serie.UMY = col.UM;
                            }
                            serie.LineTickness = 1;
                            serie.FormatY = col.Format;

                            if (ShowAllTracks)
                                CurrentTrend.Series.Add(serie);
                            else
                            {
                                if (ShowTrackNumber == tracknumber)
                                {
                                    CurrentTrend.Series.Add(serie);
                                    break;
                                }
                            }

                            tracknumber++;
                        }
                        // Setting the origin to the query start makes downloaded x values seconds
                        // from that start. It also keeps the download handlers' MinValue check
                        // from replacing it.
                        chart.StartDateTime = qt.StartDate;
                        chart.QuantumTime = 1000;
                        // Old data is cleared before adding, so series indices line up with the
                        // column order the download handler writes into.
                        chart.ClearData();
                        chart.AddSeries(CurrentTrend.Series.ToArray());
                        chart.Update(true);

                        // Attached before BeginQueryTrend, so the reply finds it already
                        // subscribed.
                        RuntimeHelper.UIEngine.QueryTrendCompleted += new QueryTrendCompletedDelegate(UIEngine_QueryTrendCompleted);
                        RuntimeHelper.UIEngine.BeginQueryTrend(m_clientrequestid, Trend, qt);
                    }
                }
                else
                    progress.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Maps an Interval name to a query span relative to m_trend.EndDate, or to the trend's
        /// whole range. Every case requests a Complete query. The monthly and daily cases also set
        /// the chart's bar width and x-axis type as a side effect. Unrecognised names fall to the
        /// full-range default.
        /// </summary>
        private QueryTrendDescriptor GetIntevalQuery(string Interval)
        {
            QueryTrendDescriptor qt = new QueryTrendDescriptor();
            DateTime endtrend;
            switch (Interval)
            {
                case "LASTDAY":
                    qt.StartDate = m_trend.EndDate.Subtract(TimeSpan.FromDays(1));
                    qt.EndDate = m_trend.EndDate;
                    qt.QueryType = TrendQueryType.Complete;
                    qt.Aggregation = TrendAggregationType.Default;
                    break;
                case "LASTTWODAYS":
                    qt.StartDate = m_trend.EndDate.Subtract(TimeSpan.FromDays(2));
                    qt.EndDate = m_trend.EndDate;
                    qt.QueryType = TrendQueryType.Complete;
                    qt.Aggregation = TrendAggregationType.Default;
                    break;
                case "LASTTHREEDAYS":
                    qt.StartDate = m_trend.EndDate.Subtract(TimeSpan.FromDays(3));
                    qt.EndDate = m_trend.EndDate;
                    qt.QueryType = TrendQueryType.Complete;
                    qt.Aggregation = TrendAggregationType.Default;
                    break;
                case "LASTWEEK":
                    qt.StartDate = m_trend.EndDate.Subtract(TimeSpan.FromDays(7));
                    qt.EndDate = m_trend.EndDate;
                    qt.QueryType = TrendQueryType.Complete;
                    qt.Aggregation = TrendAggregationType.Default;
                    break;
                case "LASTMONTH":
                    qt.StartDate = m_trend.EndDate.Subtract(TimeSpan.FromDays(30));
                    qt.EndDate = m_trend.EndDate;
                    qt.QueryType = TrendQueryType.Complete;
                    qt.Aggregation = TrendAggregationType.Default;
                    break;
                case "AVERAGEMONTH_LASTYEAR":
                    {
                        // The end moves back by the day-of-month to the last day of the previous
                        // month, for example from the 15th. Its time is set to 23:59:59. The start
                        // is 365 days before that, snapped to the first of its month at midnight.
                        endtrend = m_trend.EndDate.Subtract(TimeSpan.FromDays(m_trend.EndDate.Day));
                        endtrend = new DateTime(endtrend.Year, endtrend.Month, endtrend.Day, 23, 59, 59);
                        qt.StartDate = endtrend.Subtract(TimeSpan.FromDays(365));
                        qt.StartDate = new DateTime(qt.StartDate.Year, qt.StartDate.Month, 1, 0, 0, 0);
                        qt.EndDate = endtrend;
                        chart.BarTWidth = TimeSpan.FromDays(30);
                        chart.XBarType = Runtime.Controls.Chart.XBarTypes.Monthly;
                        qt.QueryType = TrendQueryType.Complete;
                        qt.Aggregation = TrendAggregationType.Average;
                        break;
                    }
                // Same span as AVERAGEMONTH_LASTYEAR, but with EnergyMonthlyAverage aggregation.
                // Series therefore take the energy units.
                case "AVERAGETOTALMONTH_LASTYEAR":
                    {
                        endtrend = m_trend.EndDate.Subtract(TimeSpan.FromDays(m_trend.EndDate.Day));
                        endtrend = new DateTime(endtrend.Year, endtrend.Month, endtrend.Day, 23, 59, 59);
                        qt.StartDate = endtrend.Subtract(TimeSpan.FromDays(365));
                        qt.StartDate = new DateTime(qt.StartDate.Year, qt.StartDate.Month, 1, 0, 0, 0);
                        qt.EndDate = endtrend;
                        chart.BarTWidth = TimeSpan.FromDays(30);
                        chart.XBarType = Runtime.Controls.Chart.XBarTypes.Monthly;
                        qt.QueryType = TrendQueryType.Complete;
                        qt.Aggregation = TrendAggregationType.EnergyMonthlyAverage;
                        break;
                    }
                case "LASTYEAR_MONTHLY":
                    // A plain 365-day window ending at the trend's end. Unlike the averaged cases,
                    // it is not aligned to month boundaries.
                    qt.StartDate = m_trend.EndDate.Subtract(TimeSpan.FromDays(365));
                    qt.EndDate = m_trend.EndDate;
                    chart.BarTWidth = TimeSpan.FromDays(30);
                    chart.XBarType = Runtime.Controls.Chart.XBarTypes.Monthly;
                    qt.QueryType = TrendQueryType.Complete;
                    qt.Aggregation = TrendAggregationType.Default;
                    break;
                case "ALL_MONTHLY":
                    qt.StartDate = m_trend.StartDate;
                    qt.EndDate = m_trend.EndDate;
                    chart.BarTWidth = TimeSpan.FromDays(30);
                    chart.XBarType = Runtime.Controls.Chart.XBarTypes.Monthly;
                    qt.QueryType = TrendQueryType.Complete;
                    qt.Aggregation = TrendAggregationType.Default;
                    break;
                case "LASTMONTH_DAILY":
                    qt.StartDate = m_trend.EndDate.Subtract(TimeSpan.FromDays(30));
                    qt.EndDate = m_trend.EndDate;
                    chart.BarTWidth = TimeSpan.FromDays(1);
                    chart.XBarType = Runtime.Controls.Chart.XBarTypes.Daily;
                    qt.QueryType = TrendQueryType.Complete;
                    qt.Aggregation = TrendAggregationType.Default;
                    break;
                case "LASTWEEK_DAILY":
                    qt.StartDate = m_trend.EndDate.Subtract(TimeSpan.FromDays(7));
                    qt.EndDate = m_trend.EndDate;
                    chart.BarTWidth = TimeSpan.FromDays(1);
                    chart.XBarType = Runtime.Controls.Chart.XBarTypes.Daily;
                    qt.QueryType = TrendQueryType.Complete;
                    qt.Aggregation = TrendAggregationType.Default;
                    break;
                default:
                    qt.StartDate = m_trend.StartDate;
                    qt.EndDate = m_trend.EndDate;
                    qt.QueryType = TrendQueryType.Complete;
                    qt.Aggregation = TrendAggregationType.Default;
                    break;
            }
            return qt;
        }

        /// <summary>
        /// Stores the server ID for the query and starts the first download chunk. It sizes the
        /// progress bar to the record count the server reported.
        /// </summary>
        private void UIEngine_QueryTrendCompleted(object sender, QueryTrendCompleted2EventArgs e)
        {
            if (e.ClientRequestID != m_clientrequestid) return;
            SelriVo.Runtime.RuntimeHelper.UIEngine.QueryTrendCompleted -= new UIEngine.QueryTrendCompletedDelegate(UIEngine_QueryTrendCompleted);
            if (e.Success)
            {
                m_ID = e.serverID;
                SelriVo.Runtime.RuntimeHelper.UIEngine.DownloadTrendCompleted += new UIEngine.DownloadTrendCompletedDelegate(UIEngine_DownloadTrendCompleted);
                SelriVo.Runtime.RuntimeHelper.UIEngine.BeginDownloadTrend(m_clientrequestid, m_ID);
                progress.Value = 0;
                CurrentTrend.RequestID = e.serverID;
                progress.Maximum = e.Records;
            }
        }

        /// <summary>
        /// Decodes one chunk of records into the chart series. While the server has not set
        /// EndData, it re-subscribes and requests the next chunk. After the last chunk it finishes
        /// and may start polling.
        /// </summary>
        private void UIEngine_DownloadTrendCompleted(object sender, SelriVo.Runtime.UIEngine.DownloadTrendCompletedEventArgs e)
        {
            if (e.ClientRequestID != m_clientrequestid) return;
            SelriVo.Runtime.RuntimeHelper.UIEngine.DownloadTrendCompleted -= new UIEngine.DownloadTrendCompletedDelegate(UIEngine_DownloadTrendCompleted);
            if (e.Success)
            {
                int numrec = 0;
                int i = 0;
                // Each record is an 8-byte timestamp followed by 9 bytes per track: an 8-byte
                // double and a 1-byte quality. With 3 tracks a record is 35 bytes.
                int recordsize = m_trend.Tracks * 9 + 8;
                int step = Math.Max(100000 / recordsize, 10);
                if (e.Data != null)
                {
                    // Integer division drops any trailing partial record. With 3 tracks, a
                    // 700-byte chunk yields 20 records.
                    numrec = e.Data.Length / recordsize;
                    progress.Value += numrec;
                    progress.UpdateLayout();

                    i = 0;
                    if (numrec > 0)
                    {
                        // Timestamp bytes are read from offset 7 down to 0. The year is byte 7 ×
                        // 100 + byte 6, then month, day, hour, minute, second and millisecond
                        // follow in bytes 5 to 0.
                        DateTime srvtime = new DateTime((e.Data[i + 7] * 100) + e.Data[i + 6], e.Data[i + 5],
                            e.Data[i + 4], e.Data[i + 3], e.Data[i + 2], e.Data[i + 1], e.Data[i + 0]);
                        // Only fills in an origin when the chart has none yet.
                        if (chart.StartDateTime == DateTime.MinValue) chart.StartDateTime = srvtime;
                    }
                }
                // An empty chunk hides the progress bar.
                if (e.Data == null || numrec == 0)
                    progress.Visibility = Visibility.Collapsed;

                for (int count = 0; count < numrec; count++)
                {
                    DateTime srvtime = new DateTime((e.Data[i + 7] * 100) + e.Data[i + 6], e.Data[i + 5],
                        e.Data[i + 4], e.Data[i + 3], e.Data[i + 2], e.Data[i + 1], e.Data[i + 0]);

                    // X value is seconds from the chart's origin. Records older than the origin
                    // get negative values.
                    double tstime = srvtime.Subtract(chart.StartDateTime).TotalSeconds;

                    i += 8;

                    bool add = false;
                    int tracknum = 0;
                    // i advances 9 bytes per track, so after this loop it points at the next
                    // record's timestamp.
                    for (int track = 0; track < m_trend.Tracks; track++)
                    {
                        // BitConverter reads the double in the machine's byte order.
                        double val = BitConverter.ToDouble(e.Data, i);
                        i += 8;
                        Quality Quality = (Quality)e.Data[i];
                        i++;
                        if (ShowAllTracks)
                        {
                            add = true;
                            tracknum = track;
                        }
                        else
                        {
                            // With ShowAllTracks false, tracknum stays 0. The selected column's
                            // values go into the single series at index 0, while
                            // m_trend.Columns[track] still supplies its unit and name.
                            if (ShowTrackNumber == track) add = true;
                            else add = false;
                        }
                        if (add)
                        {
                            chart.Series[tracknum].Points.Add(new ChartPoint(tstime, val, Quality));
                            if (TrendItem.IsEnergyTrend(m_currentaggregation))
                            {
                                chart.Series[tracknum].UMY = m_trend.Columns[track].EnergyUM;
                                chart.Series[tracknum].Name = m_trend.Columns[track].EnergyDescription;
                            }
                            else
                            {
                                chart.Series[tracknum].UMY = m_trend.Columns[track].UM;
                                chart.Series[tracknum].Name = m_trend.Columns[track].Description;
                            }
                        }
                    }
                    if (!ShowAllTracks) tracknum++;
                }
                // More chunks follow: the partial data is drawn, then the next chunk is requested
                // with the same server ID.
                if (!e.EndData)
                {
                    chart.Update(true);

                    SelriVo.Runtime.RuntimeHelper.UIEngine.DownloadTrendCompleted += new UIEngine.DownloadTrendCompletedDelegate(UIEngine_DownloadTrendCompleted);
                    SelriVo.Runtime.RuntimeHelper.UIEngine.BeginDownloadTrend(m_clientrequestid, m_ID);
                }
                else
                {
                    // Last chunk: the progress bar is hidden, the chart is redrawn and panned, and
                    // polling starts only if Update is set.
                    progress.Visibility = Visibility.Collapsed;
                    chart.Update(true);
                    chart.Pan();
                    if (Update)
                    {
                        m_updatetimer = new DispatcherTimer();
                        m_updatetimer.Interval = TimeSpan.FromSeconds(5);
                        m_updatetimer.Tick += new EventHandler(m_updatetimer_Tick);
                        m_updatetimer.Start();
                    }
                }
            }
        }
        #endregion

        #region Update Trend

        //Trigger for collect trend data.
        private void m_updatetimer_Tick(object sender, EventArgs e)
        {
            // The timer stays stopped for the whole incremental round trip and restarts only after
            // its last chunk or a failed reply, so at most one update is in flight.
            m_updatetimer.Stop();
            // Attached before the query starts, and detached by the handler on its matching reply.
            SelriVo.Runtime.RuntimeHelper.UIEngine.QueryTrendCompleted += new UIEngine.QueryTrendCompletedDelegate(UIEngine_PlayQueryTrendCompleted);
            QueryTrendDescriptor qt = new QueryTrendDescriptor();
            qt.Aggregation = TrendAggregationType.Default;
            // The window starts one second after the last known timestamp and spans 24 hours. A
            // trend ending at 12:00:00 is polled from 12:00:01 to 12:00:01 the next day.
            qt.StartDate = CurrentTrend.EndDate.Add(TimeSpan.FromSeconds(1));
            qt.QueryType = TrendQueryType.Complete;
            qt.EndDate = qt.StartDate.Add(TimeSpan.FromHours(24));
            SelriVo.Runtime.RuntimeHelper.UIEngine.BeginQueryTrend(m_clientrequestid, CurrentTrend.Name, qt);
        }

        /// <summary>
        /// Stores the polling query's server ID and starts downloading it. On failure it only
        /// restarts the timer, so the same window is retried on the next tick.
        /// </summary>
        private void UIEngine_PlayQueryTrendCompleted(object sender, QueryTrendCompleted2EventArgs e)
        {
            if (e.ClientRequestID != m_clientrequestid) return;
            SelriVo.Runtime.RuntimeHelper.UIEngine.QueryTrendCompleted -= new UIEngine.QueryTrendCompletedDelegate(UIEngine_PlayQueryTrendCompleted);
            if (e.Success)
            {
                CurrentTrend.RequestID = e.serverID;
                SelriVo.Runtime.RuntimeHelper.UIEngine.DownloadTrendCompleted += new UIEngine.DownloadTrendCompletedDelegate(UIEngine_PlayDownloadTrendCompleted);
                SelriVo.Runtime.RuntimeHelper.UIEngine.BeginDownloadTrend(m_clientrequestid, CurrentTrend.RequestID);
            }
            else
                m_updatetimer.Start();
        }

        /// <summary>
        /// Appends one chunk of new records to the series, adding one table row per record. It
        /// loops over chunks the same way as the initial download. It restarts the timer after the
        /// last chunk or on failure.
        /// </summary>
        private void UIEngine_PlayDownloadTrendCompleted(object sender, SelriVo.Runtime.UIEngine.DownloadTrendCompletedEventArgs e)
        {
            if (e.ClientRequestID != m_clientrequestid) return;
            SelriVo.Runtime.RuntimeHelper.UIEngine.DownloadTrendCompleted -= new UIEngine.DownloadTrendCompletedDelegate(UIEngine_PlayDownloadTrendCompleted);
            int numrec = 0;
            // Starting from the current end keeps EndDate unchanged when the final chunk holds no
            // records.
            DateTime srvtime = CurrentTrend.EndDate;
            if (e.Success)
            {
                if (e.Data != null)
                {
                    int recordsize = CurrentTrend.Tracks * 9 + 8;
                    int step = Math.Max(100000 / recordsize, 10);
                    numrec = e.Data.Length / recordsize;
                    progress.Value += numrec;
                    progress.UpdateLayout();
                    int i = 0;

                    if (numrec > 0)
                    {
                        DateTime firsttime = new DateTime((e.Data[i + 7] * 100) + e.Data[i + 6], e.Data[i + 5],
                            e.Data[i + 4], e.Data[i + 3], e.Data[i + 2], e.Data[i + 1], e.Data[i + 0]);
                        if (chart.StartDateTime == DateTime.MinValue) chart.StartDateTime = firsttime;
                    }

                    // Series 0's point count before appending gives each new record's table row
                    // index. With 100 existing points, 3 new records become rows 100, 101 and 102.
                    int pointscount = chart.Series[0].Points.Count;

                    for (int count = 0; count < numrec; count++)
                    {
                        srvtime = new DateTime((e.Data[i + 7] * 100) + e.Data[i + 6], e.Data[i + 5],
                            e.Data[i + 4], e.Data[i + 3], e.Data[i + 2], e.Data[i + 1], e.Data[i + 0]);
                        double tstime = srvtime.Subtract(chart.StartDateTime).TotalSeconds;
                        // Counts each appended record in the trend's point total.
                        CurrentTrend.Points++;
                        i += 8;

                        bool add = false;
                        int tracknum = 0;
                        for (int track = 0; track < CurrentTrend.Tracks; track++)
                        {
                            double val = BitConverter.ToDouble(e.Data, i);
                            i += 8;
                            Quality Quality = (Quality)e.Data[i];
                            i++;
                            if (ShowAllTracks)
                            {
                                add = true;
                                tracknum = track;
                            }
                            else
                            {
                                if (ShowTrackNumber == track) add = true;
                                else add = false;
                            }
                            if (add) chart.Series[tracknum].Points.Add(new ChartPoint(tstime, val, Quality));
                        }
                        if (!ShowAllTracks) tracknum++;
                        chart.AddTableRow(pointscount + count);
                    }
                }
                // An intermediate chunk is redrawn only if it held records. Either way the next
                // chunk is requested.
                if (!e.EndData)
                {
                    if (numrec > 0)
                    {
                        UpdateLayout();
                        chart.Redraw();
                        chart.Update(true);
                    }
                    SelriVo.Runtime.RuntimeHelper.UIEngine.DownloadTrendCompleted += new UIEngine.DownloadTrendCompletedDelegate(UIEngine_PlayDownloadTrendCompleted);
                    SelriVo.Runtime.RuntimeHelper.UIEngine.BeginDownloadTrend(m_clientrequestid, CurrentTrend.RequestID);
                }
                else
                {
                    // The end advances to the last decoded timestamp, so the next tick queries
                    // from one second after it.
                    if (numrec > 0)
                    {
                        CurrentTrend.EndDate = srvtime;
                        UpdateLayout();
                        chart.Redraw();
                        chart.Update(true);
                    }
                    m_updatetimer.Start();
                }
            }
            else
                m_updatetimer.Start();
        }
        #endregion
    }

}
