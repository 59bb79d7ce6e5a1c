/*
 * Moves the ContentControl found in the thumb's DataContext across its Canvas by the drag
 * distance, optionally snapping to a grid.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;

namespace SelriVo.Designer.Editing
{
    public class MoveThumb : Thumb
{
    public MoveThumb()
    {
        DragStarted += new DragStartedEventHandler(this.MoveThumb_DragStarted);
        DragDelta += new DragDeltaEventHandler(this.MoveThumb_DragDelta);
    }

    private void MoveThumb_DragStarted(object sender, DragStartedEventArgs e)
    {
        // The rotation is cached at drag start: either the whole RenderTransform, or the second
        // child of a TransformGroup whose first child DragDelta reads as a ScaleTransform.
        designerItem = DataContext as ContentControl;

        if (designerItem != null)
        {
            if (designerItem.RenderTransform is RotateTransform)
            {
                rotateTransform = designerItem.RenderTransform as RotateTransform;
            }
            else if (designerItem.RenderTransform is TransformGroup)
            {
                rotateTransform = (designerItem.RenderTransform as TransformGroup).Children[1] as RotateTransform;
            }
        }

    }

    private void MoveThumb_DragDelta(object sender, DragDeltaEventArgs e)
    {
        if (designerItem != null)
        {
            // Drag deltas arrive in the thumb's own coordinates inside the item, so mirrored axes
            // are negated and the delta is rotated into the canvas direction.
            Point p1 = new Point(e.HorizontalChange, e.VerticalChange);
            if (rotateTransform != null)
            {
                if (designerItem.RenderTransform is TransformGroup)
                {
                    ScaleTransform sx = (designerItem.RenderTransform as TransformGroup).Children[0] as ScaleTransform;
                    if (sx.ScaleX == -1)
                        p1.X = -p1.X;
                    if (sx.ScaleY == -1)
                        p1.Y = -p1.Y;

                }
                p1 = rotateTransform.Transform(p1);
            }
            double left = Canvas.GetLeft(designerItem) + p1.X;
            double top = Canvas.GetTop(designerItem) + p1.Y;

            // Snapping truncates to an integer and drops the remainder: with SnapX 10, 137.6
            // becomes 130, and -13 becomes -10.
            if (SynopticEditor.Snap)
            {
                left = ((int)left) - (((int)left) % SynopticEditor.SnapX);
                top = ((int)top) - (((int)top) % SynopticEditor.SnapY);
            }
            Canvas.SetLeft(designerItem, left);
            Canvas.SetTop(designerItem, top);
            
        }
    }
        
    Transform rotateTransform;
    ContentControl designerItem;
}
}
