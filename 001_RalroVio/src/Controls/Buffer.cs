/*
 * Draws a byte array as a grid with a header row of column indices, a column of six-digit hex
 * addresses, and cells shown in binary, decimal or hex. Calculate measures the font, lays out the
 * header, address and data rectangles, derives the row and column counts and sets up the vertical
 * scrollbar. OnPaint then walks the visible cells from m_ActualStartAddress. A click, an arrow key
 * or Tab calls SelectIndex, which stores the previous cell's text and moves the overlaid
 * txtModifiers box onto the new cell. Typing overwrites digits in place, and CommitEdit stores the
 * pending value on scroll, resize and leave.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using LorleLor;

namespace RalroVio.Controls
{
    [		
	ToolboxBitmap(typeof(ExTextBox), "buffer.bmp")
	]
 
	public class Buffer : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Each member's value is the radix handed to Convert.ToString and Convert.ToInt32, so
		/// casting m_Base to int yields the base directly.
		/// </summary>
		public enum BaseType {BINARY=2, DECIMAL=10, HEX=16};

		StringFormat m_Format;
		Rectangle	m_DataRectangle;
		Rectangle	m_AddressRectangle;
		Rectangle	m_HeaderRectangle;
		private bool		m_ReadOnly;

		private SolidBrush	m_AddressBrush;
		private SolidBrush	m_DataBrush;

		private Color		m_AddressColor;
		private Color		m_DataColor;

        
		/// <summary>
		/// Offset into m_Array, not an address, of the cell under the edit box; -1 means no cell is
		/// selected.
		/// </summary>
		private int			m_SelectedIndex;
				
		private int		    m_HorizontalMarginBetweenData;
		private int		    m_VerticalMarginBetweenData;

		/// <summary>
		/// Digits per cell for the current base (8 binary, 3 decimal, 2 hex); it also becomes the
		/// edit box's MaxLength.
		/// </summary>
		private int			m_paddingdatachars;
		private int			m_paddingaddresschars;

		private int			m_StartAddress;
		/// <summary>
		/// Address of the first visible cell: m_StartAddress plus scroll value times columns, e.g.
		/// start 0x100, scroll 3, 16 columns gives 0x130.
		/// </summary>
		private int			m_ActualStartAddress;

		private int			m_Columns;
		private int			m_Rows;
		
		private SizeF		m_sizedata;
		private SizeF		m_addressdata;

		private int			m_LeftMargin;
		private int			m_RightMargin;

		private int			m_TopMargin;
		private int			m_BottomMargin;

		private Font		m_Font;
		private byte[]		m_Array;

		/// <summary>
		/// When false, OnPaint fills the whole client area red instead of drawing data.
		/// </summary>
		private bool		m_dataGood;
		
		/// <summary>
		/// Makes Calculate return at once while the constructor runs, before the font and format
		/// exist.
		/// </summary>
		private bool		m_configuring;

		private BaseType	m_Base;

		private System.Windows.Forms.VScrollBar scrVertical;
		private System.Windows.Forms.TextBox txtModifiers;
	    /// <summary> 
		/// Variabile di progettazione necessaria.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Buffer()
		{
			// Necessario per supportare Progettazione di Windows.Forms
			
			m_configuring=true;

			InitializeComponent();

			 
			
			// A fixed-width font gives every cell with the same digit count the same measured
			// width, so one measured size serves the whole grid.
			m_Font = new Font("Courier New",13, FontStyle.Regular,GraphicsUnit.Pixel);
			
			txtModifiers.Font= new Font("Courier New",13, FontStyle.Regular,GraphicsUnit.Pixel);

			m_Array=null;
			
			m_paddingaddresschars = 6;
			
			
			m_Format = new StringFormat();
			m_Format.Alignment = StringAlignment.Center;

			m_LeftMargin=2;
			m_RightMargin=5;
			m_TopMargin=2;
			m_ReadOnly = false;

			m_BottomMargin=5;

			// Set through the property so m_ActualStartAddress is synchronised as well.
			StartAddress = 0;

			m_AddressColor = Color.Blue;
			m_DataColor	  = Color.Black;
			

			m_AddressBrush = new SolidBrush(m_AddressColor);
			m_DataBrush = new SolidBrush(m_DataColor);

           
			m_configuring = false;
			
			m_SelectedIndex=-1;

			// The setter picks the digit count; Calculate returns early here because no array is
			// assigned yet.
			Base = BaseType.HEX;

			m_dataGood = true;

		}

		/// <summary> 
		/// Pulire le risorse in uso.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}

				m_Font.Dispose();
				m_Format.Dispose();
				
				if(m_AddressBrush!=null)
				{
					m_AddressBrush.Dispose();
				}
				
				
				if(m_DataBrush!=null)
				{
					m_DataBrush.Dispose();
				}

				
			
			}
			base.Dispose( disposing );
		}

		#region Codice generato da Progettazione componenti
		/// <summary> 
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare 
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
			this.scrVertical = new System.Windows.Forms.VScrollBar();
			this.txtModifiers = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// scrVertical
			// 
			this.scrVertical.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.scrVertical.Location = new System.Drawing.Point(256, 0);
			this.scrVertical.Name = "scrVertical";
			this.scrVertical.Size = new System.Drawing.Size(16, 176);
			this.scrVertical.TabIndex = 0;
			this.scrVertical.Scroll += new System.Windows.Forms.ScrollEventHandler(this.scrVertical_Scroll);
			// 
			// txtModifiers
			// 
			this.txtModifiers.AutoSize = false;
			this.txtModifiers.BackColor = System.Drawing.SystemColors.Window;
			this.txtModifiers.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.txtModifiers.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtModifiers.HideSelection = false;
			this.txtModifiers.Location = new System.Drawing.Point(144, 104);
			this.txtModifiers.MaxLength = 8;
			this.txtModifiers.Name = "txtModifiers";
			this.txtModifiers.Size = new System.Drawing.Size(16, 20);
			this.txtModifiers.TabIndex = 1;
			this.txtModifiers.TabStop = false;
			this.txtModifiers.Text = "0F";
			this.txtModifiers.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.txtModifiers.Visible = false;
			this.txtModifiers.WordWrap = false;
			this.txtModifiers.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtModifiers_KeyDown);
			this.txtModifiers.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtModifiers_KeyPress);
			// 
			// Buffer
			// 
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.Add(this.txtModifiers);
			this.Controls.Add(this.scrVertical);
			this.Name = "Buffer";
			this.Size = new System.Drawing.Size(272, 176);
			this.Leave += new System.EventHandler(this.Buffer_Leave);
			this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Buffer_MouseDown);
			this.ResumeLayout(false);

		}
		#endregion
		
		[	
		Description("Imposta o legge lo stato dei dati"),
		Browsable(true)			
		]
		
		public bool DataGood
		{
			get {return m_dataGood;}

			set
			{
				m_dataGood = value;
				Invalidate();
			}
		}

		[	
		Description("Imposta o legge il colore dei dati"),
		Browsable(true)			
		]
		public Color DataColor
		{
			get
			{
				return m_DataColor;
			}

			set
			{
				// Only rebuilds the brush when the colour actually changes, unlike AddressColor,
				// which always rebuilds it.
				if (! m_DataColor.Equals(value))
				{
					m_DataColor = value;
					if (m_DataBrush!=null)
					{
						m_DataBrush.Dispose();
					}
					m_DataBrush = new SolidBrush(m_DataColor);
					Invalidate();
				}
				
			}
		}

		[	
		Description("Imposta o legge il colore degli indirizzi"),
		Browsable(true)			
		]
		public Color AddressColor
		{
			get
			{
				return m_AddressColor;
			}

			set
			{
				m_AddressColor = value;
				if (m_AddressBrush!=null)
				{
					m_AddressBrush.Dispose();
				}
				m_AddressBrush = new SolidBrush(m_AddressColor);
				Invalidate();
			}
		}

		[	
		Description("Imposta o legge lo stato di modifica del buffer"),
		Browsable(true)			
		]
		public bool ReadOnly
		{
			get
			{
				return m_ReadOnly;
			}

			set
			{
				m_ReadOnly = value;
				// Only the editor is hidden; m_SelectedIndex is left as is, so a later CommitEdit
				// can still store its text.
				if (m_ReadOnly) { txtModifiers.Visible = false; }
			}
		}
		

		[	
		Description("Imposta o legge l'indirizzo di partenza del buffer"),
		Browsable(true)			
		]
		public int StartAddress
		{
			get
			{
				return m_StartAddress;
			}

			set
			{
				// Only the printed addresses shift; the array is still indexed from 0, and any
				// scroll offset is dropped until the next scroll or Calculate.
				m_StartAddress = value;

				m_ActualStartAddress = m_StartAddress;

				Invalidate();
			}
		}


		public byte[] Array
		{
			get
			{
				return m_Array;
			}

			set
			{
				// The array is held by reference, so edits are written straight into the caller's
				// array; scroll goes back to the top before re-layout.
				m_Array = value;
				m_ActualStartAddress = m_StartAddress;
				scrVertical.Value = 0;
				Calculate();
				Invalidate();
			} 
			
		}

		[	
		Description("Base di visualizzazione dei dati"),
		Browsable(true)			
		]
		public BaseType Base
		{
			get
			{
				return m_Base;
			}

			set
			{
				// A value outside the three members leaves the digit count unchanged.
				switch (value)
				{
					case BaseType.BINARY: {m_paddingdatachars = 8; break;}
					case BaseType.HEX	: {m_paddingdatachars = 2; break;}
					case BaseType.DECIMAL:{m_paddingdatachars = 3; break;}
				}
				m_Base = value;
				// Calculate clears the selection without committing, so a base change discards an
				// unsaved edit.
				Calculate();
			}
		}

		private void Calculate()
		{
			if (m_configuring)
			{
				return;
			}

			if (m_Array==null )
			{
				return;
			}

			float height;
			float width;

		
			Graphics gfx;

			gfx = this.CreateGraphics();
	

			// Cell size is a zero string of the cell's digit count, widened by 1 px and rounded;
			// addresses are measured the same way with six digits.
			m_sizedata = gfx.MeasureString("0".PadLeft(m_paddingdatachars,'0'), m_Font);
			m_sizedata.Width =(float) Math.Round((double)m_sizedata.Width + 1);
			m_sizedata.Height =(float) Math.Round((double)m_sizedata.Height + 1);

			m_addressdata = gfx.MeasureString("0".PadLeft(m_paddingaddresschars,'0'), m_Font);
			m_addressdata.Width =(float) Math.Round((double)m_addressdata.Width + 1);
			m_addressdata.Height =(float) Math.Round((double)m_addressdata.Height + 1);

			height = m_addressdata.Height;
			
			
			width = m_addressdata.Width;


			

			// Horizontal pitch is cell width plus a 5 px gap; the row pitch is a fixed 18 px.
			m_HorizontalMarginBetweenData = 5+(int)m_sizedata.Width;
 			m_VerticalMarginBetweenData = 18;

		    int scrolloffset=0;

			// Uses the visibility left by the previous Calculate, so space for the scrollbar is
			// reserved only if it was already shown.
			if (scrVertical.Visible)
			{
				scrolloffset = scrVertical.Width+2;
			}

			m_HeaderRectangle = new Rectangle(
				m_LeftMargin,
				m_TopMargin,
				this.Width-m_LeftMargin-m_RightMargin-scrolloffset+1,
				(int)height
				);

			m_AddressRectangle = new Rectangle(
				m_LeftMargin,
				m_HeaderRectangle.Bottom,
				(int)width,
				this.Height-m_HeaderRectangle.Height-m_BottomMargin-1
				);

			m_DataRectangle = new Rectangle(
				m_AddressRectangle.Right,
				m_AddressRectangle.Top,
				this.Width-m_AddressRectangle.Width-m_RightMargin-1-scrolloffset,
				m_AddressRectangle.Height
				);


			// Both counts truncate, e.g. a 150 px high data area gives 8 rows, and 200 px with a
			// 26 px pitch gives 7 columns.
			m_Rows =  (int)((float)m_DataRectangle.Height /
				m_VerticalMarginBetweenData);


			m_Columns = (int)((float)m_DataRectangle.Width /
				m_HorizontalMarginBetweenData);


			if ((m_Columns > 0) && (m_Columns * m_Rows < m_Array.Length))
			{
                scrVertical.Visible = true;
				scrVertical.SmallChange = 1;
				scrVertical.LargeChange = 1;
				scrVertical.Minimum=0;
				// Rows needed minus rows visible, e.g. 100 bytes in 16 columns needs 7 rows; with
				// 5 visible the maximum is 2, and with LargeChange 1 the value can reach it.
				scrVertical.Maximum=(m_Array.Length + m_Columns - 1)/m_Columns - m_Rows;
				// Keeps the current scroll position, so a resize re-derives the first visible
				// address from it.
				m_ActualStartAddress = m_StartAddress + scrVertical.Value * m_Columns;

			}
			else
			{
				scrVertical.Visible = false;
				scrVertical.Value = 0;
				m_ActualStartAddress = m_StartAddress;
			}

			// Layout changes may move every cell, so the editor is hidden and the selection
			// dropped.
			txtModifiers.Visible = false;
			m_SelectedIndex = -1;

			gfx.Dispose();
			Invalidate();
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			// Commits first because Calculate clears the selection without storing it.
			CommitEdit();
			Calculate();
		}


		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics gfx = e.Graphics;
			

			// With no array nothing is drawn unless the data is flagged bad.
			if ((m_Array==null) && (m_dataGood))
			{
				return;
			}

			if ((m_Array==null) && (!m_dataGood))
			{
				gfx.FillRectangle(Brushes.Red, this.ClientRectangle);
			}

			
			
			int i;
			int j;
			int k;


			RectangleF datarectf = new RectangleF(0,0,1,1);

			RectangleF addressrectf = new RectangleF(0,0,1,1);

			RectangleF headerrectf = new RectangleF(0,0,1,1);


			


			gfx.DrawRectangle(Pens.Black, m_AddressRectangle);				
			gfx.DrawRectangle(Pens.Black, m_DataRectangle);				
			gfx.DrawRectangle(Pens.Black, m_HeaderRectangle);	
			
			
			

			datarectf.X = m_DataRectangle.Left;
			datarectf.Y = m_DataRectangle.Top;

			datarectf.Width = m_sizedata.Width;
			datarectf.Height = m_sizedata.Height;


			addressrectf.X = m_AddressRectangle.Left;
			addressrectf.Y = m_AddressRectangle.Top;

			addressrectf.Width = m_addressdata.Width;
			addressrectf.Height = m_addressdata.Height;

			headerrectf.X = m_DataRectangle.Left;
			headerrectf.Y = m_HeaderRectangle.Top;

			headerrectf.Width = m_sizedata.Width;
			headerrectf.Height = m_addressdata.Height;


			// i tracks addresses for labels and j tracks array offsets; they always differ by
			// m_StartAddress.
			i = m_ActualStartAddress;
			
			k = 0;
			j = m_ActualStartAddress - m_StartAddress;
	
			if (m_dataGood)
			{
				
				for (int c=0;c<m_Columns;c++)
				{
						// Header labels are column numbers in hex, at least one digit, drawn
						// centred in a cell-wide box.
						gfx.DrawString(
						Convert.ToString(k,16).ToUpper().PadLeft(1,'0'),
						m_Font,
						m_AddressBrush,
						headerrectf,
						m_Format
						);
					headerrectf.X+= m_HorizontalMarginBetweenData;
					k++;
				}

				for (int r=0;r<m_Rows;r++)
				{
					// Each row label is the address of that row's first cell, in hex, padded to
					// six digits.
					gfx.DrawString(
						Convert.ToString(i,16).ToUpper().PadLeft(6,'0'),
						m_Font,
						m_AddressBrush,
						addressrectf,
						m_Format
						);

					for (int c=0;c<m_Columns;c++)
					{

						if (j >= m_Array.Length)
						{
							break;
						}

						gfx.DrawString(
							Convert.ToString(m_Array[j],(int)m_Base).ToUpper().PadLeft(m_paddingdatachars,'0'),
							m_Font,
							m_DataBrush,
							datarectf,
							m_Format
							);
						datarectf.X+= m_HorizontalMarginBetweenData;
						i++;
						j++;

						// i minus m_StartAddress equals j, so this stops right after the last
						// byte, leaving later rows undrawn.
						if (i-m_StartAddress > m_Array.Length-1)
						{
							break;
						}

					}

					if (i-m_StartAddress > m_Array.Length-1)
					{
						break;
					}

					addressrectf.X = m_AddressRectangle.Left;
					datarectf.X = m_DataRectangle.Left;

					datarectf.Y +=m_VerticalMarginBetweenData;	
					addressrectf.Y +=m_VerticalMarginBetweenData;	
				}
			}
			else
			{
				gfx.FillRectangle(Brushes.Red, this.ClientRectangle);
			}							
		}

		private void scrVertical_Scroll(object sender, System.Windows.Forms.ScrollEventArgs e)
		{
			// Recomputes the first visible address from the new thumb position, then stores any
			// pending edit and drops the selection.
			m_ActualStartAddress = m_StartAddress + e.NewValue * m_Columns;
			
			Invalidate();

			CommitEdit();

			txtModifiers.Visible = false;
			m_SelectedIndex = -1;


		}



		private void Buffer_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (!m_ReadOnly)
			{
				// Hit-tests by walking the same grid as OnPaint, passing the offset of the cell
				// under the pointer to SelectIndex.
				if (m_DataRectangle.Contains(e.X, e.Y) && (m_Array != null))
				{
					
					int i;
					int j;
					
					RectangleF datarectf = new RectangleF(0,0,1,1);


					i = m_ActualStartAddress;
					j = m_ActualStartAddress - m_StartAddress;
	
					datarectf.X = m_DataRectangle.Left;
					datarectf.Y = m_DataRectangle.Top;

					datarectf.Width = m_sizedata.Width;
					datarectf.Height = m_sizedata.Height;

					for (int r=0;r<m_Rows;r++)
					{
						for (int c=0;c<m_Columns;c++)
						{

							// Cells are narrower than the pitch, so a click in the 5 px gap
							// selects nothing.
							if (datarectf.Contains(e.X, e.Y))
							{
								SelectIndex(j);
							}

							datarectf.X+= m_HorizontalMarginBetweenData;
							i++;
							j++;

							if (i-m_StartAddress > m_Array.Length-1)
							{
								break;
							}

						}

						if (i-m_StartAddress > m_Array.Length-1)
						{
							break;
						}
					
						datarectf.X = m_DataRectangle.Left;
						datarectf.Y+=m_VerticalMarginBetweenData;						
					}

				}
			}
		}

		private void Buffer_Leave(object sender, System.EventArgs e)
		{
			CommitEdit();
			txtModifiers.Visible = false;
			m_SelectedIndex = -1;
		}

		private void CommitEdit()
		{
			if ((m_SelectedIndex != -1) && (m_Array != null))
			{
				// Parses the edit box in the current base; a result over 255, possible in decimal
				// such as 999, is ignored and the byte keeps its old value.
				int tmpnewval = Convert.ToInt32(txtModifiers.Text, (int) m_Base);

				if ((tmpnewval>=0)&&(tmpnewval<=255))
				{
					m_Array[m_SelectedIndex] = (byte) tmpnewval;
				}
			}
		}

		private void txtModifiers_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (!m_ReadOnly)
			{
				if (e.KeyCode == Keys.Up)
				{
					// Up and Down move one row; SelectIndex ignores targets outside the visible
					// area or the array, so the view does not scroll.
					SelectIndex(m_SelectedIndex - m_Columns);
				}

				if (e.KeyCode== Keys.Down)
				{
					SelectIndex(m_SelectedIndex + m_Columns);
				}

				
				// Left and Right only leave the cell when the caret is already at its first or
				// last position.
				if ((e.KeyCode== Keys.Left)&&(txtModifiers.SelectionStart==0))
				{
					SelectIndex(m_SelectedIndex - 1);
				}

				if ((e.KeyCode== Keys.Right)&&(txtModifiers.SelectionStart==txtModifiers.MaxLength))
				{
					SelectIndex(m_SelectedIndex + 1);
				}
				
				if (e.KeyCode == Keys.Delete)
				{
					e.Handled=true;
				}
			}
		}
		
		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			if (!m_ReadOnly)
			{
				if (keyData == Keys.Tab)
				{
					// Tab is taken here to step to the next cell instead of moving focus out of
					// the control.
					SelectIndex(m_SelectedIndex + 1);
					return true;


				}
			}

			return base.ProcessCmdKey (ref msg, keyData);
		}


		private void txtModifiers_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (!m_ReadOnly)
			{
				// Every key starts rejected; an allowed digit clears Handled, the code performs
				// the overwrite itself, and Handled is set again so the TextBox never inserts the
				// character.
				e.Handled = true;

				// With the caret past the last digit there is nothing to overwrite, so the key is
				// dropped.
				if (txtModifiers.SelectionStart >= txtModifiers.Text.Length)
				{
					return;
				}
				
				switch (m_Base)
				{
					case BaseType.BINARY :
					{

						if 
							(
							(e.KeyChar == '0')
							||
							(e.KeyChar == '1')
							)
						{
							e.Handled=false;
						}

						break;
					}
					case BaseType.DECIMAL:
					{

						if 
							(
							(e.KeyChar >= '0')
							&&
							(e.KeyChar <= '9')
							)
						{
							e.Handled=false;
						}

						break;
					}

					case BaseType.HEX:
					{

						if 
							(
							((e.KeyChar >= '0') && (e.KeyChar <= '9'))
							|
							((e.KeyChar >= 'A') && (e.KeyChar <= 'F'))
							|
							((e.KeyChar >= 'a') && (e.KeyChar <= 'f'))
							)
						{
							e.Handled=false;
						}
						break;
					}
				}

				if (!e.Handled)
				{

					int o;
					
					char[] tmp = txtModifiers.Text.ToCharArray();

					// Overtype: with text "0F" and caret 0, typing 'A' gives "AF" with the caret
					// at 1.
					tmp[txtModifiers.SelectionStart] = e.KeyChar;

					o = txtModifiers.SelectionStart;

					txtModifiers.Text = new string(tmp);
					txtModifiers.SelectionStart = o + 1;

					// After the last digit is typed, editing moves to the next cell, or wraps to
					// offset 0 at the array's end; SelectIndex stores this cell first.
					if (txtModifiers.SelectionStart > txtModifiers.MaxLength-1)
					{
						if (m_SelectedIndex < m_Array.Length-1)
						{
							SelectIndex(m_SelectedIndex+1);
						}
						else
						{
							SelectIndex(0);
						}
					}
				}
				e.Handled = true;
			}
		}

		private void SelectIndex (int index)
		{
			
			// -1 is the no-selection marker; this also stops Up or Left from offset 0 or from a
			// first-row cell reaching it.
			if (index == -1)
			{
				return ;
			}
			
			// Stores the outgoing cell with the same rule as CommitEdit, even when the new index
			// is then rejected.
			if (m_SelectedIndex!=-1)
			{
				int tmpnewval = Convert.ToInt32(txtModifiers.Text, (int) m_Base);

				if ((tmpnewval>=0)&&(tmpnewval<=255))
				{	
					m_Array[m_SelectedIndex] = (byte) tmpnewval;
				}
			}
			
			// Array offset of the first visible cell.
			int visibleminoffset = m_ActualStartAddress - m_StartAddress;
			
			if 
				(
				(index-visibleminoffset >= 0)
				&&
				(index-visibleminoffset < m_Rows*m_Columns)
				&&
				(index < m_Array.Length)
				)
			{

				txtModifiers.Visible = false;
				float locx;
				float locy;

				long howmanyfullrows;
				long modulo;
				// E.g. index 37, visible offset 16, 8 columns: 21 splits into 2 rows and remainder
				// 5, so the box goes 5 pitches right and 2 rows down.
				howmanyfullrows=Math.DivRem(index-visibleminoffset, m_Columns, out modulo);

				locx = m_DataRectangle.Left + modulo * m_HorizontalMarginBetweenData;
				locy = m_DataRectangle.Top + howmanyfullrows * m_VerticalMarginBetweenData;

				txtModifiers.Location = new Point((int)locx, (int)locy);
				txtModifiers.Width = (int)m_sizedata.Width;
				txtModifiers.Height = (int)m_sizedata.Height;
				txtModifiers.BackColor = Color.Blue;
				txtModifiers.ForeColor = Color.White;
				txtModifiers.MaxLength =m_paddingdatachars;
				txtModifiers.Text = Convert.ToString(m_Array[index],(int)m_Base).ToUpper().PadLeft(m_paddingdatachars,'0');
		
				
				Invalidate(txtModifiers.RectangleToScreen(txtModifiers.ClientRectangle));

				txtModifiers.Visible = true;
				// The caret starts at the first digit so typing overwrites from the left.
				txtModifiers.SelectionStart = 0;
				
				m_SelectedIndex = index; 
			}
		}
	}
}
