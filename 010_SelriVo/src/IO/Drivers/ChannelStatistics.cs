/*
 * Holds one channel's running counters for traffic, responses, response times, queue load and
 * connection events. Every value can be read publicly but only set from inside the assembly. The
 * constructor sets the two connection timestamps to DateTime.MinValue and then calls Reset.
 * CalcAverageTime folds each finished action's elapsed time into the min, max and mean. Clone
 * returns a separate object with the same values and Info text, so a caller can read a snapshot
 * while the original keeps changing.
 */
using System;
using System.Text;

namespace SelriVo.IO.Drivers
{
    public class ChannelStatistics : ICloneable
    {
        public string ChannelName
        {
            get;
            internal set;        
        }

        public bool Connected
        {
            get;
            internal set;
        }

        public DateTime ConnectionStart
        {
            get;
            internal set;
        }

        public Int64 TotalDataSent
        {
            get;
            internal set;
        }

        public Int64 TotalDataReceived
        {
            get;
            internal set;
        }

        public Int64 TotalRequests
        {
            get;
            internal set;
        }

        public Int64 TotalTimeoutResponses
        {
            get;
            internal set;
        }

        public Int64 TotalResponses
        {
            get;
            internal set;
        }
        public Int64 TotalGoodResponses
        {
            get;
            internal set;
        }
        public Int64 TotalBadResponses
        {
            get;
            internal set;
        }
        public Int64 Reconnections
        {
            get;
            internal set;
        }

        public Double AverageTimeResponse
        {
            get;
            internal set;
        }

        public DateTime StatisticsStart
        {
            get;
            internal set;
        }

        public Double MaxTimeResponse
        {
            get;
            internal set;
        }

        public Double MinTimeResponse
        {
            get;
            internal set;
        }

        public Int64 TotalExtraTimeouts
        {
            get;
            internal set;
        }

        public Int64 QueueActions
        {
            get;
            internal set;        
        }
        public Int64 MaxQueueActions
        {
            get;
            internal set;
        }
        public DateTime LastDisconnection
        {
            get; internal set;
        }

        public Int64 Disconnections
        {
            get; internal set;
        }

        /// <summary>
        /// Running sum of response times in seconds, used with AverageTimeN to recompute
        /// AverageTimeResponse. Clone does not copy it, so a clone starts again from Reset's zero.
        /// </summary>
        internal Double AverageTimeSum
        {
            get; set;
        }

        internal Double AverageTimeN
        {
            get; set;
        }

        public Int64 ComunicationTaskServiced
        {
            get;
            internal set;
        }
		/// <summary>
		/// Free-form text built through the Info helpers, with room for 8000 characters before it
		/// grows; Info returns a string copy of it.
		/// </summary>
		public System.Text.StringBuilder  m_Info
		{
			get; internal set;
		}

        public string Info
        {
            get { return m_Info.ToString(); }
        }

        public ChannelStatistics()
        {
			m_Info = new StringBuilder(8000);
            LastDisconnection = DateTime.MinValue;
            ConnectionStart = DateTime.MinValue;
            Reset();
        }

        public void AppendInfo(string data)
        {
            m_Info.Append(data);
        }

        public void CreateInfo(string data)
        {
            m_Info.Clear();
            m_Info.Append(data);
        }

        public void ClearInfo()
        {
            m_Info.Clear();
        }

        public void AppendInfoLine(string data)
        {
            m_Info.AppendLine(data);
        }

        /// <summary>
        /// Returns zero only when ConnectionStart is at or after the current time; otherwise it is
        /// the time elapsed since ConnectionStart.
        /// </summary>
        public TimeSpan ConnectionTime
        {
            get { return DateTime.Now > ConnectionStart ? DateTime.Now.Subtract(ConnectionStart) : TimeSpan.FromSeconds(0); }
        }             

        /// <summary>
        /// Zeroes all counters and restarts StatisticsStart. MinTimeResponse is set to
        /// Double.MaxValue so the first sample always replaces it. ChannelName, Connected,
        /// ConnectionStart, LastDisconnection and AverageTimeResponse are left unchanged.
        /// </summary>
        public void Reset()
        {
            AverageTimeN = 0;
            AverageTimeSum = 0;
            TotalDataSent = 0;
            TotalDataReceived = 0;
            TotalRequests = 0;
            TotalTimeoutResponses = 0;

            TotalResponses = 0;
            TotalGoodResponses = 0;
            TotalBadResponses = 0;
            Reconnections = 0;
            QueueActions = 0;
            Disconnections = 0;
            MaxQueueActions = 0;
            ComunicationTaskServiced = 0;

            StatisticsStart = DateTime.Now;
            MaxTimeResponse = 0;
            MinTimeResponse = Double.MaxValue;
            TotalExtraTimeouts = 0;
        }

        public object Clone()
        {
            ChannelStatistics newstatistics = new ChannelStatistics();

            newstatistics.ChannelName = this.ChannelName;
            newstatistics.Connected = this.Connected;

            newstatistics.TotalDataSent = this.TotalDataSent;
            newstatistics.TotalDataReceived = this.TotalDataReceived;
            newstatistics.TotalRequests = this.TotalRequests;
            newstatistics.TotalTimeoutResponses = this.TotalTimeoutResponses;
            newstatistics.TotalResponses = this.TotalResponses;
            newstatistics.TotalGoodResponses = this.TotalGoodResponses;
            newstatistics.Reconnections = this.Reconnections;
            newstatistics.AverageTimeResponse = this.AverageTimeResponse;
            newstatistics.TotalBadResponses = this.TotalBadResponses;
            newstatistics.ConnectionStart = this.ConnectionStart;
            newstatistics.LastDisconnection = this.LastDisconnection;
            newstatistics.Disconnections = this.Disconnections;
            newstatistics.ComunicationTaskServiced = this.ComunicationTaskServiced;

            newstatistics.MaxQueueActions = this.MaxQueueActions;
            newstatistics.StatisticsStart = this.StatisticsStart;
            newstatistics.MinTimeResponse = this.MinTimeResponse;

            newstatistics.MaxTimeResponse = this.MaxTimeResponse;
            newstatistics.TotalExtraTimeouts = this.TotalExtraTimeouts;
            newstatistics.QueueActions = this.QueueActions;
            newstatistics.CreateInfo(this.Info);

            return newstatistics;
        }

        /// <summary>
        /// Converts the action's elapsed time to seconds and updates max, min, sum and count. The
        /// mean is recomputed from the sum and the count, so no separate division state is needed.
        /// Example: after two samples that total 0.75 s, a 250 ms action gives 0.25, N=3, sum=1.0
        /// and an average of about 0.333 s.
        /// </summary>
        internal void CalcAverageTime(Channel ch, IOAction action)
        {
            ch.Statistics.AverageTimeN++;

            Double date = ((Double)action.ElapsedTime.TotalMilliseconds) / 1000;

            if (date > MaxTimeResponse)
                MaxTimeResponse = date;

            if (date < MinTimeResponse)
                MinTimeResponse = date;

            ch.Statistics.AverageTimeSum += date;
            ch.Statistics.AverageTimeResponse = (ch.Statistics.AverageTimeSum) / (ch.Statistics.AverageTimeN);
        }        
    }
}
