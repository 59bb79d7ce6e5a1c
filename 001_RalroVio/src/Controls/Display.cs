/*
 * Shows a grid of 2 rows by 24 single-character NumericLinkText cells that together hold the
 * control's Text, and lays up to four colored, read-only data areas over chosen character spans.
 * Text is spread one character per cell. When a cell loses focus, the enabled cells are read back
 * into Text, and that assignment reruns the area layout. ControlAreas returns every cell to the
 * normal look, blanks each enabled area's previous span and writes the area's TestString in its
 * color. One-row mode hides the second row and keeps cell 0 as a disabled '>' marker, so the text
 * starts one cell to the right.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;

namespace RalroVio.Controls
{
	/// <summary>
	/// Summary description for Display.
	/// </summary>
	public class Display : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;

		/// <summary>
		/// Cells in creation order, row by row, so the index is row*24+column. The cells are the
		/// only child controls, so the same index also works in Controls.
		/// </summary>
		private ArrayList m_textboxes;
		private Color m_backcharcolor;
		private Color m_textcolor;

		private String m_text;
		public int SelectChar;
		/// <summary>
		/// Layout in pixels: cell n of a row sits at x = 10 + n*(20+3), so column 23 starts at 539.
		/// Each row moves down by 2 plus the real cell height.
		/// </summary>
		private int MAXROWS	= 2;
		private int LEFTMARGIN = 10;
		private int TOPMARGIN = 10;
		private int LINEDISTANCE = 2;
		private int CHARDISTANCE = 3;
		private int CHARW = 20;
		private int CHARH = 32;
		/// <summary>
		/// Four areas, indexes 0 to 3, each given its own color in the constructor. ControlAreas
		/// draws only the areas whose Enable is set.
		/// </summary>
		public DisplayDataArea[] Areas = new DisplayDataArea[4];
		private bool m_OneRow;

        public int AreaToFill;
		/// <summary>
		/// Runs ControlAreas before any range check, so even -1 refreshes the areas. ControlAreas
		/// leaves each enabled area's Old span equal to its current span, and that span is what
		/// gets painted red here. An area that is disabled, or whose span ends at 0 or below, is
		/// left alone.
		/// </summary>
		public int SelectedArea
		{
			set
			{
				ControlAreas();
				int areanum = Areas.Length;
				if (value < 0 ||  value >= areanum) return;
				int nArea = value;
				if (!Areas[nArea].Enable) 
					return;

				if (Areas[nArea].OldStartChar < 0 || Areas[nArea].OldEndChar <= 0) 
					return;
				for (int pos = Areas[nArea].OldStartChar; pos <= Areas[nArea].OldEndChar; pos++) 
				{
					((NumericLinkText)m_textboxes[pos]).BackColor = System.Drawing.Color.Red;
				}
			}
		}


		public Color DisplayBackColor
		{
			set
			{
				BackColor = value;
			}
			get
			{
				return this.BackColor;
			}
		}

		public Color DisplayCharBackColor
		{
			set
			{
				m_backcharcolor = value;
				// Applies to every cell, area cells included. The next ControlAreas call puts the
				// area colors back.
				foreach (Control ctrl in Controls)
				{
					if (ctrl is NumericLinkText)
						ctrl.BackColor = value;
				}
			}
			get
			{
				return m_backcharcolor;
			}
		}

		public Color DisplayTextColor
		{
			set
			{
				m_textcolor = value;
				foreach (Control ctrl in Controls)
					{
					   if (ctrl is NumericLinkText)
						   ctrl.ForeColor = value;
					}
			}
			get
			{
				return m_textcolor;
			}
		}


		/// <summary>
		/// Hit-tests a point in this control's client coordinates against each cell's bounds using
		/// strict comparisons, so a point on a cell's edge misses that cell. Returns the cell
		/// index, or -1 when no cell contains the point or when the point is on marker cell 0 in
		/// one-row mode.
		/// </summary>
		public int FindSelectChar(int x, int y)
		{
			int n = 0;
			int sel = -1;
			foreach (NumericLinkText tb in m_textboxes)
			{
				if (x>tb.Left && x<tb.Right && y>tb.Top && y<tb.Bottom)
				{
					if ((m_OneRow) &&(n==0)) 
						return -1;
					sel = n;
					break;
				}
				n++;
			}

			return sel;
		}

		public bool OneRow
		{
			get
			{
				return m_OneRow;
			}
			// Switching on writes the marker into cell 0, disables it and hides cells 24 to 47.
			// Switching off blanks and re-enables cell 0 and shows those cells again.
			set
			{
				m_OneRow = value;
				if (value)
				{
					((NumericLinkText)m_textboxes[0]).Text = ">";
					((NumericLinkText)m_textboxes[0]).Enabled = false;
					for (int pos=MAXCOLUMNS; pos < (MAXCOLUMNS * MAXROWS) ; pos++)
					{
						((NumericLinkText)m_textboxes[pos]).Visible = false;
					}
				}
				else
				{
					((NumericLinkText)m_textboxes[0]).Text = " ";
					((NumericLinkText)m_textboxes[0]).Enabled = true;
					// Starts at MAXCOLUMNS, so every cell of the second row is shown again after
					// leaving one-row mode.
					for (int pos=MAXCOLUMNS; pos < (MAXCOLUMNS * MAXROWS) ; pos++)
					{
						((NumericLinkText)m_textboxes[pos]).Visible = true;
					}
				}
				// Reassigning Text spreads the stored string again under the new mode. For
				// example, the character at index 0 moves from cell 0 to cell 1 when one-row mode
				// is switched on.
				Text = Text;
			}
		}

		/// <summary>
		/// Static, so the value is shared by every Display. The constructor builds MAXCOLUMNS *
		/// MAXROWS cells and never rebuilds the grid afterwards.
		/// </summary>
		public static int MAXCOLUMNS = 24;

		/// <summary>
		/// Counts cells, so in one-row mode it includes marker cell 0: it returns 24, although only
		/// 23 cells take text. In two-row mode it returns 48.
		/// </summary>
		public int MaxChars
		{
			get
			{
				if (m_OneRow)
					return MAXCOLUMNS;
				else
					return (MAXCOLUMNS * MAXROWS);
			}
		}
		public string Text
		{
			get
			{
				return m_text;
			}
			// A null value is stored but leaves the cells unchanged. Shorter text is padded with
			// spaces and longer text is cut off: with 30 characters in two-row mode, cells 30 to
			// 47 get a space. In one-row mode character i goes to cell i+1, for cells 1 to 23.
			set
			{
				m_text = value;
				if (m_text == null)
					return;

				if (m_OneRow)
				{
					for (int pos = 1; pos < (MAXCOLUMNS); pos++)
					{
						if (pos-1 < m_text.Length)
							((NumericLinkText)m_textboxes[pos]).Text = m_text[pos-1].ToString();
						else
							((NumericLinkText)m_textboxes[pos]).Text = " ";
					}
				} 
				else
				{
					int n = 0;

					foreach (NumericLinkText tb in m_textboxes)
					{
						if (n < m_text.Length)
							tb.Text = m_text[n].ToString();
						else
							tb.Text = " ";
						n++;
					}
				}
				// The constructor sets Text while the cell list is still empty, and this check
				// keeps ControlAreas from running at that point.
				if (m_textboxes.Count > 0)
					ControlAreas();
			}
		}

		public Display()
		{
			for (int nArea = 0; nArea < Areas.Length; nArea ++)
				Areas[nArea] = new DisplayDataArea();

			Areas[0].Color = System.Drawing.Color.CornflowerBlue;
			Areas[1].Color = System.Drawing.Color.LightBlue;
			Areas[2].Color = System.Drawing.Color.LightYellow;
			Areas[3].Color = System.Drawing.Color.Yellow;
			m_textcolor = Color.Black;

			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// Repaints the whole control on resize, so the frame drawn in OnPaint follows the new
			// size.
			SetStyle(ControlStyles.ResizeRedraw, true);
			m_textboxes = new ArrayList();
			Text = "";
			SelectChar = 0;
			AreaToFill = 0;
			m_backcharcolor =System.Drawing.Color.FromArgb(132, 255, 132);
			NumericLinkText newtxt=null;
			int Top = TOPMARGIN;
			int Left = LEFTMARGIN;
			for (int row = 0; row < MAXROWS;row ++)
			{
				for (int	column = 0; column < MAXCOLUMNS;column ++)
				{
					newtxt = new NumericLinkText();
					newtxt.Size = new System.Drawing.Size(CHARW,CHARH);
					newtxt.Location = new System.Drawing.Point(Left,Top);
					newtxt.AutoSize = true;
					newtxt.MaxLength = 1;
					newtxt.Text = "0";
					newtxt.Digits = 1;
					newtxt.ForeColor = m_textcolor;
					newtxt.Filter = NumericLinkText.AcceptFilter.DisplayLetter;
					// Each cell gets its own copy of the control's font, which is the 18-point
					// Courier New set in InitializeComponent.
					newtxt.Font = (System.Drawing.Font)Font.Clone();
					newtxt.BorderStyle = System.Windows.Forms.BorderStyle.None;
					newtxt.BackColor = m_backcharcolor;
					newtxt.TextAlign = HorizontalAlignment.Center;
                    m_textboxes.Add(newtxt);
					Controls.Add(newtxt);
					Left = Left + CHARDISTANCE + CHARW;

					// All cells share these two handlers. LostFocus writes the edited cells back
					// into Text, and MouseMove records the hovered cell in SelectChar.
					newtxt.LostFocus += new System.EventHandler(newtxt_LostFocus);
					newtxt.MouseMove += new System.Windows.Forms.MouseEventHandler(newtxt_MouseMove);
				}
				Left = LEFTMARGIN;
				// Uses the cell's actual Height, which can differ from CHARH once AutoSize is on.
				Top = Top + LINEDISTANCE + newtxt.Height;
			}

			//custom tab order
			NumericLinkText CB  = (NumericLinkText)Controls[0];
			// Right and left links follow reading order across the rows, so cell 23 links right to
			// cell 24 and cell 24 links left to cell 23. The first cell has no left neighbour and
			// the last has no right one.
			CB.RigthControl = (NumericLinkText)Controls[1];
			CB.LeftControl = null;
			CB.UpControl = null;
			CB.DownControl = null;

			for (int j = 1; j < (Controls.Count-1); j++)
			{
				CB = (NumericLinkText)Controls[j];
				CB.RigthControl = (NumericLinkText)Controls[j+1];
				CB.LeftControl = (NumericLinkText)Controls[j-1];
				CB.UpControl = null;
				CB.DownControl = null;
			}

			CB = (NumericLinkText)Controls[Controls.Count-1];
			CB.RigthControl = null;
			CB.LeftControl = (NumericLinkText)Controls[Controls.Count-2];
			CB.UpControl = null;
			CB.DownControl = null;
			// Up and down links pair each first-row cell n with cell n+24, for example cell 5 with
			// cell 29. This pairing assumes exactly two rows.
			for (int n = 0; n < MAXCOLUMNS; n ++)
			{
			   CB = (NumericLinkText)Controls[n];
			   CB.DownControl = (NumericLinkText)Controls[n + MAXCOLUMNS];
			   CB = (NumericLinkText)Controls[n + MAXCOLUMNS];
			   CB.UpControl = (NumericLinkText)Controls[n];
			}
			// The OneRow setter prepares cell 0 and the second row and spreads Text across the
			// cells. The later SelectedArea = -1 only repeats the area refresh, because -1 is out
			// of range.
			OneRow = false;
			ControlAreas();
			SelectedArea = -1;
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		private void InitializeComponent()
		{
			// 
			// Display
			// 
			this.BackColor = System.Drawing.Color.FromArgb(168, 255, 168);
			this.Font = new System.Drawing.Font("Courier New", 18F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.Name = "Display";
			this.Size = new System.Drawing.Size(488, 112);
	
		}
		/// <summary>
		/// Draws a one-pixel black frame. Width and height are reduced by 1 because DrawRectangle
		/// covers one pixel more than the size it is given.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			Rectangle rect = new Rectangle(0,0,this.Width-1,this.Height-1);
			using(Pen pen = new Pen(Color.Black))
			{
				e.Graphics.DrawRectangle(pen,rect);
			}
		}

		/// <summary>
		/// First puts every text cell back to enabled with the normal back color. Then, for each
		/// enabled area, it blanks the cells of the previous span and writes TestString into the
		/// current span in the area color. Those cells are disabled, so editing and the read-back
		/// into Text skip them.
		/// </summary>
		public void ControlAreas()
		{
			if (OneRow) 
			{
				for (int pos = 1; pos < MAXCOLUMNS; pos++)
				{
					((NumericLinkText)m_textboxes[pos]).Enabled = true;
					((NumericLinkText)m_textboxes[pos]).BackColor = m_backcharcolor;
				}
			}
			else
			{
				foreach (NumericLinkText tb in m_textboxes)
				{
					tb.Enabled = true;
					tb.BackColor = m_backcharcolor;
				}
			}

			for (int nArea = 0; nArea < Areas.Length; nArea ++)
			{
				if (!Areas[nArea].Enable) continue;
				if (Areas[nArea].OldStartChar >= 0 && Areas[nArea].OldEndChar > 0) 
				{
					for (int pos = Areas[nArea].OldStartChar; pos <= Areas[nArea].OldEndChar; pos ++) 
					{
						((NumericLinkText)m_textboxes[pos]).Text = " ";
					}
				}
				Areas[nArea].OldStartChar = Areas[nArea].OldEndChar = -1;
				
				// Reassigning TestString to itself copies the current StartChar and EndChar into
				// the Old fields and recomputes EndChar from the text length. For example, start
				// 10 with "12.5" gives end 13, and the span drawn now becomes the one blanked on
				// the next call. StartChar and EndChar must index existing cells, or the ArrayList
				// indexer throws.
				Areas[nArea].TestString = Areas[nArea].TestString;
				int nCnt = 0;
				for (int pos = Areas[nArea].StartChar; pos <= Areas[nArea].EndChar; pos ++)
				{
					((NumericLinkText)m_textboxes[pos]).Text = Areas[nArea].TestString[nCnt].ToString();
					((NumericLinkText)m_textboxes[pos]).BackColor = Areas[nArea].Color;
					((NumericLinkText)m_textboxes[pos]).Enabled = false;
					nCnt++; 
				}
			}

			string sss = "";
			foreach (NumericLinkText tb in m_textboxes)
			{
				if (tb.Enabled)
					sss = sss + tb.Text ;
				else
					sss = sss + " " ;
			}
		}

		/// <summary>
		/// Rebuilds Text from the cells. Area cells are disabled and contribute spaces, so area
		/// contents never reach Text. In one-row mode cells 1 to 23 give 23 characters; otherwise
		/// all 48 cells are read. Assigning Text then rewrites the cells and redraws the areas.
		/// </summary>
		private void newtxt_LostFocus(object sender, System.EventArgs e)
		{
			string push = "";
			if (OneRow)
			{
				for (int pos = 1 ; pos < MAXCOLUMNS; pos++)
				{
					if (((NumericLinkText)m_textboxes[pos]).Enabled)
						push = push + ((NumericLinkText)m_textboxes[pos]).Text;
					else
						push = push + " ";
				}
				Text = push.PadRight(MAXCOLUMNS - 1, ' ');;
			}
			else
			{
				int n = 0;
				foreach (NumericLinkText tb in m_textboxes)
				{
					if (tb.Enabled)
						push = push + tb.Text ;
					else
						push = push + " " ;
					n++;
				}
				Text = push.PadRight(MAXCOLUMNS * MAXROWS, ' ');
			}
		}


		/// <summary>
		/// Stores the index of the cell under the pointer. Within this class, SelectChar changes
		/// only here and in the constructor.
		/// </summary>
		private void newtxt_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			int n = 0;
			foreach (Object tb in m_textboxes)
			{
				if ((NumericLinkText)tb == sender) 
				{
					SelectChar = n;
					break;
				}
				n ++;
			}
	
		}

	
	}

}
