using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Shapes;

namespace SelriVo.Designer.Editing {
    /// <summary>
    /// Hosts one ResizeRotateChrome whose DataContext is the adorned item.
    /// </summary>
    public class ResizeRotateAdorner : Adorner {
        // To store and manage the adorner’s visual children.
        private VisualCollection visuals;

        // Resize and rotate chrome.
        internal ResizeRotateChrome chrome;

        // Initialize the ResizeRotateChrome.
        // Arguments:
        //		designerItem - the ContentControl to adorn
        public ResizeRotateAdorner(ContentControl designerItem)
            : base(designerItem) {
            this.SnapsToDevicePixels = true;

            chrome = new ResizeRotateChrome();
            chrome.DataContext = designerItem;

            // Add the chrome to the visual collection.
            visuals = new VisualCollection(this);
            visuals.Add(chrome);
        }

        // Arrange the adorners.
        // Arguments:
        //		arrangeBounds - the final size that was allocated for the adorner
        protected override Size ArrangeOverride(Size arrangeBounds) {
            chrome.Arrange(new Rect(arrangeBounds));


            double scale = 1d;
            
                scale = EditorHelper.CurrentSynoptic.GetScale();
            
            // Scale 0 is skipped to avoid dividing by zero. At scale 2, strokes become 0.5 so they
            // still draw one unit wide on screen. Parts are found by position in the chrome
            // template: a Rectangle at 0, a Line at 1, the rotate ellipse at 2 and handles at 3 to
            // 11.
            if (scale != 0d) {
                ((VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(chrome, 0), 1), 0) as Rectangle)).StrokeThickness = 1d / scale;
                ((VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(chrome, 0), 1), 1) as Line)).StrokeThickness = 1d / scale;


                Ellipse RotateEllipse = (VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(chrome, 0), 1), 2) as Ellipse);
                // Scales about its top-centre, so its top edge stays in place.
                RotateEllipse.RenderTransformOrigin = new Point(0.5, 0.0);
                RotateEllipse.RenderTransform = new ScaleTransform(1 / scale, 1 / scale);


                for (int i = 0; i < 9; i ++ ){
                    Ellipse handle = (VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(chrome, 0), 1), 3 + i) as Ellipse);
                    handle.RenderTransformOrigin = new Point(0.5, 0.5);
                    handle.RenderTransform = new ScaleTransform(1 / scale, 1 / scale);
                
                }
            }

            return arrangeBounds;
        }

        // Override the VisualChildrenCount and GetVisualChild properties to interface with 
        // the adorner's visual collection.
        protected override int VisualChildrenCount {
            // The chrome renders and receives input only through these two overrides.
            get { return visuals.Count; }
        }

        protected override Visual GetVisualChild(int index) {
            return visuals[index];
        }
    }
}
