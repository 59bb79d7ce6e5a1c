// The mouse position SynopticEditor uses while a drag is
// under way, when Mouse.GetPosition is not updated; it reads the screen cursor instead.
using System.Windows;
using System.Windows.Media;

namespace SelriVo.Designer
{
    public static class MouseUtilities
    {
        public static Point CorrectGetPosition(Visual relativeTo)
        {
            System.Drawing.Point p = System.Windows.Forms.Control.MousePosition;
            return relativeTo.PointFromScreen(new Point(p.X, p.Y));
        }
    }
}
