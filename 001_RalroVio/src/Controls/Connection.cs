/*
 * Models one wire as a polyline in Wire that starts either at a pin or on another connection; in
 * the second case it is a branch listed in that connection's Connections, with StartConnection
 * pointing back. A wire is begun by AddStartPointFromPin or AddStartPointFromConnection and grown
 * by AddPoint. It is finished by AddEndPointToPin or AddEndPointToConnection, which assign an ID
 * and call Orthogonalize and Optimize to keep segments axis-aligned with doubled end points.
 * m_selected keeps one bit per point, bit i marking the segment from point i to i+1, and is
 * resized with Wire. Only IDs, Connected and the points are marked BinSerializable, so
 * CompleteDeserialize, LinkToPins and CompleteClone rebuild the pin and parent links from IDs.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using LorleLor.Serialization;


namespace RalroVio.Controls
{
	[FileVersion("CFG_V01")] 
	public class Connection
	{
		[BinSerializable(1)] public int ID;
		[BinSerializable(2)] public int StartConnectionID;
		[BinSerializable(3)] public System.Drawing.Point[] Wire;
		[BinSerializable(4)] public bool Connected;
		public bool PasteElaboration = false;
		public bool StartPasteElaboration = false;
		internal System.Collections.BitArray m_selected;
		public int oldID;

		/// <summary>
		/// Setting a pin also records its ID for serialization; setting null leaves the previous
		/// StartPinID as it was.
		/// </summary>
		public Pin StartPin
		{
			get { return m_startPin;}
			set 
			{ 
				m_startPin = value;
				if (value != null)
				{
					m_startPinID = value.ID;
				}
			}
		}

		[BinSerializable(100)] 
		public int StartPinID
		{
			get { return m_startPinID;}
			set 
			{ 
				m_startPinID = value;
			}
		}

		public Pin EndPin
		{
			get { return m_endPin;}
			set 
			{ 
				m_endPin = value;
				if (value != null)
				{
					m_endPinID = value.ID;
				}
			} 
		}

		[BinSerializable(101)] 
		public int EndPinID
		{
			get { return m_endPinID;}
			set 
			{ 
				m_endPinID = value;
			} 
		}

		public Connection StartConnection = null;
		public System.Collections.ArrayList Connections = null;

		private Pin m_startPin = null;
		private Pin m_endPin = null;
		private int m_startPinID = 0;
		private int m_endPinID = 0;
		/// <summary>
		/// False when the wire ends on another connection rather than a pin; DrawJunction then puts
		/// a dot on the last point.
		/// </summary>
		public bool EndToPin = true;

		/// <summary>
		/// Walks up the StartConnection chain to the first wire that starts at a pin, so every
		/// branch reports the pin feeding its tree.
		/// </summary>
		public Pin FindStartPin
		{
			get
			{
				if (StartFromPin)
				{
					return StartPin;
				}

				return StartConnection.FindStartPin;
			}
		}

		public bool StartFromPin
		{
			get { return StartPin != null; }
		}

		/// <summary>
		/// Scans points 0 to Length-2; the last point is skipped, but Optimize leaves it equal to
		/// the point before it.
		/// </summary>
		public Rectangle Rectangle
		{
			get
			{
				int minX = Wire[0].X;
				int maxX = Wire[0].X;
				int minY = Wire[0].Y;
				int maxY = Wire[0].Y;

				for (int j = 1; j < Wire.Length - 1; j++)
				{
					if (Wire[j].X < minX)
					{
						minX = Wire[j].X;
					}
					if (Wire[j].X > maxX)
					{
						maxX = Wire[j].X;
					}
					if (Wire[j].Y < minY)
					{
						minY = Wire[j].Y;
					}
					if (Wire[j].Y > maxY)
					{
						maxY = Wire[j].Y;
					}
				}

				return new Rectangle(minX, minY, maxX - minX, maxY - minY);
			}
		}

		/// <summary>
		/// Same upward walk as FindStartPin: a branch takes its type from the wire it hangs on.
		/// </summary>
		public Pin.Types Type
		{
			get
			{
				if (StartFromPin)
				{
					return StartPin.Type;
				}
				else
				{
					return StartConnection.Type;
				}
			}
		}

		public void SetSelected(int n, bool value)
		{
			m_selected[n] = value;
		}

		public bool GetSelected(int n)
		{
			return m_selected[n];
		}

		public System.Drawing.Point LastPoint
		{
			get { return Wire[Wire.Length - 1]; }
		}

		public System.Drawing.Point FirstPoint
		{
			get { return Wire[0]; }
		}

		public Connection()
		{
			Wire = null;
			EndToPin = true;
			m_selected = new System.Collections.BitArray(0);
			Connections = new System.Collections.ArrayList(2);
			PasteElaboration = false;
			StartPasteElaboration = false;
		}

		public void Paint(System.Drawing.Graphics gc, Connection selectedConnection, float zoom, bool dashstyle)
		{
				using (System.Drawing.Pen pen = new Pen(Color.Black))
				{
					// Arrays (any ARRAY bit) and structures (all STRUCTURE bits) get a thick line;
					// widths are divided by zoom, so a Graphics scaled by zoom draws them at 3 and
					// 1 units.
					if ((this.Type & Pin.Types.ARRAY) != 0)
					{
						pen.Width = 3.0f / zoom;
					}
					else if ((this.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
					{
						pen.Width = 3.0f / zoom;
					}

					else
					{
						pen.Width = 1.0f / zoom;
					}

					// Only the low four bits of Type pick the colour.
					pen.Color = RalroVio.Controls.Pin.TypeColors[(int)this.Type & 0x0F];
					pen.DashStyle = DashStyle.Solid;

					if (selectedConnection == this)
					{
						pen.Color = Color.Black;
					}

					if (dashstyle)
					{
						pen.DashStyle = DashStyle.Dash;
					}

					gc.DrawLines(pen, this.Wire);

					// A thin white line over the thick one draws arrays as a hollow double line;
					// structures get the same, but dashed.
					if ((this.Type & Pin.Types.ARRAY) != 0)
					{
						pen.Width = 1.0f / zoom;
						pen.Color = Color.White;
						gc.DrawLines(pen, this.Wire);
					}
					if ((this.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
					{
						pen.Width = 1.0f / zoom;
						pen.Color = Color.White;
						pen.DashStyle = DashStyle.Dash;
						gc.DrawLines(pen, this.Wire);
					}

					this.DrawJunction(gc);
				}
		}

		#region Metodi pubblici
		/// <summary>
		/// Sets bits 0 and 1 of each direct branch; this connection's own bits are not touched.
		/// </summary>
		internal void Select(bool select)
		{
			foreach(Connection connection in Connections)
			{
				connection.SetSelected(0,select);
				connection.SetSelected(1,select);
			}
		}

		/// <summary>
		/// Frees both end pins and drops the branch list; the branches keep their StartConnection
		/// reference.
		/// </summary>
		public void Delete() 
		{
			if (StartPin != null)
			{
				StartPin.Connected = false;
			}
			if (EndPin != null)
			{
				EndPin.Connected = false;
			}
			this.Connections.Clear();
		}

		public void AddConnection(Connection connection)
		{
			this.Connections.Add(connection);
			connection.StartConnection = this;
		}


		public void Clear()
		{
			if (StartPin != null)
			{
				StartPin.Connected = false;
			}
			if (this.EndPin != null)
			{
				this.EndPin.Connected = false;
			}
		}

		public bool ExistLineSelected()
		{
			for (int i = 0 ; i < this.m_selected.Length; i++)
			{
				if (m_selected[i]) return true;
			}
			return false;
		}

		public void ClearSelection()
		{
			m_selected.SetAll(false);
		}

		public void SelectAll()
		{
			m_selected.SetAll(true);
		}

		public void Optimize()
		{
			// First pass: drops a point equal to its successor, for indices 1 to Length-2, so
			// point 0 and the last point are never removed here.
			int j = 1;
			for(;j < Wire.Length - 1;j++)
			{
				if (Wire[j].X == Wire[j + 1].X & Wire[j].Y == Wire[j + 1].Y)
				{
					RemovePointToArray(j);
				}
			}
			// Second pass, only for wires of more than four points: when points j and j+2 share a
			// Y or an X (but not both), point j+1 goes and the scan restarts from index 0. For
			// (0,0), (10,0), (20,0), the middle point is removed.
			if (Wire.Length > 4)
			{
				j = 1;
				while(j < Wire.Length - 2)
				{
					if (Wire[j].Y == Wire[j + 2].Y & Wire[j].X != Wire[j + 2].X)
					{
						RemovePointToArray(j + 1);
						j = 0;
					}
					else if (Wire[j].X == Wire[j + 2].X & Wire[j].Y != Wire[j + 2].Y)
					{
						RemovePointToArray(j + 1);
						j = 0;
					}
					else
					{
						j++;
					}
				}
			}
			// Restores the doubled first and last points that the first pass may have merged.
			this.DuplicateFirstLastPoint();
		}

		/// <summary>
		/// Keeps point 0 equal to point 1 and the last point equal to the one before it, and copies
		/// the neighbour's selection bit. InsertPointToArray with n = 0 inserts after index 0,
		/// which creates that pair.
		/// </summary>
		public void DuplicateFirstLastPoint()
		{
			if (Wire[Wire.Length - 1] != Wire[Wire.Length - 2])
			{
				AddPointToArray(Wire[Wire.Length - 1].X, Wire[Wire.Length - 1].Y);
				SetSelected(Wire.Length - 1, GetSelected(Wire.Length - 2));
			}
			if(Wire[0] != Wire[1])
			{
				InsertPointToArray(Wire[0].X, Wire[0].Y, 0);
				SetSelected(0, GetSelected(1));
			}
			
			Console.WriteLine("Optimize");
			for (int x = 0;x<Wire.Length;x++)
			{
				Console.WriteLine(this.GetSelected(x));
			}
		}
		
		
		/// <summary>
		/// For a branch, keeps the first point on the parent wire. If the point lies on no parent
		/// segment, it jumps to the nearest parent vertex among indices 0 to Length-2, and the wire
		/// is then squared and optimized again. A wire that starts at a pin is left as it is.
		/// </summary>
		public void OptimizeFirstPoint()
		{

			if(StartFromPin == false)
			{
				double distance = Math.Pow(StartConnection.Wire[0].X - FirstPoint.X, 2) + Math.Pow(StartConnection.Wire[0].Y-FirstPoint.Y,2);
				double old_distance = distance;
				int n = 0;
				bool p_ok = false;
				for(int i = 0;i < StartConnection.Wire.Length - 1;i++)
				{
					old_distance = Math.Pow(StartConnection.Wire[i].X - FirstPoint.X, 2) + Math.Pow(StartConnection.Wire[i].Y-FirstPoint.Y,2);
					if(old_distance < distance)
					{
						n = i;
						distance = old_distance;
					}

					// The range test orders the ends of each segment, so a segment matches
					// whichever way it was drawn.
					if(Math.Min(StartConnection.Wire[i].X, StartConnection.Wire[i + 1].X) <= FirstPoint.X &&
						FirstPoint.X <= Math.Max(StartConnection.Wire[i].X, StartConnection.Wire[i + 1].X) &&
						StartConnection.Wire[i].Y == FirstPoint.Y ||
						Math.Min(StartConnection.Wire[i].Y, StartConnection.Wire[i + 1].Y) <= FirstPoint.Y &&
						FirstPoint.Y <= Math.Max(StartConnection.Wire[i].Y, StartConnection.Wire[i + 1].Y) &&
						StartConnection.Wire[i].X == FirstPoint.X)
					{
						p_ok = true;
						break;
					}
				}
				if(p_ok == false)
				{
					Wire[0].X = StartConnection.Wire[n].X;
					Wire[0].Y = StartConnection.Wire[n].Y;
				}
				this.Orthogonalize();
				this.Optimize();
			}
		}

		/// <summary>
		/// Optimize runs first so that points 0 and 1 are the doubled start; both are shifted
		/// together, and the calls after the shift square off and re-double the start.
		/// </summary>
		public void MoveFirstPoint(int dx, int dy)
		{
			this.Optimize();
			Wire[0].Offset(dx,dy);
			Wire[1].Offset(dx,dy);
			this.Orthogonalize();
			this.Optimize();
		}

		/// <summary>
		/// Points 0 and Length-1 never move, so pinned ends stay in place. A diagonal segment from
		/// i to i+1 is fixed by moving point i: it takes the Y of i+1 if the segment into i is
		/// vertical, otherwise its X. For (0,0), (0,10), (5,20), point 1 becomes (0,20).
		/// </summary>
		public void Orthogonalize()
		{
			for(int i = 1;i < Wire.Length - 1;i++)
			{
				if(Wire[i].X != Wire[i + 1].X && Wire[i].Y != Wire[i + 1].Y)
				{
					// Spostamento verticale
					if(Wire[i - 1].X == Wire[i].X)
					{
						Wire[i].Y = Wire[i + 1].Y;
					}
					// Spostamento orizzontale
					else
					{
						Wire[i].X = Wire[i + 1].X;
					}
				}
			}
		}

		/// <summary>
		/// Recurses depth first through the branches, then sets each direct branch's Connected flag
		/// by whether its first point lies in the axis-aligned range of one of this wire's
		/// segments. A branch that no longer touches this wire gets false, which DrawJunction shows
		/// as a red cross.
		/// </summary>
		public void CheckConnetions()
		{
			bool connection_found = false;

			int xmin;
			int xmax;
			int ymin;
			int ymax;

			foreach(Connection connection in Connections)
			{
				connection.CheckConnetions();

				connection_found = false;
				for(int i = 0;i < Wire.Length - 1;i++)
				{
					xmin = Math.Min(Wire[i].X, Wire[i + 1].X);
					xmax = Math.Max(Wire[i].X, Wire[i + 1].X);
					ymin = Math.Min(Wire[i].Y, Wire[i + 1].Y);
					ymax = Math.Max(Wire[i].Y, Wire[i + 1].Y);

					if (
						(xmin <= connection.FirstPoint.X &&
						connection.FirstPoint.X <= xmax &&
						ymin == connection.FirstPoint.Y) ||

						(ymin <= connection.FirstPoint.Y &&
						connection.FirstPoint.Y <= ymax &&
						xmin == connection.FirstPoint.X))
					{
						connection.Connected = true;
						connection_found = true;
						break;
					}
				}
				if (!connection_found)
				{
					connection.Connected = false;
				}

			}
		}
		/// <summary>
		/// In each run of selected segments, the first segment moves both its points and each later
		/// one only its far point, so no point moves twice; with bits 1 and 2 set, points 1, 2 and
		/// 3 move once each. The three calls after the loop re-square the unselected neighbours and
		/// restore the doubled ends.
		/// </summary>
		public void Move(int dx, int dy)
		{
			bool readFirstPoint = false;
			for(int i = 0;i < Wire.Length - 1;i++)
			{
				if(m_selected[i])
				{
					if(!readFirstPoint)
					{
						Wire[i].Offset(dx,dy);
					}
					Wire[i + 1].Offset(dx,dy);
					readFirstPoint = true;
				}
				else
				{
					readFirstPoint = false;
				}
			}
			this.Optimize();
			this.Orthogonalize();
			this.Optimize();
		}

		/// <summary>
		/// A branch start gets a filled 6-unit dot in the wire colour when Connected, otherwise a
		/// red 8-unit cross; a wire ending on a connection also gets a dot at its last point.
		/// </summary>
		public void DrawJunction(System.Drawing.Graphics gc)
		{
			Point point = this.FirstPoint;
			if (!StartFromPin)
			{
				using (System.Drawing.Pen pen = new Pen(Color.Black))
				{
					if (this.Connected)
					{
						pen.Color = RalroVio.Controls.Pin.TypeColors[(int)this.Type & 0x0F];
						using (System.Drawing.SolidBrush brush = new SolidBrush(pen.Color))
						{
							gc.FillEllipse(brush, point.X - 6 / 2, point.Y - 6 / 2, 6, 6);
						}
						gc.DrawEllipse(pen, point.X - 6 / 2, point.Y - 6 / 2, 6, 6);
					}
					else
					{
						pen.Color = Color.Red;
						gc.DrawLine(pen, point.X - 8 / 2, point.Y - 8 / 2, point.X + 8 / 2, point.Y + 8 / 2);
						gc.DrawLine(pen, point.X + 8 / 2, point.Y - 8 / 2, point.X - 8 / 2, point.Y + 8 / 2);
					}
				}
			}
			if (!EndToPin)
			{
				using (System.Drawing.Pen pen = new Pen(Color.Black))
				{
					pen.Color = RalroVio.Controls.Pin.TypeColors[(int)this.Type & 0x0F];
					point = this.LastPoint;
					using (System.Drawing.SolidBrush brush = new SolidBrush(pen.Color))
					{
						gc.FillEllipse(brush, point.X - 6 / 2, point.Y - 6 / 2, 6, 6);
					}
					gc.DrawEllipse(pen, point.X - 6 / 2, point.Y - 6 / 2, 6, 6);
				}
			}
		}

		/// <summary>
		/// Hits within less than 6 units across a segment and within its extent along it; n
		/// receives the first hit segment's index, or -1. Equal X means vertical; any other segment
		/// is treated as horizontal. Against (0,0)-(0,50), the point (5,20) hits and (6,20) misses.
		/// </summary>
		public bool Contains(System.Drawing.Point point, out int n)
		{
			n = -1;
			{
				System.Drawing.Point p1;
				System.Drawing.Point p2;
				for(int i = 0;i < Wire.Length - 1;i++)
				{
					p1 = Wire[i];
					p2 = Wire[i + 1];
					if(p1.X == p2.X)
					{
						if(Math.Abs(point.X - p1.X) < 6 && Math.Min(p1.Y, p2.Y) <= point.Y && point.Y <= Math.Max(p1.Y, p2.Y))
						{
							n = i;
							return true;
						}
					}
					else
					{
						if(Math.Abs(point.Y - p1.Y) < 6 && Math.Min(p1.X, p2.X) <= point.X && point.X <= Math.Max(p1.X, p2.X))
						{
							n = i;
							return true;
						}
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Three coincident points; m_selected grows by three, which matches Wire only when it was
		/// empty, as the constructor leaves it.
		/// </summary>
		private void AddStartPoint(int x, int y)
		{
			this.Wire = new System.Drawing.Point[3];
			this.Wire[0] = new System.Drawing.Point(x,y);
			this.Wire[1] = new System.Drawing.Point(x,y);
			this.Wire[2] = new System.Drawing.Point(x,y);
			this.m_selected.Length = this.m_selected.Length + 1;
			this.m_selected.Length = this.m_selected.Length + 1;
			this.m_selected.Length = this.m_selected.Length + 1;
			this.EndPin = null;
		}

		public void AddStartPointFromPin(int x, int y, Pin pin)
		{
			AddStartPoint(x, y);
			this.StartPin = pin;
			this.StartPin.Connection = this;
			this.StartPin.Connected = true;
			this.StartConnection = null;
		}

		public void AddStartPointFromConnection(int x, int y, Connection connection)
		{
			AddStartPoint(x, y);
			this.StartPin = null;
			this.StartConnection = connection;
			connection.AddConnection(this);
		}

		public void AddEndPointToPin(int x, int y, Pin pin, Diagram diagram)
		{
			// The end point is appended twice, so the wire ends on a doubled point as
			// DuplicateFirstLastPoint expects.
			this.AddPointToArray(x,y);
			this.AddPointToArray(x,y);
			this.Connected = true;
			this.EndPin = pin;
			this.EndPin.Connected = true;
			this.EndPin.Connection = this;
			ID = diagram.GetNewConnectionID();
			if (!StartFromPin)
			{
				StartConnectionID = StartConnection.ID;
			}
			// A wire drawn from a non-output pin is reversed and its pins swapped, so it now
			// starts at the pin it ended on; EndToPin stays true because StartPin is now that pin.
			if (StartFromPin)
			{
				if(StartPin.Output == false)
				{
					System.Array.Reverse(Wire);
					Pin pin1 = StartPin;
					StartPin = EndPin;
					EndPin = pin1;
					bool temp = StartFromPin;
					this.EndToPin = temp;
				}
			}
			this.Orthogonalize();
			this.Optimize();

		}

		public void AddEndPointToConnection(int x, int y, Connection connection, Diagram diagram)
		{
			this.AddPointToArray(x,y);
			this.AddPointToArray(x,y);
			EndPin = null;
			this.Connected = true;
			ID = diagram.GetNewConnectionID();
			// Ending on a connection flips the wire so it starts there as that connection's
			// branch: the old start pin becomes EndPin, and EndToPin becomes false because
			// StartPin is now null.
			System.Array.Reverse(Wire);
			connection.AddConnection(this);
			Pin pin1 = StartPin;
			StartPin = EndPin;
			EndPin = pin1;
			bool temp = StartFromPin;
			this.EndToPin = temp;
			if (!StartFromPin)
			{
				StartConnectionID = StartConnection.ID;
			}
			this.Orthogonalize();
			this.Optimize();

		}

		/// <summary>
		/// Keeps drawn segments axis-aligned: a point that continues the last segment's direction,
		/// or lines up with the point before it, replaces the trailing point instead of adding a
		/// corner. With a last segment (10,0)-(10,20), AddPoint(10,40) drops (10,20) before
		/// appending (10,40). A point equal to the last one is ignored.
		/// </summary>
		public void AddPoint(int x, int y)
		{
			System.Drawing.Point lastPoint = this.LastPoint;
			if (lastPoint.X != x || lastPoint.Y != y)
			{
				if(this.IsLastLineVertical())
				{
					if (lastPoint.X == x)
					{
						this.RemoveLastPoint();
					}
					if (this.Wire.Length > 2)
					{
						System.Drawing.Point penultimatePoint = this.Wire[this.Wire.Length - 2];
						if (penultimatePoint.X == x)
						{
							this.RemoveLastPoint();
						}
					}
					this.AddPointToArray(x, y);
				}
				else
				{
					if (lastPoint.Y == y)
					{
						this.RemoveLastPoint();
					}
					if (this.Wire.Length > 2)
					{
						System.Drawing.Point penultimatePoint = this.Wire[this.Wire.Length - 2];
						if (penultimatePoint.Y == y)
						{
							this.RemoveLastPoint();
						}
					}
					this.AddPointToArray(x, y);
				}
			}
		}

		/// <summary>
		/// With a null Wire nothing happens, including the selection resize.
		/// </summary>
		private void AddPointToArray(int x, int y)
		{
			System.Drawing.Point aPoint = new System.Drawing.Point(x, y);
			if (this.Wire != null)
			{
				System.Drawing.Point[] array = new System.Drawing.Point[this.Wire.Length + 1];
				System.Array.Copy(this.Wire, 0, array, 0, this.Wire.Length);
				array[this.Wire.Length] = aPoint;
				this.Wire = array;
				m_selected.Length = m_selected.Length + 1;
			}
		}

		/// <summary>
		/// Removes point n and its selection bit, and shifts the later points and bits down by one.
		/// </summary>
		private void RemovePointToArray(int n)
		{
			if (this.Wire != null)
			{

				System.Collections.BitArray array_selected = new System.Collections.BitArray(m_selected.Length - 1);
				System.Drawing.Point[] array = new System.Drawing.Point[this.Wire.Length - 1];
				System.Array.Copy(this.Wire, 0, array, 0, n);
				System.Array.Copy(this.Wire, n + 1, array, n, this.Wire.Length - n - 1);
				this.Wire = array;
				for(int i = 0;i < n;i++)
				{
					array_selected[i] = m_selected[i];
				}
				for(int i = n;i < m_selected.Length - 1;i++)
				{
					array_selected[i] = m_selected[i + 1];
				}
				m_selected = array_selected;
			}
		}

		/// <summary>
		/// The new point goes after index n, at n+1, and is appended when n is the last index. Bit
		/// n is cleared and the old bit n moves to n+1, with the later bits shifting up.
		/// </summary>
		internal void InsertPointToArray(int x, int y, int n)
		{
			Point aPoint = new Point(x, y);
			if (this.Wire != null)
			{
				if (n == this.Wire.Length - 1)
				{
					this.AddPointToArray(x, y);
					return;
				}
				System.Collections.BitArray array_selected = new System.Collections.BitArray(m_selected.Length + 1);
				System.Drawing.Point[] array = new System.Drawing.Point[this.Wire.Length + 1];
				System.Array.Copy(this.Wire, 0, array, 0, n + 1);
				System.Array.Copy(this.Wire, n + 1, array, n + 2, this.Wire.Length - n - 1);
				array[n + 1] = aPoint;
				this.Wire = array;
				for(int i = 0;i < n;i++)
				{
					array_selected[i] = m_selected[i];
				}
				array_selected[n] = false;
				for(int i = n;i < m_selected.Length;i++)
				{
					array_selected[i + 1] = m_selected[i];
				}
				m_selected = array_selected;
			}			
		}

		/// <summary>
		/// Unlike InsertPointToArray, the point takes index n itself, and m_selected only grows at
		/// its end, so bits from n on stay where they were.
		/// </summary>
		internal void InsertPointToArrayIndex(int x, int y, int n)
		{
			Point aPoint = new Point(x, y);
			if (this.Wire != null)
			{
				if (n == this.Wire.Length - 1)
				{
					this.AddPointToArray(x, y);
					return;
				}
				System.Drawing.Point[] array = new System.Drawing.Point[this.Wire.Length + 1];
				if (n > 0) System.Array.Copy(this.Wire, 0, array, 0, n);
				System.Array.Copy(this.Wire, n, array, n + 1, this.Wire.Length - n);
				array[n] = aPoint;
				this.Wire = array;
				m_selected.Length = m_selected.Length + 1;
			}
		}

		public void RemoveLastPoint()
		{
			System.Drawing.Point[] array = new System.Drawing.Point[this.Wire.Length - 1];
			System.Array.Copy(this.Wire, 0, array, 0, this.Wire.Length - 1);
			this.Wire = array;
			m_selected.Length = m_selected.Length - 1;
		}

		/// <summary>
		/// Coincident last points count as vertical, as does a one-point wire.
		/// </summary>
		public bool IsLastLineVertical()
		{
			System.Drawing.Point lastPoint = this.LastPoint;
			if(this.Wire.Length > 1)
			{
				System.Drawing.Point penultimatePoint = this.Wire[this.Wire.Length - 2];
				if(lastPoint.X == penultimatePoint.X)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
			else
			{
				return true;
			}
		}

		public bool IsLastLineHorizontal()
		{
			return !IsLastLineVertical();
		}
		public void MoveLastPoint(int x, int y)
		{
			this.Wire[this.Wire.Length-1].X = x;
			this.Wire[this.Wire.Length-1].Y = y;
		}


		/// <summary>
		/// After Clone: LinkToPins2 picks the pasted pins by their old IDs, then
		/// CompleteDeserialize binds them by the new IDs.
		/// </summary>
		private void LinkToPins(Diagram diagram)
		{
			LinkToPins2(diagram);
			CompleteDeserialize(diagram);


		}

		/// <summary>
		/// Matches StartPinID and EndPinID against each pin's OldID; a matched pin is claimed by
		/// zeroing its OldID, so no other copied wire can take it. StartPasteElaboration stops the
		/// start from matching twice, and after two matches PasteElaboration blocks further matches
		/// and the block loop ends. Assigning StartPin and EndPin rewrites the stored IDs to the
		/// pins' current IDs.
		/// </summary>
		private void LinkToPins2(Diagram diagram)
		{
			int n = 0;
			foreach (Block block in diagram.Blocks)
			{
				foreach (Pin pin in block.Pins)
				{
					if (n == 2)
					{
						PasteElaboration = true;
						StartPasteElaboration = false;
					}
					if (!StartPasteElaboration && StartPinID != 0 && pin.OldID == StartPinID && !PasteElaboration)
					{
						StartPasteElaboration = true;
						pin.OldID = 0;
						StartPin = pin;
						StartPin.Connected = true;
						StartPin.Connection = this;
						n++;
					}
					if ( EndPinID != 0 && pin.OldID == EndPinID && !PasteElaboration)
					{
						pin.OldID = 0;
						EndPin = pin;
						EndPin.Connected = true;
						EndPin.Connection = this;

						n++;
					}
					
								
				}
				if (n == 2)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Sizes the selection to the loaded Wire and binds both pins by ID. For a branch, it then
		/// looks up the parent by StartConnectionID: if the parent already lists this wire, the
		/// search stops; otherwise this wire is attached and the parent completes its own links,
		/// which walks up the chain of parents.
		/// </summary>
		public void CompleteDeserialize(Diagram diagram)
		{
			
			m_selected.Length = Wire.Length;
			foreach(Block block in diagram.Blocks)
			{
				foreach(Pin pin in block.Pins)
				{
					if(pin.ID == StartPinID)
					{	
						pin.Connection = this;
						StartPin = pin;
						StartPin.Connected = true;
						StartPin.Connection = this;
					}
					if(pin.ID == EndPinID)
					{
						pin.Connection = this;
						EndPin = pin;
						EndPin.Connected = true;
						EndPin.Connection = this;
					}
				}
			}

			if (!StartFromPin)
			{
				foreach(Connection connection in diagram.Connections)
				{
					if(connection.ID == StartConnectionID)
					{
						if (connection.Connections.Contains(this)) 
						{
							break;
						}
						this.StartConnection = connection;
						connection.AddConnection(this);
						connection.CompleteDeserialize(diagram);

						return;
					}
				}
			}

		}

		/// <summary>
		/// For a cloned branch (oldID set), finds the copied parent whose oldID equals this
		/// StartConnectionID, attaches to it and rewrites StartConnectionID to the parent's new ID.
		/// That copy must already be in diagram.Connections with its oldID set.
		/// </summary>
		public void CompleteClone(Diagram diagram)
		{
			if (!StartFromPin)
			{
				if(oldID != 0)
				{

					foreach(Connection connection in diagram.Connections)
					{
						if(connection.oldID == StartConnectionID)
						{
							StartConnection = connection;
							StartConnectionID = connection.ID;
							connection.AddConnection(this);
							return;
						}
					}
				}
			}

		}

		public object Clone(Diagram diagram) 
		{ 

			//Serializzo tutto l'oggetto in memoria. 
			System.IO.MemoryStream stream = new System.IO.MemoryStream(); 
			LorleLor.Serialization.BinarySerializer ser = new LorleLor.Serialization.BinarySerializer(); 
			ser.Serialize(stream, this); 
			//Devo spostarmi con il puntatore ad inizio stream poichè dopo aver 
			//scritto il pointer dello stream è a fine stream: 
			stream.Position = 0; 
			// Deserializzo l'oggetto in memoria. 
			Connection newConnection = (Connection)ser.Deserialize(stream);
			// m_selected is sized to the copied Wire, and oldID keeps the source ID for
			// CompleteClone to match on.
			newConnection.m_selected.Length = newConnection.Wire.Length;
			newConnection.oldID = ID;
			newConnection.ID = diagram.GetNewConnectionID();
			newConnection.LinkToPins(diagram);
			stream.Close(); 
			return newConnection; 
		} 

		#endregion





	}
}
