// The root of a synoptic page. The engine reads
// OPCServerName, Description, IconSource, User and Device by reflection and sorts pages with
// CompareTo (Order); the designer edits the rest (grid, snap, view mode, group, help).
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace SelriVo.Icons
{
    public class SynopticCanvas : Canvas, IComparable
    {
        public enum CanvasViewMode { NormalMode, ResizeMode, StretchUniformFill }

        public enum Devices { Desktop, DesktopOnly, Phone, Touch, Widget }

        public string Description { get; set; }
        public string OPCServerName { get; set; }
        public int Order { get; set; }
        public string Group { get; set; }
        public string Help { get; set; }
        /// <summary>Lowest user level that may open the page.</summary>
        public int User { get; set; }
        public Devices Device { get; set; }
        public CanvasViewMode ViewMode { get; set; }
        public ImageSource IconSource { get; set; }
        public bool Snap { get; set; }
        public int SnapX { get; set; }
        public int SnapY { get; set; }

        public ImageSource BackgroundImageSource
        {
            get { return Background is ImageBrush ? ((ImageBrush)Background).ImageSource : null; }
            set { Background = value == null ? null : new ImageBrush(value); }
        }

        bool m_showgrid;
        /// <summary>Draws the snap grid (SnapX by SnapY) behind the icons.</summary>
        public bool ShowGrid
        {
            get { return m_showgrid; }
            set { m_showgrid = value; InvalidateVisual(); }
        }

        public SynopticCanvas()
        {
            Description = "";
            OPCServerName = "";
            Group = "";
            Help = "";
            SnapX = 10;
            SnapY = 10;
        }

        protected override void OnRender(DrawingContext dc)
        {
            base.OnRender(dc);
            if (!m_showgrid || SnapX <= 0 || SnapY <= 0) return;
            Pen pen = new Pen(Brushes.LightGray, 0.5);
            for (double x = 0; x <= ActualWidth; x += SnapX) dc.DrawLine(pen, new Point(x, 0), new Point(x, ActualHeight));
            for (double y = 0; y <= ActualHeight; y += SnapY) dc.DrawLine(pen, new Point(0, y), new Point(ActualWidth, y));
        }

        public int CompareTo(object obj)
        {
            return Order.CompareTo(((SynopticCanvas)obj).Order);
        }
    }
}
