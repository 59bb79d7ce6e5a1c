using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Imaging;

namespace SelriVo.Runtime.Controls
{
    public class CustomMouseCursor : UserControl
    {
        private Image m_cursorimage;
        public CustomMouseCursor()
        {
            this.m_cursorimage = new Image();
            // Starts collapsed, so a caller must set Visibility before the pointer shows even
            // after SetCursor.
            this.Visibility = System.Windows.Visibility.Collapsed;
            this.Content = m_cursorimage;
        }

        public void SetCursor(string resource)
        {
            // The path is relative, so it resolves against the application package; a malformed
            // string throws here.
            Uri imageUri = new Uri(resource, UriKind.Relative);
            BitmapImage bmpImage = new BitmapImage(imageUri);
            m_cursorimage.Source = bmpImage;
        }

        public void MoveTo(Point pt)
        {
            // These attached properties only take effect if this control's parent is a Canvas, and
            // the point is used as-is with no hotspot offset.
            this.SetValue(Canvas.LeftProperty, pt.X);
            this.SetValue(Canvas.TopProperty, pt.Y);
        }
    }
}
