// The handle of the resize/rotate chrome (Themes/Generic.xaml)
// that turns the selection about its centre; at the end the editor rotates the icon by the angle
// dragged, as its rotate command does.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;

namespace SelriVo.Designer.Editing
{
    public class RotateThumb : Thumb
    {
        ContentControl designerItem;
        Canvas canvas;
        RotateTransform rotateTransform;
        Point centre;
        Vector start;
        double startAngle;

        public RotateThumb()
        {
            DragStarted += new DragStartedEventHandler(RotateThumb_DragStarted);
            DragDelta += new DragDeltaEventHandler(RotateThumb_DragDelta);
            DragCompleted += new DragCompletedEventHandler(RotateThumb_DragCompleted);
        }

        /// <summary>Only a single icon turns: its transform (flip, then rotation) is the selection's.</summary>
        void RotateThumb_DragStarted(object sender, DragStartedEventArgs e)
        {
            designerItem = DataContext as ContentControl;
            canvas = designerItem == null ? null : VisualTreeHelper.GetParent(designerItem) as Canvas;
            rotateTransform = designerItem != null && designerItem.RenderTransform is TransformGroup ? (designerItem.RenderTransform as TransformGroup).Children[1] as RotateTransform : null;
            if (canvas == null || rotateTransform == null) return;
            centre = designerItem.TranslatePoint(new Point(designerItem.ActualWidth * designerItem.RenderTransformOrigin.X, designerItem.ActualHeight * designerItem.RenderTransformOrigin.Y), canvas);
            start = Mouse.GetPosition(canvas) - centre;
            startAngle = rotateTransform.Angle;
        }

        void RotateThumb_DragDelta(object sender, DragDeltaEventArgs e)
        {
            if (canvas == null || rotateTransform == null) return;
            rotateTransform.Angle = startAngle + Math.Round(Vector.AngleBetween(start, Mouse.GetPosition(canvas) - centre), 0);
        }

        void RotateThumb_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            if (canvas == null || rotateTransform == null) return;
            EditorHelper.CurrentSynoptic.RelativeRotate((int)(rotateTransform.Angle - startAngle));
        }
    }
}
