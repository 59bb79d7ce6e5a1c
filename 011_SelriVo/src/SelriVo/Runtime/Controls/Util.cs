/*
 * Data and helper types behind the chart. ChartSeries holds a named list of ChartPoint values with
 * drawing and formatting settings, plus statistic fields that the chart reads for its tooltips.
 * ChartPoint carries X, Y and a Quality status. ScrollBarExtensions converts between a ScrollBar's
 * Value and ViewportSize and its thumb position and length, all in scroll units, with each setter
 * inverting its getter. TableRow is a bindable row with a sample number, a timestamp and 25 text
 * columns, each raising PropertyChanged when set.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ServiceModel;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using System.Windows;
using SelriVo.IO.OPCNet;
using System.Windows.Controls.Primitives;
using System.Windows.Controls;

namespace SelriVo.Runtime.Controls
{
    /// <summary>
    /// One plotted series: its points plus display settings such as colors, Y format, unit and
    /// digital mode.
    /// </summary>
    public class ChartSeries
    {
        #region Values and Properties

        public List<ChartPoint> Points { get; set; }
        public string Name { get; set; }

        public double LineTickness { get; set; }
        public System.Windows.Media.Color LineColor { get; set; }
        public System.Windows.Media.Color SeriesColor { get; set; }
        /// <summary>
        /// These internal fields are set outside this class, and path_MouseMove reads the three
        /// statistics for its tooltip; Clone does not copy them.
        /// </summary>
        internal System.Windows.Shapes.Path m_path;
        internal double StatisticMinValue;
        internal double StatisticMaxValue;
        internal double StatisticAvgValue;
        public string FormatY { get; set; }
        public string UMY { get; set; }
        public string Description { get; set; }
        public bool Hidden { get; set; }
        public bool HideTable { get; set; }

        public UIElement Legend { get; set; }

        public bool DigitalMode { get; set; }

        #endregion

        public ChartSeries()
        {
            // Defaults: red line of thickness 1.2, name "Serie", unit "°C", one decimal place,
            // analog mode.
            Points = new List<ChartPoint>();
            LineTickness = 1.2;
            LineColor = System.Windows.Media.Colors.Red;
            Name = "Serie";
            UMY = "°C";
            DigitalMode = false;
            FormatY = "0.0";
        }

        /// <summary>
        /// The copy gets a new list but holds the same ChartPoint objects, so changing a point's X
        /// or Y shows in both series; Legend is shared the same way, and m_path and the statistics
        /// keep their defaults.
        /// </summary>
        public ChartSeries Clone()
        {
            ChartSeries s = new ChartSeries();

            s.Name = this.Name;
            s.LineTickness = this.LineTickness;
            s.LineColor = this.LineColor;
            s.SeriesColor = this.SeriesColor;
            s.FormatY = this.FormatY;
            s.UMY = this.UMY;
            s.Description = this.Description;
            s.Hidden = this.Hidden;
            s.HideTable = this.HideTable;
            s.Legend = this.Legend;
            s.DigitalMode = this.DigitalMode;

            s.Points = new List<ChartPoint>();
            for (int i = 0; i < this.Points.Count; i++)
            {
                s.Points.Add(this.Points[i]);
            }

            return s;
        }
    }


    /// <summary>
    /// A single sample; without an explicit status, the constructors mark it Quality.Good.
    /// </summary>
    public class ChartPoint
    {
        public Quality Status { get; set; }
        public double X { get; set; }
        public double Y { get; set; }
        /// <summary>
        /// Neither field is set by the constructors here.
        /// </summary>
        internal ChartSeries ParentSeries;
        internal Ellipse Marker;

        public ChartPoint()
        {
            X = 0;
            Y = 0;
            Status = Quality.Good;
        }

        public ChartPoint(double x,double y)
        {
            Status = Quality.Good;
            X=x;
            Y = y;
        }

        public ChartPoint(double x, double y, Quality status)
        {
            X = x;
            Y = y;
            Status = status;
        }
    }

    public static class ScrollBarExtensions
    {
        /// <summary>
        /// With Minimum 0, Maximum 100 and ViewportSize 25, the thumb is 20 long; Value 0 gives a
        /// center of 10, Value 50 gives 50, and Value 100 gives 90.
        /// </summary>
        public static double GetThumbCenter(this ScrollBar s)
        {
            double thumbLength = s.GetThumbLength();
            double range = s.Maximum - s.Minimum;
            return thumbLength / 2 + s.Minimum + (s.Value - s.Minimum) * (range - thumbLength) / range;
        }

        public static void SetThumbCenter(this ScrollBar s, double thumbCenter)
        {
            double thumbLength = s.GetThumbLength();
            double range = s.Maximum - s.Minimum;

            // The edges are tested first, so any center within half a thumb of either end snaps
            // Value to that end. A thumb as long as the range pins Value to Minimum. Otherwise the
            // GetThumbCenter formula is inverted; with the numbers above, a center of 50 gives (50
            // - 10) / 80 * 100 = 50.
            if (thumbCenter >= s.Maximum - thumbLength / 2)
                s.Value = s.Maximum;
            else if (thumbCenter <= s.Minimum + thumbLength / 2)
                s.Value = s.Minimum;
            else if (thumbLength >= range)
                s.Value = s.Minimum;
            else
                s.Value = s.Minimum + range * ((thumbCenter - s.Minimum - thumbLength / 2) / (range - thumbLength));
        }

        public static double GetThumbLength(this ScrollBar s)
        {
            double range = s.Maximum - s.Minimum;
            // The thumb takes the viewport's share of range plus viewport; range 100 and
            // ViewportSize 25 give 100 * 25 / 125 = 20.
            return range * s.ViewportSize / (range + s.ViewportSize);
        }

        public static void SetThumbLength(this ScrollBar s, double thumbLength)
        {
            double range = s.Maximum - s.Minimum;
            // Inverts GetThumbLength: length 20 on range 100 gives 100 * 20 / 80 = 25. A negative
            // length gives a zero viewport. A length at or beyond the range gives Double.MaxValue,
            // so the thumb fills the track.
            if (thumbLength < 0)
                s.ViewportSize = 0;
            else if (thumbLength < range)
                s.ViewportSize = range * thumbLength / (range - thumbLength);
            else
                s.ViewportSize = Double.MaxValue;
        }

        public static double ScreenToHScrollBar(this ScrollBar s, double x)
        {
            double range = s.Maximum - s.Minimum;
            // Scales a screen distance by range over ViewportSize; range 1000, ViewportSize 200
            // and x = 50 give 250 scroll units. The vertical version uses the same formula.
            return x * range / s.ViewportSize;
        }

        public static double ScreenToVScrollBar(this ScrollBar s, double y)
        {
            double range = s.Maximum - s.Minimum;
            return y * range / s.ViewportSize;
        }
    }

    /// <summary>
    /// Row object for the data grid. Each setter raises PropertyChanged with the property's own
    /// name, so a bound grid refreshes that cell.
    /// </summary>
    public class TableRow : INotifyPropertyChanged
    {
        #region declaration

        private int m_Sample;
        private string m_Timestamp;
        private string m_col1;
        private string m_col2;
        private string m_col3;
        private string m_col4;
        private string m_col5;
        private string m_col6;
        private string m_col7;
        private string m_col8;
        private string m_col9;
        private string m_col10;
        private string m_col11;
        private string m_col12;
        private string m_col13;
        private string m_col14;
        private string m_col15;
        private string m_col16;
        private string m_col17;
        private string m_col18;
        private string m_col19;
        private string m_col20;
        private string m_col21;
        private string m_col22;
        private string m_col23;
        private string m_col24;
        private string m_col25;

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion declaration

        // ** properties **

        public int Sample
        {
            get { return m_Sample; }
            set
            {
                m_Sample = value; OnPropertyChanged("Sample");
            }
        }
        public string Timestamp
        {
            get { return m_Timestamp; }
            set
            {
                m_Timestamp = value; OnPropertyChanged("Timestamp");
            }
        }
        /// <summary>
        /// The name passed to OnPropertyChanged is a literal that must match the property name, or
        /// bindings to the renamed column stop updating.
        /// </summary>
        public string col1
        {
            get { return m_col1; }
            set
            {
                m_col1 = value; OnPropertyChanged("col1");
            }
        }
        public string col2
        {
            get { return m_col2; }
            set { m_col2 = value; OnPropertyChanged("col2"); }
        }
        public string col3
        {
            get { return m_col3; }
            set { m_col3 = value; OnPropertyChanged("col3"); }
        }
        public string col4
        {
            get { return m_col4; }
            set { m_col4 = value; OnPropertyChanged("col4"); }
        }
        public string col5
        {
            get { return m_col5; }
            set { m_col5 = value; OnPropertyChanged("col5"); }
        }
        public string col6
        {
            get { return m_col6; }
            set { m_col6 = value; OnPropertyChanged("col6"); }
        }
        public string col7
        {
            get { return m_col7; }
            set { m_col7 = value; OnPropertyChanged("col7"); }
        }
        public string col8
        {
            get { return m_col8; }
            set { m_col8 = value; OnPropertyChanged("col8"); }
        }
        public string col9
        {
            get { return m_col9; }
            set { m_col9 = value; OnPropertyChanged("col9"); }
        }
        public string col10
        {
            get { return m_col10; }
            set { m_col10 = value; OnPropertyChanged("col10"); }
        }

        public string col11
        {
            get { return m_col11; }
            set { m_col11 = value; OnPropertyChanged("col11"); }
        }

        public string col12
        {
            get { return m_col12; }
            set { m_col12 = value; OnPropertyChanged("col12"); }
        }

        public string col13
        {
            get { return m_col13; }
            set { m_col13 = value; OnPropertyChanged("col13"); }
        }

        public string col14
        {
            get { return m_col14; }
            set { m_col14 = value; OnPropertyChanged("col14"); }
        }

        public string col15
        {
            get { return m_col15; }
            set { m_col15 = value; OnPropertyChanged("col15"); }
        }

        public string col16
        {
            get { return m_col16; }
            set { m_col16 = value; OnPropertyChanged("col16"); }
        }

        public string col17
        {
            get { return m_col17; }
            set { m_col17 = value; OnPropertyChanged("col17"); }
        }

        public string col18
        {
            get { return m_col18; }
            set { m_col18 = value; OnPropertyChanged("col18"); }
        }

        public string col19
        {
            get { return m_col19; }
            set { m_col19 = value; OnPropertyChanged("col19"); }
        }

        public string col20
        {
            get { return m_col20; }
            set { m_col20 = value; OnPropertyChanged("col20"); }
        }

        public string col21
        {
            get { return m_col21; }
            set { m_col21 = value; OnPropertyChanged("col21"); }
        }

        public string col22
        {
            get { return m_col22; }
            set { m_col22 = value; OnPropertyChanged("col22"); }
        }

        public string col23
        {
            get { return m_col23; }
            set { m_col23 = value; OnPropertyChanged("col23"); }
        }

        public string col24
        {
            get { return m_col24; }
            set { m_col24 = value; OnPropertyChanged("col24"); }
        }

        public string col25
        {
            get { return m_col25; }
            set { m_col25 = value; OnPropertyChanged("col25"); }
        }

        protected void OnPropertyChanged(string info)
        {
            // The handler is copied to a local first, so a subscriber removed between the null
            // check and the call cannot cause a null invocation.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(info));
            }
        }
        #region constructor
        public TableRow()
        {
        }
        #endregion constructor
    }
}
