using System.Drawing;
using System.Drawing.Printing;

namespace PLCSketch.UI
{
    /// <summary>
    /// The sheet inside the page's margins, in the page's own coordinates (the graphics origin of a
    /// print page is the printable area's corner, so the printer's hard margins are taken off).
    /// </summary>
    public class PrinterBounds
    {
        public Rectangle Bounds;

        public PrinterBounds(PrintPageEventArgs e)
        {
            Bounds = e.MarginBounds;
            Bounds.Offset(-(int)e.PageSettings.HardMarginX, -(int)e.PageSettings.HardMarginY);
        }
    }
}
