/*
 * Provides a one-line picker that shows the selected entry of an item list and steps to the next
 * entry on each click, wrapping back to the first. While the control has focus, an OK box is
 * painted at its right edge, and a left click inside it raises OkPress carrying SelectedItem.
 * OnPaint positions that box in m_okrect, and the mouse handlers hit-test against the stored
 * rectangle, so hover and click handling follow the last focused paint. OkPressEventArgs only
 * carries the confirmed item.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	public class OkPressEventArgs:EventArgs
	{
		private object m_Item;
		public object Item
		{
			get
			{
				return m_Item;
			}
		}
		public OkPressEventArgs(object item)
		{
			m_Item = item;
		}
	}
	/// <summary>
	/// Summary description for Enumerator.
	/// </summary>
	[ToolboxBitmap(typeof(ExTextBox),"enumerator.bmp")]
	public class Enumerator : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components = null;
		private bool m_Border;
		private Color m_BorderColor;
		private StringAlignment m_HTextAlign;
		private StringAlignment m_VTextAlign;
		private ArrayList m_items;
		private Rectangle m_okrect;
		private int m_selectedindex;
		private bool m_OkButton;
		/// <summary>
		/// Look of the OK box: the mouse handlers swap these values on hover, and OnPaint reads
		/// them.
		/// </summary>
		private Color m_okbuttonbackgroud;
		private Pen m_okbuttonpen;
		public delegate void OkPressDelegate(object sender, OkPressEventArgs e);
		public event OkPressDelegate OkPress;
		/// <summary>
		/// Costruttore
		/// </summary>
		public Enumerator()
		{
			InitializeComponent();
			m_items = new ArrayList();
			m_selectedindex = -1;
			m_BorderColor = Color.Black;
			m_Border = true;
			m_OkButton = true;
			// Placeholder bounds until OnPaint first draws the OK box while the control has focus.
			m_okrect = new Rectangle(0,0,10,10);
			m_okbuttonbackgroud = SystemColors.ControlLight;
			m_okbuttonpen = SystemPens.ControlDark;
		}

		/// <summary>
		/// Every add resets the selection to the first item, not to the item just added.
		/// </summary>
		public void AddItem(object item)
		{
			m_items.Add(item);
			m_selectedindex = 0;
		}

		public int SelectedIndex
		{
			get
			{
				return m_selectedindex;
			}
			// Any negative value is stored as -1. SelectedItem and
			// OnPaint then treat it as no selection.
			set
			{
				// On an empty list, or for a value at or beyond Count, the value is ignored and
				// the selection stays unchanged.
				if (m_items.Count == 0) return;
				if (value >= m_items.Count) return;
				if (value < 0) value = -1;
				m_selectedindex = value;
			}
		}

		public int Count
		{
			get
			{
				return m_items.Count;
			}
		}

		/// <summary>
		/// Restores the OK box to its unhovered look and repaints only that box.
		/// </summary>
		protected override void OnMouseLeave(EventArgs e)
		{
			m_okbuttonpen = SystemPens.ControlDark;	
			m_okbuttonbackgroud = SystemColors.ControlLightLight;
			Cursor = Cursors.Hand;
			Invalidate(m_okrect);
			base.OnMouseLeave (e);
		}
		/// <summary>
		/// When the control is unfocused, it shows an arrow cursor and no OK hover. When focused,
		/// hovering the OK box gives it a darker border and an arrow cursor, and the rest of the
		/// control shows a hand cursor.
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);

			if (!this.Focused)
			{
				Cursor = Cursors.Arrow;
				return;
			}
			if (m_OkButton) 
			{
				if (m_okrect.Contains(e.X,e.Y))
				{
					m_okbuttonpen = SystemPens.ControlDarkDark;	
					m_okbuttonbackgroud = SystemColors.ControlLight;
					Cursor = Cursors.Arrow;
				}
				else
				{
					m_okbuttonpen = SystemPens.ControlDark;	
					m_okbuttonbackgroud = SystemColors.ControlLightLight;
					Cursor = Cursors.Hand;
				}
				Invalidate(m_okrect);
			}
		}
		protected override void OnKeyPress (KeyPressEventArgs e)
		{
			base.OnKeyPress (e);
		}
		/// <summary>
		/// Ignored unless the control has focus. A left click inside the OK box raises OkPress. Any
		/// other click, including a right click on the box, advances the index and wraps: with 3
		/// items, index 2 goes to 0, and -1 goes to 0.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown (e);
			if (!this.Focused)
				return;
			if (m_OkButton && e.Button == MouseButtons.Left && m_okrect.Contains(e.X,e.Y))
			{
				if (OkPress != null)
					OkPress(this,new OkPressEventArgs(SelectedItem));
			}
			else
			{
				if (m_items.Count == 0) return;
				m_selectedindex++;
				if (m_selectedindex == m_items.Count) m_selectedindex = 0;
				this.Invalidate(ClientRectangle);
			}
		}


		/// <summary>
		/// Returns an empty string, not null, when the list is empty or nothing is selected.
		/// </summary>
		public object SelectedItem
		{
			get
			{
				if (m_items.Count > 0 && m_selectedindex != -1 && m_selectedindex < m_items.Count)
					return m_items[m_selectedindex];
				else
					return "";
			}
		
			// Selects the first item whose Equals matches value. With no match, or with an empty
			// list, the selection stays as it was.
			set
			{
				int n = 0;

				if (m_items.Count == 0) return;
			
				foreach (Object o in m_items)
				{
					if(o.Equals(value))
					{
						m_selectedindex = n;
						return;
					}
					n++;
				}
			}
		}

		public void Clear()
		{
			m_items.Clear();
			m_selectedindex = -1;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		[Description("Prevede il tasto di conferma")] 
		[Browsable(true)] 
			public bool OkButton
		{
			set
			{
				m_OkButton = value;
				this.Invalidate(ClientRectangle);
			}
			get
			{
				return m_OkButton;
			}
		}

		[Description("Tipologia di bordo")] 
		[Browsable(true)] 
			public bool Border
		{
			set
			{
				m_Border = value;
				this.Invalidate(ClientRectangle);
			}
			get
			{
				return m_Border;

			}
		}

		/// <summary>
		/// Maps to StringAlignment as Left to Near, Center to Center and Right to Far. The getter
		/// maps back and treats Far as Right. The field starts as Near, so the default reads as
		/// Left.
		/// </summary>
		[Description("Allineamento orizzontale del testo sul controllo")] 
		[Browsable(true)] 
			public HorizontalAlignment HTextAlign
		{
			set
			{
				switch (value)
				{
					case HorizontalAlignment.Left:
					{
						m_HTextAlign = StringAlignment.Near;
						break;
					}
					case HorizontalAlignment.Right:
					{
						m_HTextAlign = StringAlignment.Far;
						break;
					}
					case HorizontalAlignment.Center:
					{
						m_HTextAlign = StringAlignment.Center;
						break;
					}

				}
				this.Invalidate(ClientRectangle);
			}
			get
			{
				switch (m_HTextAlign)
				{
					case StringAlignment.Near:
					{
						return HorizontalAlignment.Left;
					}
					case StringAlignment.Center:
					{
						return HorizontalAlignment.Center;
					}
					default:
					{
						return HorizontalAlignment.Right;
					}
				}
			}
		}

		/// <summary>
		/// Uses the same mapping for vertical placement: Top, Center and Bottom become Near, Center
		/// and Far. The default reads as Top.
		/// </summary>
		[Description("Allineamento verticale del testo sul controllo")] 
		[Browsable(true)] 
			public VerticalAlignment VTextAlign
		{
			set
			{
				switch (value)
				{
					case VerticalAlignment.Top:
					{
						m_VTextAlign = StringAlignment.Near;
						break;
					}
					case VerticalAlignment.Bottom:
					{
						m_VTextAlign = StringAlignment.Far;
						break;
					}
					case VerticalAlignment.Center:
					{
						m_VTextAlign = StringAlignment.Center;
						break;
					}

				}
				this.Invalidate(ClientRectangle);
			}
			get
			{
						
				switch (m_VTextAlign)
				{
					case StringAlignment.Near:
					{
						return VerticalAlignment.Top;
					}
					case StringAlignment.Center:
					{
						return VerticalAlignment.Center;
					}
					default:
					{
						return VerticalAlignment.Bottom;
					}
				}
			}
		}
		[Description("Colore del bordo")] 
		[Browsable(true)] 
			public Color BorderColor
		{
			set
			{
				m_BorderColor = value;
				this.Invalidate(ClientRectangle);
			}
			get
			{
				return m_BorderColor;
			}
		}

		/// <summary>
		/// Lays out the item text over the whole client area with the chosen alignments. When the
		/// control has focus, the OK box is then drawn on top of the right 25 pixels.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			
			StringFormat sf = new StringFormat();
			Pen pbak = new Pen(BorderColor);
			sf.Alignment =	m_HTextAlign;
			sf.LineAlignment = m_VTextAlign;
			SolidBrush fbrush = new SolidBrush(base.ForeColor);
			base.OnPaint (e);
			if (Border)
			{
				e.Graphics.DrawRectangle(pbak,new Rectangle(0,0,Width-1,Height-1));
			}
			if (m_items.Count > 0 && m_selectedindex != -1 && m_selectedindex < m_items.Count)
			{
				e.Graphics.DrawString(m_items[m_selectedindex].ToString(),
										Font,
										fbrush,
										(RectangleF)ClientRectangle,
										sf);
			}
			if (m_OkButton && this.Focused) 
			{
				// Recomputed on every focused paint. At the default 104x16 size the box is at x
				// 79, 24 wide and 15 high, and the mouse handlers use these bounds.
				m_okrect.X = Width-25;
				m_okrect.Y = 0;
				m_okrect.Width = 24;
				m_okrect.Height = Height - 1;
				e.Graphics.FillRectangle(new SolidBrush(m_okbuttonbackgroud),m_okrect);
				e.Graphics.DrawRectangle(m_okbuttonpen,m_okrect);
				e.Graphics.DrawString("OK",Font,fbrush,m_okrect.X+2,m_okrect.Y+1);
			}
			pbak.Dispose();
			fbrush.Dispose();
			sf.Dispose();
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			// 
			// Enumerator
			// 
			this.Cursor = Cursors.Arrow;
			this.Name = "Enumerator";
			this.Size = new System.Drawing.Size(104, 16);
		}
		#endregion
	}
}
