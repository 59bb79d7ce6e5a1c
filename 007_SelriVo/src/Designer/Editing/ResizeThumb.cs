// The handles of the resize/rotate chrome (Themes/Generic.xaml)
// that resize the selection; the alignment of a handle tells the sides it moves. While dragging, a
// SizeAdorner shows the size; at the end the selection reports it (PerformEndSizeChange).
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;

namespace SelriVo.Designer.Editing
{
    public class ResizeThumb : Thumb
    {
        ContentControl designerItem;
        AdornerLayer layer;
        SizeAdorner sizeAdorner;

        public ResizeThumb()
        {
            DragStarted += new DragStartedEventHandler(ResizeThumb_DragStarted);
            DragDelta += new DragDeltaEventHandler(ResizeThumb_DragDelta);
            DragCompleted += new DragCompletedEventHandler(ResizeThumb_DragCompleted);
        }

        void ResizeThumb_DragStarted(object sender, DragStartedEventArgs e)
        {
            designerItem = DataContext as ContentControl;
            if (designerItem == null) return;
            layer = AdornerLayer.GetAdornerLayer(designerItem);
            if (layer == null) return;
            sizeAdorner = new SizeAdorner(designerItem);
            layer.Add(sizeAdorner);
        }

        /// <summary>
        /// The change comes in the item's own (rotated, flipped) space. The moved sides go by it; the
        /// item's position moves so that the opposite sides stay where they are on the page.
        /// </summary>
        void ResizeThumb_DragDelta(object sender, DragDeltaEventArgs e)
        {
            if (designerItem == null) return;
            double dx = 0, dy = 0, dw = 0, dh = 0;
            if (HorizontalAlignment == HorizontalAlignment.Left)
            {
                dw = Math.Max(designerItem.Width - e.HorizontalChange, 1) - designerItem.Width;
                dx = -dw;
            }
            else if (HorizontalAlignment == HorizontalAlignment.Right)
                dw = Math.Max(designerItem.Width + e.HorizontalChange, 1) - designerItem.Width;
            if (VerticalAlignment == VerticalAlignment.Top)
            {
                dh = Math.Max(designerItem.Height - e.VerticalChange, 1) - designerItem.Height;
                dy = -dh;
            }
            else if (VerticalAlignment == VerticalAlignment.Bottom)
                dh = Math.Max(designerItem.Height + e.VerticalChange, 1) - designerItem.Height;

            // The item turns about its centre, which moves by half the change of size.
            Vector moved = new Vector(dx + dw / 2, dy + dh / 2);
            if (designerItem.RenderTransform != null)
                moved = designerItem.RenderTransform.Value.Transform(moved);
            Canvas.SetLeft(designerItem, Canvas.GetLeft(designerItem) + moved.X - dw / 2);
            Canvas.SetTop(designerItem, Canvas.GetTop(designerItem) + moved.Y - dh / 2);
            designerItem.Width += dw;
            designerItem.Height += dh;
        }

        void ResizeThumb_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            if (sizeAdorner != null)
            {
                layer.Remove(sizeAdorner);
                sizeAdorner = null;
            }
            if (designerItem is IconContainer)
                (designerItem as IconContainer).PerformEndSizeChange();
        }
    }
}
