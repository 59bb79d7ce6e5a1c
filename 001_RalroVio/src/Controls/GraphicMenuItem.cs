/*
 * An owner-drawn MenuItem that paints its own background, icon, text and shortcut label. Both
 * constructors turn on OwnerDraw and attach DrawItem and MeasureItem handlers, and each handler
 * first calls CalcText to rebuild the shortcut label from Shortcut. Items whose Parent is a
 * MainMenu are drawn as bar captions. Other items are drawn as drop-down entries, with an icon
 * strip in BackgroudColorLeft and a text area in BackgroudColorRight, or as a separator line when
 * Text is "-". The static CheckedImage is shared by every item and replaces an item's own image
 * while that item is checked.
 */
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace RalroVio.Controls
{
	/// <summary>
	/// Summary description for GraphicMenuItem.
	/// </summary>
	public class GraphicMenuItem : MenuItem
	{
		/// <summary>
		/// Shared by all instances; when it is null, checked items show no image at all.
		/// </summary>
		public static Image CheckedImage=null;

		/// <summary>
		/// Font di default
		/// </summary>
		private static Font m_defaultfont = new Font("Arial",8);

		/// <summary>
		/// Disposed in Dispose, so the item owns the image passed to its constructor.
		/// </summary>
		private Image m_image;

		/// <summary>
		/// The parameterless constructor gives each item its own clone; the three-argument
		/// constructor stores the caller's font as given.
		/// </summary>
		private Font m_font;

		private Color m_backgroudColorLeft;

		[Description("Colore dello sfondo"),Browsable(true)]
			public Color BackgroudColorLeft
		{
			get {return m_backgroudColorLeft;}
			set {m_backgroudColorLeft=value;}
		}


		private Color m_backgroudColorRight;

		[Description("Colore dello sfondo"),Browsable(true)]
			public Color BackgroudColorRight
		{
			get {return m_backgroudColorRight;}
			set {m_backgroudColorRight=value;}
		}




		private string m_text;

		private string m_shortcut;

		[Description("Font"),Browsable(true)]
		public Font Font
		{
			get{return m_font;}
			set{m_font=value;}
		}

		public GraphicMenuItem():base()
		{
			m_backgroudColorLeft=SystemColors.Control;
			m_backgroudColorRight=SystemColors.ControlLightLight;
			// Cloning keeps this item's font usable after a later three-argument construction
			// disposes m_defaultfont.
			m_font=(Font)m_defaultfont.Clone();
			OwnerDraw=true;
			DrawItem+=
				new DrawItemEventHandler(GraphicMenuItem_DrawItem);
			MeasureItem+=
				new MeasureItemEventHandler(GraphicMenuItem_MeasureItem);
		}

		public GraphicMenuItem(string text,Image image, Font font) : base(text)
		{
			m_backgroudColorLeft=SystemColors.Control;
			m_backgroudColorRight=SystemColors.ControlLightLight;
			this.Text=text;
			m_image=image;
			m_font=font;
			// Each three-argument construction disposes the shared default and replaces it with a
			// clone of the given font, so later parameterless items start from the most recently
			// passed font.
			if(m_defaultfont!=null) m_defaultfont.Dispose();
			m_defaultfont=(Font)m_font.Clone();
			OwnerDraw=true;
			DrawItem+=
				new DrawItemEventHandler(GraphicMenuItem_DrawItem);
			MeasureItem+=
				new MeasureItemEventHandler(GraphicMenuItem_MeasureItem);
		}

		protected override void Dispose( bool disposing )
		{
			if(m_image!=null) m_image.Dispose();
			base.Dispose (disposing);
		}

		private void GraphicMenuItem_DrawItem(object sender,DrawItemEventArgs e)
		{
			Rectangle notClientRectate=e.Bounds;

			// With Bounds (0,0,150,20): MenuSplit is (0,0,20,20), PicRectate is (2,1,16,16), and
			// TextRectate is (24,0,125,19), since its width subtracts 1, Left and 24 from Width.
			System.Drawing.Rectangle MenuSplit=new
				Rectangle(notClientRectate.Left,notClientRectate.Top,20,notClientRectate.Height);

			System.Drawing.Rectangle MenuRectate = new System.Drawing.Rectangle(e.Bounds.X + 20, 
				e.Bounds.Y + 1, e.Bounds.Width - 8, e.Bounds.Height);

			System.Drawing.Rectangle NormalClientRectate = new System.Drawing.Rectangle(
				notClientRectate.Left + 1, notClientRectate.Top + 1, notClientRectate.Width - 2, notClientRectate.Height - 2);

			System.Drawing.Rectangle TextRectate = new System.Drawing.Rectangle(
				notClientRectate.Left + 24, notClientRectate.Top, notClientRectate.Width - 1 - notClientRectate.Left - 24, notClientRectate.Height - 1);

			System.Drawing.Rectangle PicRectate = new Rectangle(
				MenuSplit.Left + 2, MenuSplit.Top + 1, 16, 16);

			StringFormat fm=new StringFormat();
			fm.Alignment=StringAlignment.Near;
			fm.LineAlignment=StringAlignment.Center;
			fm.HotkeyPrefix=System.Drawing.Text.HotkeyPrefix.Show;

			DrawItemState state=e.State;
			// Rebuilds m_shortcut so the label matches the current Shortcut and ShowShortcut.
			CalcText();
			// Items on a main menu bar get a plain control-colour background with centred text and
			// no icon column; a hidden one (Mono asks it too, with no room) draws nothing.
			if(Parent!=null && Parent is MainMenu)
			{
				if(e.Bounds.Width==0) return;
				using(SolidBrush sb=new SolidBrush(SystemColors.Control))
				{
					e.Graphics.FillRectangle(sb,e.Bounds);
				}
				fm.Alignment=StringAlignment.Center;
				using(SolidBrush sb=new SolidBrush(Color.Black))
				{
					e.Graphics.DrawString(Text,
						m_font,sb,e.Bounds,fm);
					fm.Alignment=StringAlignment.Far;
					// The shortcut is drawn right-aligned inside the same bounds as the centred
					// caption.
					if(m_shortcut!="")
						e.Graphics.DrawString(m_shortcut,
							m_font,sb,e.Bounds,fm);
				}
				// The bar item is highlighted when the state includes Selected or HotLight,
				// whatever other flags are set alongside.
				if((e.State&DrawItemState.Selected)!=0||
					(e.State&DrawItemState.HotLight)!=0)
				{
					using(SolidBrush SelectBrush=new SolidBrush
							  (Color.FromArgb(100,100,180,200)))
					{
						e.Graphics.FillRectangle
							(SelectBrush,NormalClientRectate);
					}
					using(Pen SelectPen=new Pen(Color.Blue))
					{
						e.Graphics.DrawRectangle(SelectPen,NormalClientRectate);

					}
				}
			}
			else
			{
				Rectangle NormalAllClientRectate=new Rectangle(notClientRectate.Left,notClientRectate.Top,notClientRectate.Width-1,notClientRectate.Height-1);

				MenuItem item=(MenuItem)sender;

				if(Text!="-")
				{
					// A disabled entry is drawn in gray, with no image and no highlight, and the
					// method returns early.
					if(!Enabled)
					{
						DrawMenuBack(e.Graphics,MenuSplit,MenuRectate);
						using(SolidBrush sb=new SolidBrush(Color.Gray))
						{
							e.Graphics.DrawString(Text,
								m_font,sb,TextRectate,fm);
							fm.Alignment=StringAlignment.Far;
							e.Graphics.DrawString(m_shortcut,
								m_font,sb,TextRectate,fm);
						}
						return;
					}
					e.DrawBackground();
					DrawMenuBack(e.Graphics,MenuSplit,MenuRectate);

					// An item shows its own image only while unchecked; while checked it shows the
					// shared CheckedImage instead.
					if(m_image!=null && (e.State&DrawItemState.Checked)==0)
					{
						e.Graphics.DrawImage(m_image,PicRectate);
					}
					if(CheckedImage!=null && (e.State&DrawItemState.Checked)!=0)
					{
						e.Graphics.DrawImage(CheckedImage,PicRectate);
					}

					using(SolidBrush sb=new SolidBrush(Color.Black))
					{
						e.Graphics.DrawString(Text,
							m_font,sb,TextRectate,fm);
						fm.Alignment=StringAlignment.Far;
						if(m_shortcut!="")
							e.Graphics.DrawString(m_shortcut,
								m_font,sb,TextRectate,fm);
					}
					// Flags other than Selected and HotLight, such as Focus, are masked off before
					// the comparison.
					DrawItemState State=e.State&(DrawItemState.Selected|DrawItemState.HotLight);
					if( State == DrawItemState.Selected||State==DrawItemState.HotLight )
					{
						using(SolidBrush SelectBrush=new SolidBrush
								  (Color.FromArgb(100,100,180,200)))
						{
							e.Graphics.FillRectangle
								(SelectBrush,NormalAllClientRectate);
						}
						using(Pen SelectPen=new Pen(Color.Blue))
						{
							e.Graphics.DrawRectangle(SelectPen,NormalAllClientRectate);

						}
					}
				}
				else
				{
					// A separator gets the two background strips and a line one pixel below the
					// top of the text area.
					DrawMenuBack(e.Graphics,MenuSplit,MenuRectate);
					using(Pen SplitPen=new Pen(SystemColors.ControlDark))
					{
						e.Graphics.DrawLine(SplitPen,TextRectate.Left,
							TextRectate.Top+1,TextRectate.Right,TextRectate.Top+1);
					}
				}
				fm.Dispose();
			}
		}

		/// <summary>
		/// Returns the stored text when it is non-empty, otherwise the base MenuItem text. Setting
		/// it updates both and recomputes the shortcut label.
		/// </summary>
		public new string Text
		{
			get
			{
				if(m_text!=null && m_text!="")
				{
					return m_text;
				}
				else
				{
					return base.Text;
				}

			}
			set
			{
				m_text=value;
				base.Text=m_text;
				CalcText();
			}
		}

		/// <summary>
		/// rect2 is the text area, filled with the right colour; rect1 is the icon strip, filled
		/// with the left colour.
		/// </summary>
		private void DrawMenuBack(Graphics gc, Rectangle rect1,
			Rectangle rect2)
		{
			using(SolidBrush RightBackground =
					  new SolidBrush(m_backgroudColorRight) )
				gc.FillRectangle(RightBackground,rect2);
			using(SolidBrush MenuBackground =
					  new SolidBrush(m_backgroudColorLeft) )
				gc.FillRectangle(MenuBackground,rect1);
		}


		/// <summary>
		/// Builds a label from modifier flags and the low byte of the key: Shortcut.CtrlS gives
		/// "Ctrl+S", F5 gives "F5" (0x74 - 0x70 + 1), and Del gives "Del". The label stays empty
		/// for separators, when ShowShortcut is off or when no shortcut is set.
		/// </summary>
		private void CalcText()
		{
			m_shortcut="";
			if(Text!="-" && ShowShortcut && Shortcut!=0)
			{
				int key=((int)Shortcut);
				int key1=key & 0xFF;

				if(((int)Keys.Control & key)>0) m_shortcut+="Ctrl+";
				if(((int)Keys.Shift & key)>0) m_shortcut+="Shift+";
				if(((int)Keys.Alt & key)>0) m_shortcut+="Alt+";

				if(key1>=(int)Keys.F1 && key1<=(int)Keys.F12)
				{
					m_shortcut+="F"+(key1-(int)Keys.F1+1).ToString();
				}
				else
				{
					if(Shortcut==Shortcut.Del)
					{
						m_shortcut+="Del";
					}
					else
					{
						// Other keys use the low byte as a character; for letters and digits the
						// Keys code equals the character code, so Keys.A gives "A".
						m_shortcut+=((char)key1).ToString();
					}
				}
			}

		}

		/// <summary>
		/// Sizes the item before it is drawn; DrawItem receives bounds based on these values.
		/// </summary>
		private void GraphicMenuItem_MeasureItem(object sender,
			MeasureItemEventArgs e)
		{
			CalcText();
			if(Text!="-")
			{
				StringFormat sf=new StringFormat();
				if(Parent!=null && Parent is MainMenu)
				{
					sf.Alignment=StringAlignment.Center;
					sf.LineAlignment=StringAlignment.Center;

					SizeF sz=e.Graphics.MeasureString
								 (Text,m_font,1000,sf);
					e.ItemHeight=((int)sz.Height)+5;
					// 8 pixels apart, as the bar's own captions (Mono adds no room to a drawn item).
					e.ItemWidth=(int)sz.Width+8;
					sf.Dispose();
					return;
				}

				sf.Alignment=StringAlignment.Near;
				sf.LineAlignment=StringAlignment.Center;
				sf.HotkeyPrefix=System.Drawing.Text.HotkeyPrefix.Show;
				SizeF sz1=e.Graphics.MeasureString
							  (Text+m_shortcut,m_font,1000,sf);
				e.ItemHeight=((int)sz1.Height)+5;
				if(ShowShortcut)
				{
					// 28 pixels on top of the measured text, plus 35 more when shortcuts are
					// shown, leaving a gap before the right-aligned shortcut.
					e.ItemWidth=((int)sz1.Width)+28+35;
				}
				else
				{
					e.ItemWidth=((int)sz1.Width)+28;
				}

				sf.Dispose();
			}
			else
			{
				// Separators get a fixed 3-pixel height and the minimal 28-pixel width.
				e.ItemHeight=3;
				e.ItemWidth=28;
			}

		}
	}
}
