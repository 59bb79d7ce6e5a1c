using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	/// <summary>
	/// Button painted with a vertical gradient, a border with rounded corners (Radius) and an
	/// image whose TrasparentColor is left out, beside the Caption.
	/// </summary>
	public class exButton : Button
	{
		private Color m_startColor = Color.White, m_endColor = Color.LightGray, m_borderColor = Color.DarkBlue;
		private Color m_trasparentColor = Color.Purple;
		private int m_radius;

		public string Caption { get { return Text; } set { Text = value; } }
		public int Radius { get { return m_radius; } set { m_radius = value; Invalidate(); } }
		public Color ButtonStartColor { get { return m_startColor; } set { m_startColor = value; Invalidate(); } }
		public Color ButtonEndColor { get { return m_endColor; } set { m_endColor = value; Invalidate(); } }
		public Color ButtonBorderColor { get { return m_borderColor; } set { m_borderColor = value; Invalidate(); } }
		public Color TrasparentColor { get { return m_trasparentColor; } set { m_trasparentColor = value; Invalidate(); } }
		// Scrolling settings 006's form designers still set on their buttons; a button does not scroll.
		public bool AutoScroll { get; set; }
		public Size AutoScrollMargin { get; set; }
		public Size AutoScrollMinSize { get; set; }

		// 006's designers give action buttons a DialogResult too (Read, Check, Download, Select all,
		// Up); the handlers that end a dialog set its DialogResult themselves, so a click leaves the
		// form's DialogResult alone, but for the form's CancelButton.
		protected override void OnClick(EventArgs e)
		{
			DialogResult r = DialogResult;
			Form f = FindForm();
			if (f == null || f.CancelButton != this) DialogResult = DialogResult.None;
			try { base.OnClick(e); }
			finally { DialogResult = r; }
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			g.SmoothingMode = SmoothingMode.AntiAlias;
			g.Clear(BackColor);
			Rectangle r = new Rectangle(0, 0, Width - 1, Height - 1);
			if (r.Width <= 0 || r.Height <= 0) return;
			using (GraphicsPath path = new GraphicsPath())
			{
				int d = Math.Min(2 * m_radius, Math.Min(r.Width, r.Height));
				if (d > 0)
				{
					path.AddArc(r.X, r.Y, d, d, 180, 90);
					path.AddArc(r.Right - d, r.Y, d, d, 270, 90);
					path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90);
					path.AddArc(r.X, r.Bottom - d, d, d, 90, 90);
					path.CloseFigure();
				}
				else path.AddRectangle(r);
				using (LinearGradientBrush lb = new LinearGradientBrush(r, Enabled ? m_startColor : Color.Gray, m_endColor, LinearGradientMode.Vertical))
					g.FillPath(lb, path);
				using (Pen p = new Pen(m_borderColor))
					g.DrawPath(p, path);
			}
			int x = 2;
			if (Image != null)
			{
				using (System.Drawing.Imaging.ImageAttributes ia = new System.Drawing.Imaging.ImageAttributes())
				{
					ia.SetColorKey(m_trasparentColor, m_trasparentColor);
					g.DrawImage(Image, new Rectangle(x, (Height - Image.Height) / 2, Image.Width, Image.Height), 0, 0, Image.Width, Image.Height, GraphicsUnit.Pixel, ia);
				}
				x += Image.Width;
			}
			TextRenderer.DrawText(g, Text, Font, new Rectangle(x, 0, Width - x, Height), Enabled ? ForeColor : SystemColors.GrayText,
				TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
			if (Focused && ShowFocusCues)
				ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(ClientRectangle, -3, -3));
		}
	}
}
