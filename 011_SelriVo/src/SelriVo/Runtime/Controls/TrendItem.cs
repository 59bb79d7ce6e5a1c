/*
 * Holds the settings of one trend chart, such as its time range, cache options, columns and
 * series, and can copy them into a new instance. Only Points and EndDate raise PropertyChanged;
 * every other property is a plain field wrapper that notifies no one. Tracks is computed from
 * Series rather than stored. TrendColumItem ties a column to the trend that owns it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using SelriVo.Runtime.Controls;
using SelriVo.Runtime.ScadaServices;

namespace SelriVo.Runtime.Controls
{
    public class TrendItem : INotifyPropertyChanged
    {
#region 歷史趨勢圖
        /// <summary>
        /// Clone walks this list, so it must be non-null before cloning.
        /// </summary>
        public List<TrendColumn> Columns;
        public event PropertyChangedEventHandler PropertyChanged;
        string strName;
        string strDescription;
        DateTime timeStart;
        int intMaxShowTracks;
        int intCacheSize;
        int _sampleTime;
        int intCacheMode;
        bool bModify;
        int m_points;
        DateTime m_EndDate;
        string strPermittedAggregation;
        public string Name
        {
            get { return strName; }
            set { strName = value; }
        }
        public string Description
        {
            get { return strDescription; }
            set { strDescription = value; }
        }
        public DateTime StartDate
        {
            get { return timeStart; }
            set { timeStart = value; }
        }
        public int MaxShowTracks
        {
            get { return intMaxShowTracks; }
            set { intMaxShowTracks = value; }
        }
        public int CacheSize
        {
            get { return intCacheSize; }
            set { intCacheSize = value; }
        }
        public int SampleTime
        {
            get { return _sampleTime; }
            set { _sampleTime = value; }
        }
        public int CacheMode
        {
            get { return intCacheMode; }
            set { intCacheMode = value; }
        }
        public bool Modify
        {
            get { return bModify; }
            set { bModify = value; }
        }
        public string PermittedAggregation
        {
            get { return strPermittedAggregation; }
            set { strPermittedAggregation = value; }
        }
        public int Points
        {
            get
            {
                return m_points;
            }
            set
            {
                m_points = value;
                // Listeners are told about Points on every set, even when the value stays the
                // same.
                OnPropertyChanged("Points");
            }
        }

        public DateTime EndDate
        {
            get
            {
                return m_EndDate;
            }
            set
            {
                m_EndDate = value;
                OnPropertyChanged("EndDate");
            }
        }
        /// <summary>
        /// Tracks counts this list, and Clone walks it, so Clone needs it to be non-null.
        /// </summary>
        public List<ChartSeries> Series;
        public int Tracks
        {
            get
            {
                // A trend with no series list reports 0 tracks instead of throwing.
                if (Series != null)
                    return Series.Count;
                else
                    return 0;
            }
        }
        int intRequestID;
        public int RequestID
        {
            get
            {
                return intRequestID;
            }
            set
            {
                intRequestID = value;
            }
        }
        /// <summary>
        /// 複製一份Clone
        /// </summary>
        public object Clone()
        {
            // The copy is a new object, so it has no PropertyChanged subscribers and its Points
            // and RequestID stay 0, since neither is copied.
            TrendItem newItem = new TrendItem();
            newItem.Description = Description;
            newItem.Name = Name;
            newItem.CacheMode = CacheMode;
            newItem.CacheSize = CacheSize;
            newItem.Modify = Modify;
            newItem.StartDate = StartDate;
            newItem.EndDate = EndDate;
            newItem.MaxShowTracks = MaxShowTracks;
            newItem.PermittedAggregation = PermittedAggregation;
            newItem.Columns = new List<TrendColumn>();
            // Each column and series is cloned one by one, so editing the copy's lists or items
            // leaves this trend unchanged; a null Columns or Series list makes the foreach throw.
            foreach (TrendColumn item in Columns)
                newItem.Columns.Add(item.Clone() as TrendColumn);
            newItem.SampleTime = SampleTime;
            newItem.Series = new List<ChartSeries>();
            foreach (ChartSeries item in Series)
                newItem.Series.Add(item.Clone());
            return newItem;
        }
#endregion
        protected void OnPropertyChanged(string info)
        {
            // The handler is copied to a local first, so a subscriber removed after the null check
            // cannot cause a null call.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(info));
            }
        }

        public static bool IsEnergyTrend(TrendAggregationType aggregationtype)
        {
            // Values up to and including 100 count as non-energy; for example 100 gives false and
            // 101 gives true.
            if ((int)aggregationtype <= 100)
                return false;
            return true;
        }
    }
    /// <summary>
    /// Pairs a column with the trend it belongs to, so code holding only the column can still reach
    /// its parent trend.
    /// </summary>
    public class TrendColumItem
    {
        public TrendItem ParentTrend;
        public TrendColumn Column;
    }
}
