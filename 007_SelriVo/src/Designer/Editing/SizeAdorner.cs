/*
 * Draws a size chrome over a ContentControl and keeps its marks the same size on screen at any
 * zoom. The adorner's only visual child is a SizeChrome whose DataContext is the adorned item.
 * ArrangeOverride fits the chrome to the whole adorner, then reaches into the chrome's template to
 * counter-scale its strokes and text by the current scale and to mirror the text when the view is
 * flipped.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Shapes;

namespace SelriVo.Designer.Editing
{
    public class SizeAdorner : Adorner
    {
        // Resize chrome.
        private SizeChrome chrome;
        private VisualCollection visuals;
        private ContentControl designerItem;

        protected override int VisualChildrenCount
        {
            get { return visuals.Count; }
        }

        public SizeAdorner(ContentControl designerItem)
            : base(designerItem)
        {
            this.SnapsToDevicePixels = true;
            this.designerItem = designerItem;

            chrome = new SizeChrome();
            chrome.DataContext = designerItem;

            // Add the chrome to the visual collection.
            visuals = new VisualCollection(this);
            visuals.Add(chrome);
        }

        protected override Visual GetVisualChild(int index)
        {
            return visuals[index];
        }

        // Arrange the adorners.
        // Arguments:
        //		arrangeBounds - the final size that was allocated for the adorner
        protected override Size ArrangeOverride(Size arrangeBounds) {


            chrome.Arrange(new Rect(new Point(0, 0), arrangeBounds));

            double scale = 1d;

            scale = EditorHelper.CurrentSynoptic.GetScale();
            
            // The casts need the chrome's template root to hold a Path at child indices 0 and 2
            // and a TextBlock at 1 and 3; any other layout gives null and throws. At scale 2,
            // strokes become 0.5 units wide and the text is scaled by 0.5, so both look unchanged
            // on screen.
            if(scale != 0d){
                ((VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(chrome, 0), 0) as Path)).StrokeThickness = 1d / scale;
                ((VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(chrome, 0), 2) as Path)).StrokeThickness = 1d / scale;

                
                TextBlock XBlock = (VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(chrome, 0), 1) as TextBlock);
                XBlock.RenderTransformOrigin = new Point(0.5, 0.5);
                XBlock.RenderTransform = new ScaleTransform(1 / scale, 1 / scale);

                TextBlock YBlock = (VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(chrome, 0), 3) as TextBlock);
                YBlock.RenderTransformOrigin = new Point(0.5, 0.5);
                YBlock.RenderTransform = new ScaleTransform(1 / scale, 1 / scale);
            }



            // A single ScaleTransform, shared by both TextBlocks, replaces the counter-scale above
            // and negates each flipped axis. With FlipH at scale 2 it becomes ScaleX -0.5 and
            // ScaleY 0.5.
            if(EditorHelper.CurrentSynoptic.GetFlipH() || EditorHelper.CurrentSynoptic.GetFlipV()){
                ScaleTransform tr = new ScaleTransform();
                tr.ScaleX = 1 / scale;
                tr.ScaleY = 1 / scale;
                if(EditorHelper.CurrentSynoptic.GetFlipH()){
                    tr.ScaleX = -1 / scale;
                }
                if(EditorHelper.CurrentSynoptic.GetFlipV()){
                    tr.ScaleY = -1 / scale;
                }

                TextBlock XBlock = (VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(chrome, 0), 1) as TextBlock);
                XBlock.RenderTransformOrigin = new Point(0.5, 0.5);
                XBlock.RenderTransform = tr;

                TextBlock YBlock = (VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(chrome, 0), 3) as TextBlock);
                YBlock.RenderTransformOrigin = new Point(0.5, 0.5);
                YBlock.RenderTransform = tr;

            }
            // The adorner claims all the size it was given.
            return arrangeBounds;
        }
    }
}
