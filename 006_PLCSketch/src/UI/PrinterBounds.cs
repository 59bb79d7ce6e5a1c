using System.Drawing;
using System.Drawing.Printing;

namespace PLCSketch.UI
{
    /// <summary>
    /// The area of the sheet the printer can print on, in the page's own coordinates (the
    /// graphics origin of a print page is the printable area's corner), turned with the page.
    /// </summary>
    public class PrinterBounds
    {
        public Rectangle Bounds;

        public PrinterBounds(PrintPageEventArgs e)
        {
            RectangleF area = e.PageSettings.PrintableArea;
            if (e.PageSettings.Landscape)
                Bounds = new Rectangle(0, 0, (int)area.Height, (int)area.Width);
            else
                Bounds = new Rectangle(0, 0, (int)area.Width, (int)area.Height);
        }
    }
}
