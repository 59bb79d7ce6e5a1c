using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	/// <summary>
	/// Panel with a title bar across its top: a TitleStartColor to TitleEndColor gradient with the
	/// title image and Text. Derived controls draw below m_titleRectangle; the base of FieldEditor.
	/// </summary>
	public class exPanel : UserControl
	{
		protected System.ComponentModel.Container components = null;
		protected Rectangle m_titleRectangle;
		protected Image m_titleImage;
		protected Color m_titleStartColor = Color.DarkBlue;
		protected Color m_titleEndColor = Color.LightSteelBlue;
		protected Color m_themeColor = Color.LightSteelBlue;

		public exPanel()
		{
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
		}

		public Color TitleStartColor { get { return m_titleStartColor; } set { m_titleStartColor = value; Invalidate(); } }
		public Color TitleEndColor { get { return m_titleEndColor; } set { m_titleEndColor = value; Invalidate(); } }
		public Color ThemeColor { get { return m_themeColor; } set { m_themeColor = value; Invalidate(); } }
		public Image TitleImage { get { return m_titleImage; } set { m_titleImage = value; Invalidate(); } }

		protected override void OnPaint(PaintEventArgs e)
		{
			m_titleRectangle = new Rectangle(0, 0, Math.Max(ClientSize.Width, 1), Font.Height + 6);
			using (LinearGradientBrush brush = new LinearGradientBrush(m_titleRectangle, m_titleStartColor, m_titleEndColor, LinearGradientMode.Horizontal))
				e.Graphics.FillRectangle(brush, m_titleRectangle);
			int x = 3;
			if (m_titleImage != null)
			{
				e.Graphics.DrawImage(m_titleImage, x, (m_titleRectangle.Height - m_titleImage.Height) / 2);
				x += m_titleImage.Width + 3;
			}
			TextRenderer.DrawText(e.Graphics, Text, Font, new Rectangle(x, 0, m_titleRectangle.Width - x, m_titleRectangle.Height), Color.White,
				TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
			base.OnPaint(e);
		}
	}
}
