/*
 * Static GDI+ helpers that build a GraphicsPath inside a given rectangle and paint it onto the
 * caller's Graphics. They draw either a downward-pointing triangle or a rounded or plain rectangle
 * that is filled with a diagonal gradient, outlined, or both. The three rounded-shape methods
 * build the same path, and a radius of 0 falls back to the plain rectangle. The helpers keep no
 * state of their own between calls.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace RalroVio.Controls
{
	/// <summary>
	/// Summary description for DrawUtility.
	/// </summary>
	public class DrawUtility
	{
		public DrawUtility()
		{
		}
		/// <summary>
		/// Sizes the triangle from the rectangle width. With Width 20: width = 20/6*3 = 9, height =
		/// (int)(9*0.86) = 7, apex offset 5, side margin 5 and top margin 7. The corners are then
		/// (L+5,T+7) and (L+14,T+7), with the apex at (L+10,T+14). An even width is increased by
		/// one.
		/// </summary>
		public static void DrawArrow(Graphics gc,Rectangle rect,Color startColor,Color endColor)
		{
			GraphicsPath path = new GraphicsPath();
			int width = rect.Width/6*3;
			if(width%2==0)
			{
				width++;
			}
			int height = ( int )( width * 0.86f );

			int yCenter = 1 + ( width -1)/2;

			int xmargin = ( rect.Width - width )/2;
			int ymargin = xmargin + 2;

			path.AddLine(rect.Left+xmargin, rect.Top+ymargin, 
				rect.Left+xmargin+width, rect.Top+ymargin);

			path.AddLine(rect.Left+xmargin+width, rect.Top+ymargin, 
				rect.Left+xmargin+yCenter, rect.Top+ymargin+height);

			path.AddLine(rect.Left+xmargin+yCenter, rect.Top+ymargin+height, 
				rect.Left+xmargin, rect.Top+ymargin);	
	

			// Antialiasing is on for the fill and the outline. Afterwards the mode is set to
			// Default, not back to whatever mode the caller had.
			gc.SmoothingMode = SmoothingMode.AntiAlias;
			// Equal colors use a solid brush. Otherwise the gradient covers the whole rect, not
			// just the triangle, running from upper right to lower left. The outline always uses
			// startColor.
			if(startColor == endColor)
			{
				using(SolidBrush brush = new SolidBrush(startColor))
				{
					gc.FillPath(brush,path);
					using(Pen pen = new Pen(startColor))
					{
						gc.DrawPath(pen,path);
					}
				}
			}
			else
			{
				using(LinearGradientBrush brush = new LinearGradientBrush(rect,startColor,endColor,LinearGradientMode.BackwardDiagonal))
				{
					gc.FillPath(brush,path);
					using(Pen pen = new Pen(startColor))
					{
						gc.DrawPath(pen,path);
					}
				}
			}
			gc.SmoothingMode = SmoothingMode.Default;
	
		}

		/// <summary>
		/// Traces the outline clockwise, starting at the top edge. Each corner is a 90-degree arc
		/// inside a square of side 2*radius, so radius 5 gives 10x10 corner squares. The gradient
		/// runs across rect from startColor at the upper right to endColor at the lower left.
		/// </summary>
		public static void DrawRoundedButton(Graphics gc,Rectangle rect,int radius,Color startColor,Color endColor,Color borderColor)
		{
			GraphicsPath path = new GraphicsPath();
			if(radius != 0)
			{
				path.AddLine( rect.Left + radius, rect.Top, rect.Right - radius, rect.Top ); // top inner
				path.AddArc( rect.Right - ( radius * 2 ), rect.Top, radius * 2, radius * 2, 270, 90 ); // top right corner
				path.AddLine( rect.Right, rect.Top + radius, rect.Right, rect.Bottom - radius - 1 );
				path.AddArc( rect.Right - ( radius * 2 ), rect.Bottom - ( radius * 2 ), radius * 2, radius * 2, 0, 90 ); // bottom right corner
				path.AddLine( rect.Right - radius, rect.Bottom, rect.Left + radius, rect.Bottom); // bottom inner
				path.AddArc( rect.Left, rect.Bottom - ( radius * 2 ), radius * 2, radius * 2, 90, 90 ); // bottom left corner
				path.AddLine( rect.Left, rect.Bottom - radius, rect.Left, rect.Top + radius ); // left inner
				path.AddArc( rect.Left, rect.Top, radius * 2, radius * 2, 180, 90 ); // top left corner
			}
			else
			{
				path.AddRectangle(rect);
			}
			using(LinearGradientBrush brush = new LinearGradientBrush(rect,
					   startColor,endColor,LinearGradientMode.BackwardDiagonal))
			{
				gc.FillPath(brush,path);
				// Passing Color.Transparent skips the border. Color equality also compares the
				// color's name, so a transparent color made with FromArgb does not match and is
				// still drawn.
				if(borderColor != Color.Transparent)
				{
					using(Pen pen = new Pen(borderColor))
					{
						pen.Width = 1;
						pen.LineJoin = LineJoin.Round;
						gc.DrawPath(pen,path);
					}
				}
			}
		}

		/// <summary>
		/// Fills the same path as DrawRoundedButton with the same gradient, but draws no border.
		/// </summary>
		public static void DrawBackgroundRoundedButton(Graphics gc,Rectangle rect,int radius,Color startColor,Color endColor)
		{
			GraphicsPath path = new GraphicsPath();
			if(radius != 0)
			{
				path.AddLine( rect.Left + radius, rect.Top, rect.Right - radius, rect.Top ); // top inner
				path.AddArc( rect.Right - ( radius * 2 ), rect.Top, radius * 2, radius * 2, 270, 90 ); // top right corner
				path.AddLine( rect.Right, rect.Top + radius, rect.Right, rect.Bottom - radius - 1 );
				path.AddArc( rect.Right - ( radius * 2 ), rect.Bottom - ( radius * 2 ), radius * 2, radius * 2, 0, 90 ); // bottom right corner
				path.AddLine( rect.Right - radius, rect.Bottom, rect.Left + radius, rect.Bottom); // bottom inner
				path.AddArc( rect.Left, rect.Bottom - ( radius * 2 ), radius * 2, radius * 2, 90, 90 ); // bottom left corner
				path.AddLine( rect.Left, rect.Bottom - radius, rect.Left, rect.Top + radius ); // left inner
				path.AddArc( rect.Left, rect.Top, radius * 2, radius * 2, 180, 90 ); // top left corner
			}
			else
			{
				path.AddRectangle(rect);
			}
			// Build Linear Gradient Brush
			using(LinearGradientBrush brush = new LinearGradientBrush(rect,
					   startColor,endColor,LinearGradientMode.BackwardDiagonal))
			{
				gc.FillPath(brush,path);
			}

		}
	
		/// <summary>
		/// Outline-only counterpart: strokes the rounded or plain path with a pen of the given
		/// width and round joins. Nothing is drawn when borderColor equals Color.Transparent.
		/// </summary>
		public static void DrawRounded(Graphics gc,Rectangle rect,int radius,Color borderColor,Single penwidth)
		{
			GraphicsPath path = new GraphicsPath();
			if(radius != 0)
			{
				path.AddLine( rect.Left + radius, rect.Top, rect.Right - radius, rect.Top ); // top inner
				path.AddArc( rect.Right - ( radius * 2 ), rect.Top, radius * 2, radius * 2, 270, 90 ); // top right corner
				path.AddLine( rect.Right, rect.Top + radius, rect.Right, rect.Bottom - radius - 1 );
				path.AddArc( rect.Right - ( radius * 2 ), rect.Bottom - ( radius * 2 ), radius * 2, radius * 2, 0, 90 ); // bottom right corner
				path.AddLine( rect.Right - radius, rect.Bottom, rect.Left + radius, rect.Bottom); // bottom inner
				path.AddArc( rect.Left, rect.Bottom - ( radius * 2 ), radius * 2, radius * 2, 90, 90 ); // bottom left corner
				path.AddLine( rect.Left, rect.Bottom - radius, rect.Left, rect.Top + radius ); // left inner
				path.AddArc( rect.Left, rect.Top, radius * 2, radius * 2, 180, 90 ); // top left corner
			}
			else
			{
				path.AddRectangle(rect);
			}
			if(borderColor != Color.Transparent)
			{
				using(Pen pen = new Pen(borderColor))
				{
					pen.Width = penwidth;
					pen.LineJoin = LineJoin.Round;
					gc.DrawPath(pen,path);
				}
			}
		}
	
	}
}
