using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	/// <summary>
	/// Summary description for FlashLabel.
	/// </summary>
	[ToolboxBitmap(typeof(FlashLabel), "FlashLabel.bmp"),DefaultEvent("Click")]
	public class FlashLabel : System.Windows.Forms.UserControl
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;

		/// <summary>
		/// Flashing or not.
		/// </summary>
		private bool m_flash;

		/// <summary>
		/// Text to display on the control.
		/// </summary>
		private string m_text;

		/// <summary>
		/// Font used for underlining the text.
		/// </summary>
		private Font m_underlineFont;

		/// <summary>
		/// Color for the flashing.
		/// </summary>
		private Color m_flashColor;

		/// <summary>
		/// Icon.
		/// </summary>
		private Icon m_icon;

		[Description("Icona affiancata al nome"),Browsable(true)]
		public Icon Icon
		{
			get { return m_icon; }
			set
			{
				// The previous icon is disposed when replaced, so the control owns any icon
				// assigned to it and a caller must not reuse it afterwards.
				if(m_icon!=null)
				{
					m_icon.Dispose();
				}
				m_icon=value;
				Invalidate();
			}
		}


		/// <summary>
		/// Color for the flashing.
		/// </summary>
		[Description("Colore in fase di flash della label"),Browsable(true)]
		public Color FlashColor
		{
			get{return m_flashColor;}
			set
			{
				m_flashColor=value;
				Invalidate();
			}
		}

		/// <summary>
		/// Text to display on the control.
		/// </summary>
		[Description("Testo da visualizzare"),Browsable(true),Localizable(true)]
		public string Title
		{
			get {return m_text;}
			set
			{
				m_text=value;
				Invalidate();
			}
		}

		#region Standard code
		public FlashLabel()
		{
			SetStyle(ControlStyles.ResizeRedraw,true);
			SetStyle(ControlStyles.UserPaint,true);
			ForeColor=Color.Blue;
			FlashColor=Color.DarkBlue;
			InitializeComponent();
			m_flash=false;

			// The underline font is built from the font in place at construction and is not
			// rebuilt if Font changes later.
			m_underlineFont=new Font(Font,FontStyle.Underline);
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
					// These are released only when components is not null.
					m_underlineFont.Dispose();
					if(m_icon!=null)
					{
						m_icon.Dispose();
					}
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
			Cursor=Cursors.Hand;
			this.Name = "FlashLabel";
			this.Size = new System.Drawing.Size(80, 16);

		}
		#endregion
		#endregion

		/// <summary>
		/// Draw the control.
		/// </summary>
		/// <param name="e">Paint event data.</param>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			
			// The rectangle inside which the text will be drawn.
			Rectangle rectangle=ClientRectangle;

			// Text drawing style.
			StringFormat sf=new StringFormat();
			sf.LineAlignment=StringAlignment.Center;
			sf.Alignment=StringAlignment.Near;
			sf.Trimming=StringTrimming.EllipsisCharacter;

			if(m_icon!=null)
			{
				e.Graphics.DrawIcon(m_icon,1,1);
				// Text starts two pixels right of the icon, which is drawn at (1,1).
				rectangle.Offset(m_icon.Width+2,1);
			}

			// Draw the text.
			if(!m_flash)
			{
				using(SolidBrush sb=new SolidBrush(ForeColor))
				{
					e.Graphics.DrawString(m_text,Font,sb,rectangle,sf);
				}
			}
			else
			{
				using(SolidBrush sb=new SolidBrush(m_flashColor))
				{
					e.Graphics.DrawString(m_text,m_underlineFont,sb,rectangle,sf);
				}
			}
			
		}

		/// <summary>
		/// Handles the mouse entrance in the control.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter (e);
			// Hover switches drawing to FlashColor and the underline font; leaving restores
			// ForeColor and the plain font.
			m_flash= true;
			Invalidate();
		}

		/// <summary>
		/// Handles the mouse exit from the control.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave (e);
			m_flash=false;
			Invalidate();
		}
	}
}
