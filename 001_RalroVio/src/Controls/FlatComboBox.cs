/*
 * A ComboBox that paints itself in a flat style. On each paint message it draws through the
 * window's device context, in this order: the BackColor fill, a one-pixel border, a rounded
 * gradient button with an arrow near the right end, and the selected item's text. Changing any of
 * the four colour properties, the selection or the display member invalidates the control, so the
 * next WM_PAINT uses the new values. The non-client paint message is answered by asking the
 * control to erase and print its client area, and the message is then marked as handled. Shapes
 * come from DrawUtility and message codes from WindowsMessages.
 */
using System;
using System.Windows.Forms;
using System.Drawing.Design;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;

namespace RalroVio.Controls
{
	/// <summary>
	/// Summary description for FlatComboBox.
	/// </summary>
	[ToolboxBitmap(typeof(System.Windows.Forms.ComboBox))]
	public class FlatComboBox : System.Windows.Forms.ComboBox
	{
		[DllImport("user32")]private static extern IntPtr GetWindowDC(IntPtr hWnd);
		[DllImport("user32")]private static extern int ReleaseDC(IntPtr hWnd,IntPtr hDC);
		/// <summary>
		/// The ANSI SendMessage, used here to send erase and print-client requests with an lParam
		/// of 0.
		/// </summary>
		[DllImport("user32.dll", EntryPoint = "SendMessageA")]private static extern int SendMessage(IntPtr hwnd,int wMsg,IntPtr wParam,object lParam);

		#region Standard code
		public FlatComboBox()
		{
			m_borderColor=Color.White;
			m_buttonStartColor=Color.Blue;
			m_buttonEndColor=Color.LightBlue;
			m_buttonBorderColor=Color.Gray;
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		#endregion

		/// <summary>
		/// Color of the flat border.
		/// </summary>
		private Color m_borderColor;

		/// <summary>
		/// Color of the flat border.
		/// </summary>
		[Description("Colore del bordo"),Browsable(true)]
			public Color BorderColor
		{
			get{return m_borderColor;}
			set
			{
				m_borderColor=value;
				Invalidate(ClientRectangle);
			}
		}

		/// <summary>
		/// Color of the button gradient.
		/// </summary>
		private Color m_buttonStartColor;

		/// <summary>
		/// Color of the button gradient.
		/// </summary>
		[Description("Colore di ombreggiatura di partenza del tasto"),Browsable(true)]
			public Color ButtonStartColor
		{
			get{return m_buttonStartColor;}
			set
			{
				m_buttonStartColor=value;
				Invalidate();
			}
		}

		/// <summary>
		/// Color of the button gradient.
		/// </summary>
		private Color m_buttonEndColor;

		/// <summary>
		/// Color of the button gradient.
		/// </summary>
		[Description("Colore di ombreggiatura di arrivo del tasto"),Browsable(true)]
			public Color ButtonEndColor
		{
			get{return m_buttonEndColor;}
			set
			{
				m_buttonEndColor=value;
				Invalidate();
			}
		}

		/// <summary>
		/// Color of the button border.
		/// </summary>
		private Color m_buttonBorderColor;

		/// <summary>
		/// Color of the button border.
		/// </summary>
		[Description("Colore bordo del tasto"),Browsable(true)]
		public Color ButtonBorderColor
		{
			get{return m_buttonBorderColor;}
			set
			{
				m_buttonBorderColor=value;
				Invalidate();
			}
		}

		private void FlatComboBox_DrawItem(object sender, System.Windows.Forms.DrawItemEventArgs e)
		{
		
		}

		protected override void WndProc(ref System.Windows.Forms.Message m)
		{
			// The window DC and a Graphics on it are taken for every message, whether or not it
			// paints, and are released after the switch. Each case ends in break, so every path
			// reaches the release.
			IntPtr HDC=GetWindowDC(Handle);
			Graphics gc=Graphics.FromHdc(HDC);
			switch(m.Msg)
			{
				case WindowsMessages.WM_PAINT:
				{
					// The native combo paints first, so everything below is drawn over it.
					base.WndProc(ref m);
					using(SolidBrush sb=new SolidBrush(BackColor))	gc.FillRectangle(sb,ClientRectangle);
					using(Pen pen1=new Pen(m_borderColor)) gc.DrawRectangle
						(pen1,new Rectangle(ClientRectangle.X,ClientRectangle.Y,ClientRectangle.Width-1,ClientRectangle.Height-1));
					// A square button inside the right end: with Width 120 and Height 21 it sits
					// at X 98, Y 1, size 18x18, ending 4 pixels before the right edge.
					Rectangle padRect=new Rectangle(Width-Height-1,1,Height-3,Height-3);
					DrawUtility.DrawRoundedButton(gc,padRect,4,m_buttonStartColor,m_buttonEndColor,m_buttonBorderColor);
					DrawUtility.DrawArrow(gc,padRect,Color.LightGray,Color.White);
					StringFormat sf=new StringFormat();
					sf.LineAlignment=StringAlignment.Center;
					sf.Alignment=StringAlignment.Near;
					sf.Trimming=StringTrimming.EllipsisCharacter;
					// With nothing selected, only the background, border and button are drawn.
					if(SelectedItem!=null)
					{
						gc.DrawString(SelectedItem.ToString(),Font,Brushes.Black,ClientRectangle,sf);
					}
					sf.Dispose();
					break;
				}
				case WindowsMessages.WM_NC_PAINT:
				{
					base.WndProc(ref m);
					// The erase uses the window DC; printing the client area uses a DC from
					// CreateGraphics, which is released and disposed straight away.
					SendMessage(Handle,WindowsMessages.WM_ERASEBKGND,HDC,0);
					Graphics g=CreateGraphics();
					IntPtr hdc=g.GetHdc();
					SendMessage(Handle,WindowsMessages.WM_PRINTCLIENT,hdc,0);
					g.ReleaseHdc(hdc);
					g.Dispose();
					// Returning 1 marks the non-client paint as handled after the base handling.
					m.Result=(IntPtr)1;
					break;
				}
				default:
				{
					base.WndProc (ref m);
					break;
				}
			}
			// Pairs with GetWindowDC at the top of the method.
			ReleaseDC(m.HWnd,HDC);
			gc.Dispose();
		}

		protected override void OnDisplayMemberChanged(EventArgs e)
		{
			base.OnDisplayMemberChanged (e);
			Invalidate();
		}

		/// <summary>
		/// Invalidating makes the next WM_PAINT draw the newly selected item's text.
		/// </summary>
		protected override void OnSelectedIndexChanged(EventArgs e)
		{
			base.OnSelectedIndexChanged (e);
			Invalidate();
		}
	}
}
