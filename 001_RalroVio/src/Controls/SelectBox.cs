/*
 * Owner-drawn drop-down list: collapsed, it paints the selected entry's text beside a rounded
 * arrow button, and a left click or Space expands it into at most MaxItems rows with a scroll bar
 * for the rest. Expanding moves the control itself into a borderless popup form and puts an
 * invisible 1×1 DummyControl with focus on the old parent, so keys reach m_dummyControl_KeyDown;
 * collapsing moves the control back and disposes the popup. Rows are highlighted through
 * OnMouseMove, which the keyboard and wheel handlers also call with synthetic coordinates. A click
 * or Return commits the highlighted row, while Escape or leaving the control for a second closes
 * the list without changing the selection. Calc derives every height and row rectangle from the
 * font and is rerun on resize, scroll and expansion.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Collections;
using System.ComponentModel;
using RalroVio.Controls;
using System.Runtime.InteropServices;
namespace RalroVio.Controls
{
	[ToolboxBitmap(typeof(ComboBox))]
	
	public class SelectBox : System.Windows.Forms.UserControl
	{

		/// <summary>
		/// One list entry: Rectangle is where it is drawn and hit-tested in control coordinates,
		/// and Selected marks the hover or keyboard highlight while expanded, not the committed
		/// selection.
		/// </summary>
		private class item
		{
			public Rectangle Rectangle;
			public bool Selected;
			public string Text;
			public object Value;
		}

		public delegate void SelectIndexChangedDelegate(System.Object sender, EventArgs e);
		/// <summary>
		/// Raised by the SelectedIndex setter only when the index changes to a valid entry;
		/// clearing the selection does not raise it.
		/// </summary>
		public event SelectIndexChangedDelegate SelectIndexChanged;

		private System.ComponentModel.Container components;

		Color m_borderColor;
		Color m_backBorderColor;
		bool m_drawBorder;
		Color m_buttonStartColor;
		Color m_buttonEndColor;
		Color m_buttonBorderColor;
		/// <summary>
		/// Ordered list of item objects; indexes into it are the public SelectedIndex values.
		/// </summary>
		ArrayList m_items;
		/// <summary>
		/// -1 when nothing is selected; kept in step with m_selectedItem by the SelectedIndex
		/// setter and Clear.
		/// </summary>
		int m_selectedIndex;
		item m_selectedItem;
		item m_selectingItem;
		/// <summary>
		/// Row highlighted while expanded, set by OnMouseMove; Expand starts it at the current
		/// selection and collapsing resets it to -1.
		/// </summary>
		int m_selectingIndex;
		Rectangle m_buttonRectangle;
		Rectangle m_textRectangle;
		Rectangle m_selectingRectangle;
		/// <summary>
		/// True while the list is expanded; m_tmr_Tick only collapses when it is set.
		/// </summary>
		bool m_selecting;
		/// <summary>
		/// Collapsed and expanded heights, both computed by Calc.
		/// </summary>
		int m_normalHeight;
		int m_expandedHeight;
		int m_maxItems;
		/// <summary>
		/// Container the control is moved back into on collapse; re-read in Expand because Parent
		/// is still null while the constructor runs.
		/// </summary>
		Control m_parent;
		/// <summary>
		/// Position within m_parent, restored on collapse since inside the popup the control sits
		/// at the origin.
		/// </summary>
		Point m_originalLocation;
		Color m_backEndColor;
		Color m_backStartColor;
		/// <summary>
		/// Its Value is the index of the first visible row; LargeChange 1 lets Value reach Maximum.
		/// </summary>
		VScrollBar scr;
		int m_radius;
		/// <summary>
		/// Invisible 1×1 control that holds focus on the original parent while expanded and
		/// forwards keys and the wheel to this control's handlers.
		/// </summary>
		DummyControl m_dummyControl;
		/// <summary>
		/// Delays a mouse-leave collapse by one second; OnMouseMove stops it.
		/// </summary>
		Timer m_tmr;
		/// <summary>
		/// Borderless top-level form hosting the control while expanded; created in Expand and
		/// disposed in m_tmr_Tick.
		/// </summary>
		Form m_popup;

		public SelectBox() 
		{
			m_backBorderColor = Color.Black;
			m_tmr = new Timer();
			m_tmr.Interval = 1000;
			m_drawBorder = false;
			m_backStartColor = Color.LightGray;
			m_backEndColor = Color.White;
			m_dummyControl = new DummyControl();
			m_dummyControl.Size = new Size(1, 1);
			m_dummyControl.BackColor = BackColor;
			m_dummyControl.Visible = false;
			m_dummyControl.KeyDown += new KeyEventHandler(m_dummyControl_KeyDown);
			m_dummyControl.KeyPress += new KeyPressEventHandler(m_dummyControl_KeyPress);
			m_dummyControl.MouseWheel += new MouseEventHandler(m_dummyControl_MouseWheel);
			m_radius = 4;
			m_dummyControl.TabStop = false;
			m_originalLocation = Location;
			m_parent = GetParent();
			m_items = new ArrayList();
			SetStyle(ControlStyles.Selectable, true);
			m_buttonBorderColor = Color.Gray;
			m_buttonStartColor = Color.Blue;
			m_buttonEndColor = Color.LightBlue;
			m_borderColor = Color.White;
			m_selectedIndex = -1;
			m_selecting = false;
			m_maxItems = 8;
			m_selectingItem = null;
			InitializeComponent();
			// Calc and the scroll-bar handlers need scr, which InitializeComponent creates, so
			// they come after it.
			Calc();
			scr.MouseLeave += new EventHandler(scr_MouseLeave);
			scr.ValueChanged += new EventHandler(scr_ValueChanged);
		}
		protected override void Dispose( bool disposing )
		{
			// Stopped so no pending collapse tick runs after disposal.
			m_tmr.Stop();
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
				
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.scr = new System.Windows.Forms.VScrollBar();
			this.SuspendLayout();
			// 
			// scr
			// 
			this.scr.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.scr.LargeChange = 1;
			this.scr.Location = new System.Drawing.Point(159, 16);
			this.scr.Name = "scr";
			this.scr.Size = new System.Drawing.Size(16, 64);
			this.scr.TabIndex = 0;
			this.scr.Visible = false;
			// 
			// SelectBox
			// 
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.scr});
			this.ForeColor = System.Drawing.SystemColors.WindowText;
			this.Name = "SelectBox";
			this.Size = new System.Drawing.Size(176, 88);
			this.ResumeLayout(false);
		
		}
		#endregion
		
		public int Count 
		{
			get
			{
				return m_items.Count;
			}
		}
		/// <summary>
		/// Reads m_selectedItem directly, so it needs a selection; with SelectedIndex -1 that item
		/// is null.
		/// </summary>
		public string SelectedText
		{
			get
			{
				return m_selectedItem.Text;
			}
		}
		[Description("Massimo numero di elementi visibili")]
		[Browsable(true)]
		public int MaxItems
		{
			get
			{
				return m_maxItems;
			}
			set
			{
				m_maxItems = value;
			}
		}
		[Description("Disegna il bordo")]
		[Browsable(true)]
		public bool DrawBorder
		{
			get
			{
				return m_drawBorder;
			}
			set
			{
				m_drawBorder = value;
				Invalidate();
			}
		}
		[Description("Raggio di smussamento bordo bottone")]
		[Browsable(true)]
		public int Radius
		{
			get
			{
				return m_radius;
			}
			set
			{
				m_radius = value;
				Invalidate();
			}
		}
		[Description("Colore del bordo")]
		[Browsable(true)]
		public Color BorderColor 
		{
			get
			{
				return m_borderColor;
			}
			set
			{
				m_borderColor = value;
				Invalidate(ClientRectangle);
			}
		}
		[Description("Colore del bordo")]
		[Browsable(true)]
		public Color BackBorderColor 
		{
			get
			{
				return m_backBorderColor;
			}
			set
			{
				m_backBorderColor = value;
				Invalidate(ClientRectangle);
			}
		}
		[Description("Colore di ombreggiatura di partenza del tasto")]
		[Browsable(true)]
		public Color ButtonStartColor
		{
			get
			{
				return m_buttonStartColor;
			}
			set
			{
				m_buttonStartColor = value;
				Invalidate();
			}
		}
		[Description("Colore di ombreggiatura di arrivo del tasto")]
		[Browsable(true)]
		public Color ButtonEndColor
		{
			get
			{
				return m_buttonEndColor;
			}
			set
			{
				m_buttonEndColor = value;
				Invalidate();
			}
		}
		[Description("Colore bordo del tasto")]
		[Browsable(true)]
		public Color ButtonBorderColor
		{
			get
			{
				return m_buttonBorderColor;
			}
			set
			{
				m_buttonBorderColor = value;
				Invalidate();
			}
		}
		/// <summary>
		/// Returns the Value, not the text, of the last added entry, or null when the list is
		/// empty.
		/// </summary>
		public object GetLastItem()
		{			if (m_items.Count > 0)
			{
				return ((item)m_items[m_items.Count - 1]).Value;
			}
			else
			{
				return null;
			}
		}
		[Description("Colore di ombreggiatura di partenza dello sfondo")]
		[Browsable(true)]
		public Color BackStartColor
		{
			get
			{
				return m_backStartColor;
			}
			set
			{
				m_backStartColor = value;
				Invalidate();
			}
		}
		[Description("Colore di ombreggiatura di arrivo dello sfondo")]
		[Browsable(true)]
		public Color BackEndColor
		{
			get
			{
				return m_backEndColor;
			}
			set
			{
				m_backEndColor = value;
				Invalidate();
			}
		}
		public object SelectedItem
		{
			get
			{
				if (m_selectedIndex == -1)
				{
					return null;
				}
				return ((item)(m_items[m_selectedIndex])).Value;
			}
			// Selects the first entry whose Value equals the given object, using that Value's
			// Equals and skipping null Values; with no match the selection is left as it was.
			set
			{
				int count = 0;
				foreach (item i in m_items)
				{
					if ((i.Value != null) && i.Value.Equals(value))
					{
						SelectedIndex = count;
						return;
					}
					count += 1;
				}
			}
		}
		public int SelectedIndex
		{
			// -1, or any index at or beyond Count, clears the selection, and a repaint is always
			// requested. Example: with 3 items, setting 5 gives -1 and raises no event.
			set
			{
				int oldSelectedIndex = m_selectedIndex;
				if (value != -1 && value < m_items.Count)
				{
					m_selectedIndex = value;
					m_selectedItem = ((item)(m_items[m_selectedIndex]));
				}
				else
				{
					m_selectedIndex = -1;
					m_selectedItem = null;
				}
				Invalidate();
				if (SelectIndexChanged != null && (m_selectedIndex != -1) && (m_selectedIndex != oldSelectedIndex))
				{
					SelectIndexChanged(this, new EventArgs());
				}
			}
			get
			{
				return m_selectedIndex;
			}
		}
		/// <summary>
		/// Collapses the list. The control is added back to its old parent before the popup is
		/// disposed, because disposing a form also disposes the controls it still holds. Then
		/// height, location and focus are restored, the dummy control is taken off the parent, and
		/// all highlights are cleared. Does nothing unless m_selecting is set, so a tick after the
		/// list has closed has no effect.
		/// </summary>
		private void m_tmr_Tick(Object sender, EventArgs e)
		{
			m_tmr.Stop();
			if (m_selecting)
			{
				scr.Visible = false;
				m_dummyControl.Visible = false;
				m_selectingItem = null;
				m_selectingIndex = -1;
				m_selecting = false;
				this.m_parent.Controls.Add(this);
				m_popup.Dispose();
				m_selectingItem = null;
				Height = m_normalHeight;
				this.Location = new Point(m_originalLocation.X, m_originalLocation.Y);
				Focus();
				GetParent().Controls.Remove(m_dummyControl);
				foreach (item i in m_items)
				{
					i.Selected = false;
				}
				Invalidate();
			}
		}
		/// <summary>
		/// quickly collapses at once; otherwise collapse waits for the one-second timer, which a
		/// later mouse move inside the control cancels.
		/// </summary>
		private void Collapse(bool quickly)
		{
			if (quickly)
			{
				m_tmr_Tick(null, null);
			}
			else
			{
				m_tmr.Tick += new EventHandler(m_tmr_Tick);
				m_tmr.Start();
			}
		}
		private void Expand()
		{
			this.SuspendLayout();
			// Keyboard navigation starts from the committed selection.
			m_selectingIndex = this.SelectedIndex;
			m_parent = GetParent();
			m_dummyControl.Visible = true;
			m_dummyControl.Location = this.Location;
			m_originalLocation = Location;
			// The list opens in a borderless top-level window of its own, owned by its form, at its
			// screen position and sized for its rows, so it shows whole over the form's edges; the
			// window has that size (in the control's font) before the control goes in, so the
			// control's anchors don't move or shrink it there.
			Calc();
			m_popup = new Form { FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, StartPosition = FormStartPosition.Manual, Owner = FindForm(), Location = m_parent.PointToScreen(m_originalLocation), Font = Font, ClientSize = new Size(Width, m_expandedHeight - 1) };
			m_popup.Controls.Add(this);
			this.Location = Point.Empty;
			Height = m_expandedHeight - 1;
			// The scroll bar sits under the button column, spanning the rows, and is shown only
			// when Calc found more entries than MaxItems.
			scr.Top = m_textRectangle.Bottom + 2;
			scr.Left = m_textRectangle.Right + 2;
			scr.Height = m_expandedHeight - m_textRectangle.Height - 4;
			scr.Visible = (scr.Maximum > 0);
			m_popup.Show();
			// The dummy control takes focus on the original parent so keys are delivered to
			// m_dummyControl_KeyDown while the control lives in the popup.
			m_parent.Controls.Add(m_dummyControl);
			m_dummyControl.Focus();
			this.ResumeLayout();
			Invalidate();
		}
		private Control GetParent()
		{
			return this.Parent;
		}
		/// <summary>
		/// Every call resets the selection to the first entry, so SelectIndexChanged fires whenever
		/// the selection was elsewhere, such as on the first add from -1. The new entry's rectangle
		/// is only set when Calc next runs.
		/// </summary>
		public void AddItem(object val, string text)
		{
			item i = new item();
			i.Text = text;
			i.Selected = false;
			i.Value = val;
			m_items.Add(i);
			SelectedIndex = 0;
		}
		public bool ContainsValue(object val)
		{
			foreach (item i in m_items)
			{
				if ((i.Value != null && i.Value.Equals(val)))
				{
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// Empties the list and the selection without repainting or raising SelectIndexChanged.
		/// </summary>
		public void Clear()
		{
			m_items.Clear();
			m_selectedIndex = -1;
			m_selectedItem = null;
		}
		/// <summary>
		/// Derives the layout from the height of "0" in the current font. Example: a measured
		/// height of 13 gives a collapsed height of 18 and a button 17 wide at the right edge. With
		/// 12 entries and MaxItems 8 there are 8 rows spaced 18 apart, so 144 pixels, an expanded
		/// height of 162 and a scroll Maximum of 4.
		/// </summary>
		private void Calc()
		{
			Graphics g = CreateGraphics();
			SizeF size = g.MeasureString("0", Font);
			m_normalHeight = (int)(size.Height * 1.4);
			m_buttonRectangle = new Rectangle(Width - m_normalHeight, 0, m_normalHeight - 1, m_normalHeight - 1);
			m_textRectangle = new Rectangle(this.ClientRectangle.Left, this.ClientRectangle.Top, this.ClientRectangle.Width - m_buttonRectangle.Width - 1, m_normalHeight - 1);
			int opvisibleitems = Math.Min(m_maxItems, m_items.Count);
			scr.Minimum = 0;
			// Maximum is the highest first-visible row: Count minus the visible rows, never below
			// 0.
			scr.Maximum = Math.Max(m_items.Count - opvisibleitems - 1 + 1, 0);
			int rectHeight = (int)size.Height + 5 + (opvisibleitems - 1) * ((int)(size.Height + 5));
			m_expandedHeight = m_normalHeight + rectHeight;
			m_selectingRectangle = new Rectangle(0, m_textRectangle.Bottom + 1, this.ClientRectangle.Width, rectHeight);
			int top = m_selectingRectangle.Top + 1;
			// Every entry gets a rectangle in list order from the top of the list area, ignoring
			// scrolling; OnPaint moves the visible ones into their slots.
			foreach (item i in m_items)
			{
				i.Rectangle = new Rectangle(0, top, m_selectingRectangle.Width, (int)size.Height + 4);
				top += (int)size.Height + 5;
			}
			g.Dispose();
		}
		/// <summary>
		/// A width change moves the button and every rectangle, so the layout is recomputed before
		/// repainting.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			Calc();
			base.OnResize(e);
			Invalidate();
		}
		/// <summary>
		/// Recomputes every entry's highlight from the point and repaints only rows whose highlight
		/// changed. When several rectangles contain the point, the later entry becomes
		/// m_selectingIndex; when none does, the previous index is kept.
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			// Movement inside the control cancels a pending delayed collapse.
			m_tmr.Stop();
			bool oldSel;
			int cp = 0;
			foreach (item i in m_items)
			{
				oldSel = i.Selected;
				i.Selected = i.Rectangle.Contains(e.X, e.Y);
				if (i.Selected)
				{
					m_selectingItem = i;
					m_selectingIndex = cp;
				}
				if (i.Selected != oldSel)
				{
					Invalidate(i.Rectangle);
				}
				cp += 1;
			}
		}
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			Point p = new Point(e.X, e.Y);
			// While expanded, a left click with a highlighted row commits it and collapses at
			// once.
			if (m_selecting && (e.Button == MouseButtons.Left) && m_selectingIndex != -1)
			{
				SelectedIndex = m_selectingIndex;
				Collapse(true);
				return;
			}
			if (e.Button == MouseButtons.Left)
			{
				if (this.ClientRectangle.Contains(p))
				{
					m_selecting = !m_selecting;
					if (m_selecting)
					{
						Expand();
					}
					else
					{
						// Set back to true because m_tmr_Tick only collapses when m_selecting is
						// set.
						m_selecting = true;
						if (m_selectingIndex != -1)
						{
							SelectedIndex = m_selectingIndex;
						}
						Collapse(true);
					}
				}
			}
		}
		/// <summary>
		/// Moving onto the scroll bar, a child control, also raises this, so the pointer is checked
		/// against the bar's screen rectangle and only leaving elsewhere starts the delayed
		/// collapse. It runs whether or not the list is open; m_tmr_Tick ignores it when closed.
		/// </summary>
		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			Point mPoint = Cursor.Position;
			Rectangle rect = new Rectangle(PointToScreen(scr.Location), scr.Size);
			if (!rect.Contains(mPoint))
			{
				Collapse(false);
			}
		}
		/// <summary>
		/// Leaving the scroll bar counts as leaving the control only when the pointer is also
		/// outside the control's screen bounds.
		/// </summary>
		private void scr_MouseLeave(Object sender, EventArgs e)
		{
			Point mPoint = Cursor.Position;
			Rectangle rect = new Rectangle(PointToScreen(new Point(0, 0)), this.Size);
			if (!rect.Contains(mPoint))
			{
				OnMouseLeave(e);
			}
		}
		/// <summary>
		/// Up and Down go to OnKeyDown and are always consumed; other keys raise the KeyDown event
		/// through the base method and are consumed if a handler sets Handled.
		/// </summary>
		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{	//need to override to be able to trap arrow keyStrokes
			if (keyData == Keys.Down)
			{
				OnKeyDown(new KeyEventArgs(Keys.Down));
				return true;
			}
			if ((keyData == Keys.Up))
			{
				OnKeyDown(new KeyEventArgs(Keys.Up));
				return true;
			}
			KeyEventArgs kArgs = new KeyEventArgs(keyData);
			base.OnKeyDown(kArgs);
			return kArgs.Handled || base.ProcessCmdKey(ref msg, keyData);
		}
		/// <summary>
		/// Only acts while collapsed: Space opens a non-empty list and other keys fall through to
		/// the base handler; while expanded, keys arrive through the focused dummy control instead.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (!m_selecting)
			{
				if (e.KeyData == Keys.Space)
				{
					if (m_items.Count > 0)
					{
						m_selecting = true;
						Expand();
						// If the selected row is within the first page it is highlighted by a
						// simulated mouse move; otherwise the list scrolls to its last page.
						// With no selection nothing is highlighted.
						if (m_selectedIndex < this.MaxItems)
						{
							if (m_selectedIndex != -1)
							{
								this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, ((item)m_items[m_selectedIndex]).Rectangle.Left + 2, ((item)m_items[m_selectedIndex]).Rectangle.Top + 2, 0));
							}
						}
						else
						{
							// Example: with 12 entries, MaxItems 8 and selection 9, the first
							// visible row becomes 4, showing entries 4 to 11.
							scr.Value = m_items.Count - this.MaxItems;
						}
						e.Handled = true;
					}
				}
				else
				{
					base.OnKeyDown(e);
				}
			}
		}
		/// <summary>
		/// Always draws the button, arrow and selected text, the text grey when disabled; while
		/// expanded it also lays out and paints the visible window of rows.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			g.TextContrast = 12;
			StringFormat format = new StringFormat();
			format.LineAlignment = StringAlignment.Center;
			format.Alignment = StringAlignment.Near;
			format.Trimming = StringTrimming.EllipsisCharacter;
			format.FormatFlags = StringFormatFlags.LineLimit;
			DrawUtility.DrawRoundedButton(g, this.m_buttonRectangle, this.m_radius, this.m_buttonStartColor, this.m_buttonEndColor, this.m_buttonBorderColor);
			DrawUtility.DrawArrow(g, m_buttonRectangle, Color.LightGray, Color.White);
			if (m_drawBorder)
			{
				using (System.Drawing.Pen p = new Pen(m_buttonBorderColor))
				{
					g.DrawRectangle(p, m_textRectangle);
				}
			}
			if (m_selectedIndex != -1)
			{
				if (Enabled)
				{
					using (SolidBrush b = new SolidBrush(this.ForeColor))
					{
						g.DrawString(m_selectedItem.Text, this.Font, b, m_textRectangle, format);
					}
				}
				else
				{
					using (SolidBrush b = new SolidBrush(Color.LightGray))
					{
						g.DrawString(m_selectedItem.Text, this.Font, b, m_textRectangle, format);
					}
				}
			}
			if (m_selecting)
			{
				Rectangle rect = new Rectangle(m_selectingRectangle.Left, m_selectingRectangle.Top, m_selectingRectangle.Width - 1, m_selectingRectangle.Height - 2);
				item i;
				int top = m_selectingRectangle.Top + 1;
				// Rows scr.Value to scr.Value plus visible minus 1 are stacked, each rectangle
				// moved to its slot; scr.Value never exceeds Count minus visible rows, so the
				// index stays in range. Example: 12 entries with first visible 4 paint entries 4
				// to 11.
				for (int cp = 0; cp <= Math.Min(m_maxItems, m_items.Count) - 1; cp++)
				{
					i = (item)(m_items[scr.Value + cp]);
					i.Rectangle = new Rectangle(0, top, i.Rectangle.Width, i.Rectangle.Height);
					top += i.Rectangle.Height + 1;
					// Highlighted rows get a ButtonStartColor fill and white text; the rest get
					// the horizontal background gradient.
					if (i.Selected)
					{
						using (SolidBrush b = new SolidBrush(this.m_buttonStartColor))
						{
							g.FillRectangle(b, i.Rectangle);
						}
						g.DrawString(i.Text, Font, Brushes.White, i.Rectangle, format);
					}
					else
					{
						using (LinearGradientBrush b = new LinearGradientBrush(i.Rectangle, m_backStartColor, m_backEndColor, LinearGradientMode.Horizontal))
						{
							g.FillRectangle(b, i.Rectangle);
						}
						using (SolidBrush bb = new SolidBrush(ForeColor))
						{
							g.DrawString(i.Text, Font, bb, i.Rectangle, format);
						}
					}
				}
				using (Pen p = new Pen(BackBorderColor))
				{
					g.DrawRectangle(p, rect);
				}
			}
			format.Dispose();
		}
		/// <summary>
		/// Every key is marked handled, so the dummy control's ProcessCmdKey consumes it. Keys act
		/// only while expanded, moving the highlight by simulating a mouse move onto the target
		/// entry's own rectangle.
		/// </summary>
		private void m_dummyControl_KeyDown(Object sender, KeyEventArgs e)
		{
			e.Handled = true;
			Keys kData = e.KeyData;
			if (m_selecting)
			{
				if (kData == Keys.Down)
				{
					// When the list fills its rows, Down from the last visible row first scrolls
					// one row. Example: MaxItems 8, first visible 0, highlight 7: 7 - 0 >= 7, so
					// the list scrolls to 1 and entry 8 is highlighted.
					if (m_maxItems <= m_items.Count)
					{
						//gestione bar
						if (m_selectingIndex - scr.Value >= m_maxItems - 1 && scr.Value < scr.Maximum)
						{
							scr.Value += 1;
						}
						if (m_selectingIndex < (m_items.Count - 1))
						{
							this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, ((item)(m_items[m_selectingIndex + 1])).Rectangle.Left + 1, ((item)(m_items[m_selectingIndex + 1])).Rectangle.Top + 1, 0));
						}
					}
					else
					{
						if (m_selectingIndex < (m_items.Count - 1))
						{
							this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, ((item)(m_items[m_selectingIndex + 1])).Rectangle.Left + 1, ((item)(m_items[m_selectingIndex + 1])).Rectangle.Top + 1, 0));
						}
					}
				}
				else if ((kData == Keys.Up))
				{
					// Three cases: at the top of the scroll range, or inside the visible window,
					// the highlight just moves up; on the first visible row of a scrolled list, it
					// scrolls back one row before moving.
					if (m_selectingIndex > 0)
					{
						if (m_selectingIndex > 0 && scr.Value == 0)
						{
							this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, ((item)(m_items[m_selectingIndex - 1])).Rectangle.Left + 1, ((item)(m_items[m_selectingIndex - 1])).Rectangle.Top + 1, 0));
						}
						else if (m_selectingIndex > scr.Value && scr.Value > 0)
						{
							this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, ((item)(m_items[m_selectingIndex - 1])).Rectangle.Left + 1, ((item)(m_items[m_selectingIndex - 1])).Rectangle.Top + 1, 0));
						}
						else if (m_selectingIndex == scr.Value && scr.Value > 0)
						{
							scr.Value -= 1;
							this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, ((item)(m_items[m_selectingIndex - 1])).Rectangle.Left + 1, ((item)(m_items[m_selectingIndex - 1])).Rectangle.Top + 1, 0));
						}
					}
				}
				else if (kData == Keys.End)
				{
					if (m_items.Count > 0)
					{
						this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, ((item)(m_items[m_items.Count - 1])).Rectangle.Left + 1, ((item)(m_items[m_items.Count - 1])).Rectangle.Top + 1, 0));
					}
				}
				else if (kData == Keys.Prior)
				{
					if (m_items.Count > 0)
					{
						// Page Up/Down move by MaxItems, clamped to the first or last entry;
						// Page Up scrolls back when the target is above the visible rows.
						int newIndex = Math.Max(m_selectingIndex - m_maxItems, 0);
						if (newIndex < scr.Value)
						{
							scr.Value = newIndex;
						}
						if (m_items.Count > 0)
						{
							this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, ((item)(m_items[newIndex])).Rectangle.Left + 1, ((item)(m_items[newIndex])).Rectangle.Top + 1, 0));
						}
					}
				}
				else if (kData == Keys.Next)
				{
					if (m_items.Count > 0)
					{
						int newIndex = Math.Min(m_selectingIndex + m_maxItems, m_items.Count - 1);
						if (m_items.Count > 0)
						{
							this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, ((item)(m_items[newIndex])).Rectangle.Left + 1, ((item)(m_items[newIndex])).Rectangle.Top + 1, 0));
						}
					}
				}
				else if (kData == Keys.Home)
				{
					// Scrolls to the top so the first entry is visible, then highlights it.
					scr.Value = 0;
					if (m_items.Count > 0)
					{
						this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, ((item)(m_items[0])).Rectangle.Left + 1, ((item)(m_items[0])).Rectangle.Top + 1, 0));
					}
				}
				else if (kData == Keys.Escape)
				{
					// Closes without changing the selection.
					this.Collapse(true);
				}
				else if (kData == Keys.Return)
				{
					// Commits the highlighted row; with nothing highlighted (-1) this clears the
					// selection.
					this.SelectedIndex = m_selectingIndex;
					this.Collapse(true);
				}
			}
		}
		/// <summary>
		/// Swallows character input so typed letters have no effect while the dummy control has
		/// focus.
		/// </summary>
		private void m_dummyControl_KeyPress(Object sender, KeyPressEventArgs e)
		{
			e.Handled = true;
		}
		/// <summary>
		/// Scrolling lays out all rows again and repaints, so OnPaint repositions the visible
		/// window.
		/// </summary>
		private void scr_ValueChanged(Object sender, EventArgs e)
		{
			Calc();
			Invalidate();
		}
		private void m_dummyControl_MouseWheel(System.Object sender, System.Windows.Forms.MouseEventArgs e)
		{
			base.OnMouseWheel(e);
			// Wheeling toward the user (negative delta) scrolls down one row and away scrolls up,
			// both kept within the bar's range.
			if (e.Delta < 0)
			{
				if (scr.Value < scr.Maximum)
				{
					scr.Value++;
				}
			}
			else
			{
				if (scr.Value > scr.Minimum)
				{
					scr.Value--;
				}
			}
			Calc();
			Invalidate();
			var p = m_dummyControl.PointToClient(Cursor.Position);
			// Lets the pending repaint run, which moves the visible rows' rectangles, before the
			// row under the pointer, taken relative to the dummy control, is highlighted again.
			System.Windows.Forms.Application.DoEvents();
			this.OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 1));
		}
	}
	/// <summary>
	/// Focus holder used by SelectBox while expanded, with no drawing or behaviour of its own
	/// beyond key routing.
	/// </summary>
	class DummyControl : UserControl
	{
		public DummyControl() 
		{}
		/// <summary>
		/// Raises KeyDown for every command key, navigation keys included, and consumes it when a
		/// handler sets Handled, which SelectBox's handler always does.
		/// </summary>
		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{	//need to override to be able to trap arrow keyStrokes
			KeyEventArgs kArgs = new KeyEventArgs(keyData);
			base.OnKeyDown(kArgs);
			return kArgs.Handled || base.ProcessCmdKey(ref msg, keyData);
		}
	}
}
