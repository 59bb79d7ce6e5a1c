using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using LorleLor;
using LorleLor.Serialization;



namespace RalroVio.Controls
{
	// File version for CFG usage...
	[FileVersion("CFG_V01")]
	public class Track : IEnumerable
	{
		public enum Markers
		{
			NORMAL_MARKER = 0,
			CROSS_MARKER = 1,
			SQUARE_MARKER = 2,
			CIRCLE_MARKER = 3,
			TRIANGLE_MARKER = 4
		}

		[BinSerializable(0)]
		public ArrayList	Points;				// ArrayList of PointF points
		[BinSerializable(1)]
		public Color		Color = Color.Blue;	// Colore with which draw
		[BinSerializable(2)]
		public float		MinDevToSample;		// Minimum distance between samples
		[BinSerializable(3)]
		public int			Axis;		// Side to draw: 0=Left 1=Right
		[BinSerializable(4)]
		public string		Name = "";	// Name to display in the Legend (off if empty)
		[BinSerializable(5)]
		public string		Remark = "";	// Usata per testo off-track
		[BinSerializable(10)]
		public string		Format = "{0:0.0}";
		[BinSerializable(11)]
		public string		EU = "";
		[BinSerializable(12)]
		public bool			DigitalMode = false;
		[BinSerializable(13)]
		public bool			ShowStatistic = false;
		// Local usage
		internal Chart		m_chart;

		public bool			Visible = true;

		public float		LimitMinX;
		public float		LimitMaxX;
		public float		LimitMinY;
		public float		LimitMaxY;

		public float			Avg;
		public float			Min;
		public float			Max;
		public float			Dev;

		private float		m_sum=0;
		private float		m_sum2=0;

		public Markers		PointMarkers = Markers.NORMAL_MARKER;

		[NonSerialized()]
		public object Tag;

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

			MinDevToSample = (float)0.1;
			Min = float.MaxValue;
			Max = float.MinValue;
			LimitMinX = float.MaxValue;
			LimitMaxX = float.MinValue;
			m_sum=0;
			m_sum2=0;
			Avg = 0;
			Dev = 0;
			LimitMinY = float.MaxValue;
			LimitMaxY = float.MinValue;
		}

		public override string ToString()
		{
			return Name;
		}

		public PointF this[int index]
		{
			get 
			{
				return (PointF)Points[index];
			}
		}

		public void Clear()
		{
			Points.Clear();
			LimitMinX = float.MaxValue;
			LimitMaxX = float.MinValue;
			LimitMinY = float.MaxValue;
			LimitMaxY = float.MinValue;
		}

		public float LastYValue()
		{
			if (Points.Count == 0) return 0;
			PointF pt = (PointF)Points[Points.Count-1];
			return pt.Y;
		}

		public float LastXValue()
		{
			if (Points.Count == 0) return 0;
			PointF pt = (PointF)Points[Points.Count-1];
			return pt.X;
		}

		public int Samples()
		{
			return Points.Count;
		}


		/// <summary>
		/// Recomputes Min, Max, Avg and Dev from every stored point, using the X limits as the
		/// span. Does nothing on an empty track.
		/// </summary>
		public void UpdateStatistic()
		{
			if (Samples() == 0) return;
			// Min and Max start from the first point because the loop starts at index 1.
			Min = ((PointF)Points[0]).Y;
			Max = ((PointF)Points[0]).Y;
			float s=0;
			float s2=0;

			float x, y;
			float px = ((PointF)Points[0]).X;
			float py = ((PointF)Points[0]).Y;	// this value is not used
			float dx;

			dx = LimitMaxX - LimitMinX;

			for(int i=1; i<Samples(); i++)
			{
				x = ((PointF)Points[i]).X;
				y = ((PointF)Points[i]).Y;
				if (y < Min) Min = y;
				if (y > Max) Max = y;
				s += y * (x - px);
				s2 += y*y * (x - px);
				px = x;
				py = y;
			}
			// Average is time-weighted: each sample's Y is weighted by the time since the previous
			// sample, and the first sample gets no weight. Example: points (0,5),(2,10),(3,4) give
			// s = 10*2 + 4*1 = 24 and, with limits 0..3, Avg = 24/3 = 8. When LimitMaxX equals
			// LimitMinX, Avg is the first point's Y and Dev is 0.
			if (dx <= 0)
			{
				Avg = ((PointF)Points[0]).Y;
				Dev = 0;
				return;
			}
			Avg = s / dx;
			// Variance is E[y²] minus Avg²; float rounding can make it slightly negative, so
			// negatives give Dev 0.
			float ret = (float)(s2 / dx - Avg*Avg);
			if (ret >= 0)
				Dev = (float)Math.Sqrt(ret);
			else
				Dev = 0;
		}

		// Cumulative statistic
		public void UpdateStatistic(float x, float y)
		{
			float px;
			float py;	// this value is not used
			try
			{
				// With a single sample, min and max equal the channel value
				// at that time and the standard deviation is 0.
				if (Samples() <= 1)
				{
					// With no points yet this index throws and the catch below sets Dev to 0; the
					// other statistics keep their values.
					PointF p = (PointF)Points[0];
					m_sum = 0;
					m_sum2 = 0;
					Dev = 0;
					Avg = p.Y;
					Min = p.Y;
					Max = p.Y;
					return;
				}

				// The new point must already be in Points and be the last entry, so Count-2 is its
				// predecessor. After sorting, an out-of-order X is not last and the sums go wrong.
				PointF lp = (PointF)Points[Points.Count-2];
				px = lp.X;
				py = lp.Y;

				// Here, x,y are the lastest added point
				m_sum += y * (x - px);
				m_sum2 += y*y * (x - px);
				if (y < Min) Min = y;
				if (y > Max) Max = y;

				// Using real time length from the start of chart
				// In this way we can start a log at T=5000 and still
				// get a correct average.
				float dx;
				// The span runs from the earliest X ever added, not from zero, so a log that
				// starts at T=5000 still averages correctly.
				dx = LimitMaxX - LimitMinX;
				if (dx > 0)
				{
					Avg = m_sum / dx;
					float ret = (float)(m_sum2/dx - Avg*Avg);
					if (ret >= 0)
						Dev = (float)Math.Sqrt(ret);
					else
						Dev = 0;
				}
			}
			catch
			{
				Dev = 0;
			}		
		}

		/// <summary>
		/// Widens this track's X and Y limits, stores the point unless its X equals the last
		/// point's X, then grows or scrolls the chart axes. Does nothing until the track belongs to
		/// a chart.
		/// </summary>
		public void AddData(float x, float y)
		{
			if (m_chart == null) return;

			// mem per ogni track quanto vale il suo max o min sulla x e sulla y
			if (x < LimitMinX)
				LimitMinX = x;
			
			// The limits grow even when the point is rejected as a duplicate X.
			if (x > LimitMaxX)
				LimitMaxX = x;
	
			if (y < LimitMinY)
				LimitMinY = y;

			if (y > LimitMaxY)
				LimitMaxY = y;
			
			PointF pa;
			if (Points.Count > 0)
			{
				pa = (PointF) Points[Points.Count-1];
			}
			else
				pa = new PointF(x, y);

			// Don't add point if it has the same X as the last point, unless it is the first point
			if (Points.Count > 0 && pa.X != x)
				Points.Add(new PointF(x, y));
			else if (Points.Count == 0)
				Points.Add(new PointF(x, y));

			// minimo e massimo valore del tempo, per poter fare lo zoom
			if (m_chart.XAutoscale == true)								// if the autoscale is selected
			{
				if (x > m_chart.XmaxValue)		// equivale a dire:    x > chart valore massimo del tempo
					m_chart.XmaxValue = x;
			
				if (x < m_chart.XminValue)		// equivale a dire:    x < chart valore minimo del tempo
					m_chart.XminValue = x;
			}
			else if (m_chart.XScroll)
			{
				// In scroll mode the window width stays fixed: with 0..60 and x = 75 the window
				// becomes 15..75.
				float dt = m_chart.XmaxValue - m_chart.XminValue;
				if (x > m_chart.XmaxValue)		// equivale a dire:    x > chart valore massimo del tempo
				{
					m_chart.XmaxValue = x;
					m_chart.XminValue = x - dt;
				}
			}

			// creo le stesse condizioni, ma per il valore di y
			if (Axis == 0 && m_chart.Y1Autoscale == true)
			{
				if (y > m_chart.Y1maxValue)
					m_chart.Y1maxValue = y;

				if (y < m_chart.Y1minValue)
					m_chart.Y1minValue = y;
			}
			else if ((Axis == 1) && (m_chart.Y2Autoscale == true))
			{
				if (y > m_chart.Y2maxValue)
					m_chart.Y2maxValue = y;

				if (y < m_chart.Y2minValue)
					m_chart.Y2minValue = y;
			}
			// Keeps Points ordered by X, which the statistics and the last-point duplicate check
			// rely on.
			Points.Sort(new RalroVio.Controls.PointFComparer());
		}

		public IEnumerator GetEnumerator()
		{
			return new TrackEnumerator(this);
		}



	}

	// File version for CFG usage...
	[FileVersion("CFG_V01")]
	public class SpecialTrack : Track
	{
		public SpecialTrack()
		{

		}

		// x = time, start=true->Green; start=false->Red 
		public void AddData(float x, bool start)
		{
			// true is stored as 1 and false as 0.
			base.AddData(x, start?1:0);
		}
	}

	/// <summary>
	/// Reads the list live, so changing the track while enumerating changes what is returned.
	/// </summary>
	public class TrackEnumerator : IEnumerator
	{
		ArrayList m_points;
		int	m_index;

		public TrackEnumerator(Track track)
		{
			m_points = track.Points;
			Reset();
		}

		public void Reset()
		{
			m_index = -1;
		}

		public object Current
		{
			get
			{
				return m_points[m_index];
			}
		}

		public bool MoveNext()
		{
			m_index++;
			if (m_index >= m_points.Count)
				return false;
			return true;
		}
	}

	public class PointFComparer: IComparer
	{
		public PointFComparer()
		{
		}
		public int Compare(object x, object y)
		{
			// Orders only by X; points with equal X compare as equal.
			if (((PointF)x).X > ((PointF)y).X) return 1;
			if (((PointF)x).X < ((PointF)y).X) return -1;
			return 0;
		}
	}
}
