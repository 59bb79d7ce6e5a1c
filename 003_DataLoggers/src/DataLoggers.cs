/*
 * Holds plotted data series and the record layout of PLC data loggers. A Track keeps PointF
 * samples sorted by X and widens its own X/Y limits on each AddData. While it is linked to a
 * chart, it also pushes the chart's axis ranges. Its time-weighted statistics are either
 * recomputed in full or updated per point from running sums. SpecialTrack keeps points with equal
 * X so that digital steps can be drawn. DataLogger builds a field type list from track descriptors
 * and works out the byte length of one record, and DataLoggerRecord holds one decoded record
 * ordered by time.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using LorleLor.Math;
using LorleLor.Serialization;

namespace DataLoggers
{
	/// <summary>
	/// Only the fields tagged BinSerializable carry an index for the serializer. The limits,
	/// statistics, running sums, Visible, PointMarkers and the chart link have none and are filled
	/// at run time by AddData and UpdateStatistic.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class Track : IEnumerable
	{
		public Track()
		{
			Points = new ArrayList(100);
			Color = Color.Blue;
			Name = "";
			Format = "{0:0.0}";
			EU = "";
			Remark = "";
			PointMarkers = Markers.NORMAL_MARKER;
			DigitalMode = false;
			ShowStatistic = false;
			Visible = true;
			MinDevToSample = 0.1f;
			
			// The minimums start at float.MaxValue and the maximums at float.MinValue, the most
			// negative float, so the first value compared replaces both.
			Min = +float.MaxValue;
			Max = +float.MinValue;
			LimitMinX = +float.MaxValue;
			LimitMaxX = +float.MinValue;
			m_sum = 0;
			m_sum2 = 0;
			Avg = 0;
			Dev = 0;
			LimitMinY = +float.MaxValue;
			LimitMaxY = +float.MinValue;
		}
		
		[BinSerializable(0)]
		public ArrayList Points;
		[BinSerializable(1)]
		public Color Color;
		[BinSerializable(2)]
		public float MinDevToSample;
		[BinSerializable(3)]
		public int Axis;
		[BinSerializable(4)]
		public String Name;
		[BinSerializable(5)]
		public String Remark;
		[BinSerializable(10)]
		public String Format;
		[BinSerializable(11)]
		public String EU;
		[BinSerializable(12)]
		public bool DigitalMode;
		[BinSerializable(13)]
		public bool ShowStatistic;

		/// <summary>
		/// AddData returns at once while this is null, so a track must be linked to a chart before
		/// any point is stored.
		/// </summary>
		internal Chart m_chart;
		public bool Visible;
		public float LimitMinX;
		public float LimitMaxX;
		public float LimitMinY;
		public float LimitMaxY;
		public float Avg;
		public float Min;
		public float Max;
		public float Dev;
		public enum Markers
		{
			NORMAL_MARKER,
			CROSS_MARKER,
			SQUARE_MARKER,
			CIRCLE_MARKER,
			TRIANGLE_MARKER
		};
		public Markers PointMarkers;
		/// <summary>
		/// Running weighted sums of Y and Y squared, used only by the incremental
		/// UpdateStatistic(x, y); the full recompute does not write them.
		/// </summary>
		private float m_sum;
		private float m_sum2;
		
		public object Tag;
		
		public override string ToString()
		{
			return Name;
		}
		
		public PointF this[int index]{
			get { return (PointF)Points[index]; }
		}
		
		/// <summary>
		/// Only the points and limits are reset; Min, Max, Avg, Dev and the running sums keep their
		/// old values.
		/// </summary>
		public void Clear()
		{
			Points.Clear();
			LimitMinX = +float.MaxValue;
			LimitMaxX = +float.MinValue;
			LimitMinY = +float.MaxValue;
			LimitMaxY = +float.MinValue;
		}
		
		/// <summary>
		/// An empty track returns 0, the same as a real last value of 0.
		/// </summary>
		public float LastYValue()
		{
			if (Points.Count==0)
				return 0;
			PointF p = (PointF)Points[Points.Count-1];
			return (float)p.Y;
		}

		public float LastXValue()
		{
			if (Points.Count==0)
				return 0;
			PointF p = (PointF)Points[Points.Count-1];
			return (float)p.X;
		}
		
		public int Samples()
		{
			return Points.Count;
		}

		public void UpdateStatistic()
		{
			if (Samples()==0) return;
			
			// Start from the first point, which the loop below does not visit.
			Min = ((PointF)Points[0]).Y;
			Max = ((PointF)Points[0]).Y;
			float sum = 0;
			float sum2 = 0;
			float X0 = ((PointF)Points[0]).X;
			float Y0 = ((PointF)Points[0]).Y;
			// XT is the span of every X passed to AddData since the last Clear, not only of the
			// stored points.
			float XT = LimitMaxX - LimitMinX;
			for (int i=1; i<Samples(); i++)
			{
				float X = ((PointF)Points[i]).X;
				float Y = ((PointF)Points[i]).Y;
				if (Y < Min) Min = Y;
				if (Y > Max) Max = Y;
				sum += Y * (X - X0);
				sum2 += Y*Y * (X - X0);
				X0 = X;
			}
			// Time-weighted mean: each Y is weighted by the X gap to the previous point, then
			// divided by the X span. Points (0,5),(1,2),(3,4) give sum 2*1 + 4*2 = 10 and XT 3, so
			// Avg is about 3.33. The first point's Y only sets X0 and never enters the sum. A zero X
			// span, such as a single point, gives the first Y as Avg and Dev 0.
			if (XT <= 0) { Avg = Y0; Dev = 0; return; }
			Avg = sum / XT;
			// This is the variance as the mean of Y squared minus the squared mean. Float rounding
			// can make it slightly negative, which the check below clamps to a Dev of 0.
			float StdDev = sum2 / XT - Avg * Avg;
			if (StdDev>=0)
				Dev = (float)Math.Sqrt(StdDev);
			else
				Dev = 0;
		}
		
		/// <summary>
		/// This is the incremental form of UpdateStatistic and is meant to be called right after
		/// AddData with the same x and y. It takes Points[Count-2] as the previous point, so it
		/// matches the full version only when x is the largest X. Continuing (0,5),(1,2): m_sum is
		/// 2, adding (3,4) makes it 2 + 4*2 = 10, and with XT 3 Avg is about 3.33. With no points,
		/// Points[0] throws and the catch only sets Dev to 0.
		/// </summary>
		public void UpdateStatistic(float x, float y)
		{
			try {
			if (Samples()<=1) {
				PointF p = (PointF)Points[0];
				m_sum = 0;
				m_sum2 = 0;
				Dev = 0;
				Avg = p.Y;
				Min = p.Y;
				Max = p.Y;
				return;
			}
			
			PointF point0 = (PointF)Points[Points.Count-2];
			float x0 = point0.X;
			float y0 = point0.Y;
			
			m_sum  += y   * (x - x0);
			m_sum2 += y*y * (x - x0);
			if (y < Min) Min = y;
			if (y > Max) Max = y;
			
			float XT = LimitMaxX - LimitMinX;
			// When the X span is zero, Avg and Dev keep their previous values.
			if (XT > 0) {
				Avg = m_sum / XT;
				float StdDev = (float)(m_sum2 / XT - Avg * Avg);
				if (StdDev>=0)
					Dev = (float)Math.Sqrt(StdDev);
				else
					Dev = 0;
			}
			} catch {
				Dev=0;
			}
			
		}
		
		/// <summary>
		/// The limits are widened before the duplicate check, so a rejected point still counts
		/// toward them. After the sort, the last element has the largest X. A new x equal to that X
		/// is dropped, so the first value stored at that X stays.
		/// </summary>
		public virtual void AddData(float x, float y)
		{
			if (m_chart==null) return;
			
			if (x<+LimitMinX) LimitMinX = x;
			if (x>+LimitMaxX) LimitMaxX = x;
			if (y<+LimitMinY) LimitMinY = y;
			if (y>+LimitMaxY) LimitMaxY = y;

			PointF lastpoint;
			if (Points.Count > 0) {
				lastpoint = (PointF)Points[Points.Count-1];
			} else {
				lastpoint = new PointF(x,y);
			}
			
			if (Points.Count > 0 && lastpoint.X != x) {
				Points.Add(new PointF(x, y));
			} else {
				if (Points.Count==0)
					Points.Add(new PointF(x, y));
			}
			
			// With autoscale the X range only grows. With scrolling the window keeps its width and
			// moves so that x is its right edge: a window of 0..10 and x 12 become 2..12.
			if (m_chart.XAutoscale)
			{
				if (x > m_chart.XmaxValue) m_chart.XmaxValue = x;
				if (x < m_chart.XminValue) m_chart.XminValue = x;
			}
			else if (m_chart.XScroll)
			{
				float interval = m_chart.XmaxValue - m_chart.XminValue;
				if (x>m_chart.XmaxValue)
				{
					m_chart.XmaxValue = x;
					m_chart.XminValue = x-interval;
				}
			}
			
			// Only Axis 0 and 1 drive a chart Y range. Any other value adjusts no Y scale.
			if (Axis==0)
			{
				if (m_chart.Y1Autoscale)
				{
					if (y > m_chart.Y1maxValue) m_chart.Y1maxValue = y;
					if (y < m_chart.Y1minValue) m_chart.Y1minValue = y;
				}
			}
			if (Axis==1)
			{
				if (m_chart.Y2Autoscale)
				{
					if (y > m_chart.Y2maxValue) m_chart.Y2maxValue = y;
					if (y < m_chart.Y2minValue) m_chart.Y2minValue = y;
				}
			}
			// Points that arrive out of order are put back into X order here, so the indexer and
			// LastXValue see sorted data.
			Points.Sort(new PointFComparer());
		}

		// IEnumerable Members
		public IEnumerator GetEnumerator()
		{
			return new TrackEnumerator(this);
		}
	}
	
	[FileVersion("CFG_V01")]
	public class SpecialTrack : Track
	{
		public SpecialTrack()
		{
		}
		
		/// <summary>
		/// true is stored as Y 1 and false as Y 0.
		/// </summary>
		public void AddData(float x, bool start)
		{
			int yy = 0;
			if (start) yy = 1;
			AddData(x, yy);
		}
		
		/// <summary>
		/// Unlike Track.AddData, every point is kept, even when its X repeats, so that an on/off
		/// change can sit at one X. The sort by X is followed by Sort(), which orders equal-X
		/// pairs.
		/// </summary>
		public override void AddData(float x, float y)
		{
			if (m_chart==null) return;
			
			if (x<+LimitMinX) LimitMinX = x;
			if (x>+LimitMaxX) LimitMaxX = x;
			if (y<+LimitMinY) LimitMinY = y;
			if (y>+LimitMaxY) LimitMaxY = y;
			
			PointF lastpoint;
			if (Points.Count > 0)
				lastpoint = (PointF)Points[Points.Count-1];
			else
				lastpoint = new PointF(x,y);
			
				Points.Add(new PointF(x, y));

			if (m_chart.XAutoscale)
			{
				if (x > m_chart.XmaxValue) m_chart.XmaxValue = x;
				if (x < m_chart.XminValue) m_chart.XminValue = x;
			}
			else if (m_chart.XScroll)
			{
				float interval = m_chart.XmaxValue - m_chart.XminValue;
				if (x>m_chart.XmaxValue)
				{
					m_chart.XmaxValue = x;
					m_chart.XminValue = x-interval;
				}
			}
			
			if (Axis==0)
			{
				if (m_chart.Y1Autoscale)
				{
					if (y > m_chart.Y1maxValue) m_chart.Y1maxValue = y;
					if (y < m_chart.Y1minValue) m_chart.Y1minValue = y;
				}
			}
			if (Axis==1)
			{
				if (m_chart.Y2Autoscale)
				{
					if (y > m_chart.Y2maxValue) m_chart.Y2maxValue = y;
					if (y < m_chart.Y2minValue) m_chart.Y2minValue = y;
				}
			}
			Points.Sort(new SpecialPointFComparer());
			this.Sort();
		}
		
		public void Sort()
		{
			Sort(this.Points);
		}
		
		/// <summary>
		/// One pass swaps neighbours with equal X when a Y of exactly 0 comes right before a Y of
		/// exactly 1. At X 5, (5,0),(5,1) becomes (5,1),(5,0). Longer runs with the same X are only
		/// partly reordered.
		/// </summary>
		public static void Sort(ArrayList Points)
		{
			for (int i=0; i<Points.Count-1; i++)
			{
				if (((PointF)Points[i]).X == ((PointF)Points[i+1]).X)
				{
					if (((PointF)Points[i]).Y == 0)
					{
						if (((PointF)Points[i+1]).Y == 1)
						{
							PointF p = (PointF)Points[i+1];
							Points[i+1] = Points[i];
							Points[i] = p;
						}
					}
				}
			}
		}
	}
	
	/// <summary>
	/// Orders points by X alone, the same as PointFComparer. Equal X compares as 0, which leaves
	/// the pairs for SpecialTrack.Sort to order.
	/// </summary>
	public class SpecialPointFComparer : IComparer
	{
		
		#region IComparer Members

		public int Compare(object x, object y)
		{
			if (((PointF)x).X > ((PointF)y).X)
				return 1;
			if (((PointF)x).X < ((PointF)y).X)
				return -1;
			return 0;
		}

		#endregion
	}
	
	/// <summary>
	/// Walks the ArrayList that the track held when the enumerator was built. Reading Current
	/// before the first MoveNext uses index -1 and throws.
	/// </summary>
	public class TrackEnumerator : IEnumerator
	{
		ArrayList m_points;
		int m_index;
		public TrackEnumerator(Track track)
		{
			this.m_points = track.Points;
			this.Reset();
		}
		public void Reset() {
			m_index = -1;
		}
		public object Current {
			get { return m_points[m_index]; }
		}
		public bool MoveNext() {
			m_index++;
			if (m_index>=m_points.Count)
				return false;
			return true;
		}
	}
	
	public class PointFComparer : IComparer
	{
		
		public int Compare(object x, object y)
		{
			if (((PointF)x).X > ((PointF)y).X)
				return 1;
			if (((PointF)x).X < ((PointF)y).X)
				return -1;
			return 0;
		}

	}

	/// <summary>
	/// Fields[0] is the BYTE record type and Fields[1] the time field, DATETIME or UINT. Each later
	/// entry is the type of one track, which is why the track helpers below offset by 2.
	/// </summary>
	public class DataLogger
	{
		public int PLCCode;
		public int IndexAddress;
		public int DataAddress;
		public int Size;
		public int RecordLen;
		public bool Filled;
		/// <summary>
		/// At least three fields are needed, so a logger with no tracks reports false.
		/// </summary>
		public bool HasDateTimeField
		{
			get {
				if (Fields!=null && Fields.Length>=3) {
					if (Fields[1]=="DATETIME")
						return true;
					else
						return false;
				} else
					return false;
			}
		}
		public int SamplingTime;
		
		public string[] Fields;
		/// <summary>
		/// i is the zero-based track index. It is not checked, so a value outside 0..TracksCount-1
		/// throws.
		/// </summary>
		public string TrackType(int i)
		{
			if (Fields!=null)
				return Fields[i+2];
			return "";
		}
		
		public int TracksCount
		{
			get{
				if (Fields!=null)
					return Fields.Length - 2;
				return 0;
			}
		}
		
		public List<TrackDescriptor> TrackDescriptors;
		
		public class TrackDescriptor
		{
			public string Name;
			public string Remark;
			public string Format;
			public string EU;
			public string Formula;
			public string Type;
			public Color Color;
			
			public bool IsDigital
			{
				get { return Type=="BOOL"; }
			}
			
			public TrackDescriptor()
			{
				Name = "Track";
				Type = "INT";
				Remark = "";
				Format = "";
				Formula = "";
				EU = "";
				Color = Color.White;
			}
			
			public string GetFormat()
			{
				if (Format=="")
					return "{0}";
				else
					return Format;
			}
			/// <summary>
			/// With no format the EU value uses its default ToString; otherwise the format string
			/// is applied as in GetFormat.
			/// </summary>
			public string FormatValue(double val)
			{
				if (Format=="")
					return EUValue(val).ToString();
				else
					return String.Format(Format,EUValue(val));
			}
			/// <summary>
			/// Digital tracks collapse any non-zero raw value to 1. For other tracks, the raw value
			/// is bound to the variable Me before Formula is evaluated, and an empty Formula
			/// returns it unchanged.
			/// </summary>
			public double EUValue(double val)
			{
				if (IsDigital) {
					if (val==0)
						return 0;
					else
						return 1;
				} else {
					if (Formula=="")
						return val;
					DoubleParser p = new DoubleParser();
					p.AddVariable("Me",val);
					return p.Evaluate(Formula);					
				}
			}
		}
		
		/// <summary>
		/// For example, dateTimeType true with descriptors of type INT and BOOL gives
		/// BYTE,DATETIME,INT,BOOL, and RecordLen is 1+6+3+1 = 11. The limit of 3 to 7 fields allows
		/// 1 to 5 tracks. Zero or more than five descriptors, or any unknown type name, throw
		/// ApplicationException.
		/// </summary>
		public DataLogger(bool dateTimeType, List<TrackDescriptor> trackdescriptors)
		{
			SamplingTime = 1000;
			RecordLen = 0;
			Filled = true;
			string flds = "BYTE";
			if (dateTimeType)
				flds += ",DATETIME";
			else
				flds += ",UINT";
			foreach(TrackDescriptor t in trackdescriptors) {
				flds += "," + t.Type;
			}
			string[] fields = flds.Split(',');
			if ( fields.Length >= 3 && fields.Length <= 7)
			{
				int pos = 0;
				Fields = new string[fields.Length];
				// The caller's list is kept by reference, not copied.
				this.TrackDescriptors = trackdescriptors;
				foreach (string f in fields)
				{
					Fields[pos++] = f.ToUpper();
					switch (f.ToUpper())
					{
						case "BOOL":
							RecordLen += 1;
							break;
                        case "BYTE":
                            RecordLen += 1;
                            break;
                        case "DATETIME":
                            RecordLen += 6;
                            break;
                        case "SHORT":
                            RecordLen += 2;
                            break;
                        case "INT":
                            RecordLen += 3;
                            break;
                        case "LONG":
                            RecordLen += 4;
                            break;
                        case "SBYTE":
                        case "SIGNED_BYTE":
                            RecordLen += 1;
                            break;
                        case "USHORT":
                            RecordLen += 2;
                            break;
                        case "UNSIGNED_SHORT":
                            RecordLen += 2;
                            break;
                        case "UINT":
                        case "UNSIGNED_INT":
                            RecordLen += 3;
                            break;
                        case "ULONG":
                        case "UNSIGNED_LONG":
                            RecordLen += 4;
                            break;
                        default:
                        	throw new ApplicationException();
					}
				}
			} else
				throw new ApplicationException();
		}
		
		
		
		
		
		
		public class DataLoggerRecord : IComparable
		{
			public DataLogger DataLogger;
			
			public enum RecordTypes
			{
				SAMPLE = 0xA0,
				POWER_UP = 0xA2,
				POWER_DOWN = 0xA1,
				WATCHDOG = 0xA3,
				RUN = 0xA5,
				STOP = 0xA4,
				ENDARRAY = 0
			}
			
			public RecordTypes Type;
			/// <summary>
			/// A boxed DateTime when the logger has a DATETIME field, otherwise a boxed int.
			/// Milliseconds and CompareTo cast according to this.
			/// </summary>
			public object Time;
			
			public double[] Values;
			
			public DataLoggerRecord(DataLogger datalogger)
			{
				this.DataLogger = datalogger;
				// One value for each track, by the same rule as TracksCount; the two leading
				// fields hold no value.
				this.Values = new double[datalogger.Fields.Length-2];
			}
			
			/// <summary>
			/// ENDARRAY and any unlisted code give an empty string.
			/// </summary>
			public string GetTypeString()
			{
				switch (Type)
				{
					case RecordTypes.SAMPLE: return "S";
					case RecordTypes.RUN: return "Run";
					case RecordTypes.STOP: return "Stop";
					case RecordTypes.POWER_DOWN: return "PDW";
					case RecordTypes.POWER_UP: return "PUP";
					case RecordTypes.WATCHDOG: return "WDT";
					default: return "";
				}
			}
			
			/// <summary>
			/// For int times the value itself is returned and startdate is ignored.
			/// </summary>
			public double Milliseconds(DateTime startdate)
			{
				if (Time is DateTime)
					return ((DateTime)Time).Subtract(startdate).TotalMilliseconds;
				else
					return (int)Time;
			}
			
			/// <summary>
			/// Both records must hold the same kind of Time, since the other record is cast to
			/// match this one.
			/// </summary>
			public int CompareTo(Object obj)
			{
				if (Time is DateTime)
					return DateTime.Compare((DateTime)Time, (DateTime)((DataLoggerRecord)obj).Time)     ;
				else
				{
					if ((int)Time>(int)((DataLoggerRecord)obj).Time)
						return 1;
					else
						if ((int)Time<(int)((DataLoggerRecord)obj).Time)
							return -1;
					return 0;
				}
			}
		}
	}
	
}
