/*
 * A button that shows one image twice, in a main image and a second image element, with a caption
 * below. It animates from storyboards in its own resources on enter, leave and press.
 * BackgroundImageSource and Text push new values through static callbacks into named child
 * elements, so InitializeComponent must have created them first. Loaded and every SizeChanged
 * reposition the caption border from the current width. A left press only stops the enter
 * animation and raises no event of its own.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Imaging;

namespace SelriVo.Runtime.Controls
{
    public partial class ImageReflectedButton : Button
    {
        #region "Declarations"
        public static readonly DependencyProperty BackgroundImageSourceProperty =
           DependencyProperty.Register("BackgroundImageSource", typeof(ImageSource), typeof(ImageReflectedButton), new PropertyMetadata(null, OnImageChanged));
        /// <summary>
        /// With an empty-string default, the callback never runs for that default. txtButton keeps
        /// its initial text until a different value is set.
        /// </summary>
        public static readonly DependencyProperty TextProperty =
           DependencyProperty.Register("Text", typeof(string), typeof(ImageReflectedButton), new PropertyMetadata("", OnTextChanged));
        #endregion
        #region "Properties"
        public ImageSource BackgroundImageSource
        {
            get
            {
                return (ImageSource)GetValue(BackgroundImageSourceProperty);
            }
            set
            {
                SetValue(BackgroundImageSourceProperty, value);
            }
        }
        public string Text
        {
            get
            {
                return (string) GetValue(TextProperty);
            }
            set
            {
                SetValue(TextProperty, value);
            }
        }
        #endregion
        #region "Constructor"

        public ImageReflectedButton()
        {
            InitializeComponent();

            // The as cast means a missing buttonStyle resource leaves Style null rather than
            // throwing.
            Style = Resources["buttonStyle"] as Style;
            Loaded += new RoutedEventHandler(ImageReflectedButton_Loaded);
            // SizeChangedEventArgs derives from RoutedEventArgs, so the lambda can forward it to
            // the same handler. Without this, the caption margin would stay at the width seen on
            // load.
            SizeChanged += (s, args) => ImageReflectedButton_Loaded(s, args);
        }

        void ImageReflectedButton_Loaded(object sender, RoutedEventArgs e)
        {
            // Runs on Loaded and on every size change using ActualWidth, so the margins follow the
            // rendered size. Example: width 90 gives margin (-90, 30, -90,
            // 0), letting the caption spread wider than the button and sit a third of the width
            // below.
            this.textBorder.Margin = new Thickness(-this.ActualWidth, this.ActualWidth / 3, -this.ActualWidth, 0);
        }
        #endregion
        #region "Event Overrides"
        protected override void OnMouseEnter(MouseEventArgs e)
        {
            base.OnMouseEnter(e);
            Storyboard stb = this.Resources["magnifyStoryboard"] as Storyboard;
            if (stb != null)
                stb.Begin();
        }

        protected override void OnMouseLeave(MouseEventArgs e)
        {
            base.OnMouseLeave(e);
            // The forward storyboard is stopped before the reverse one starts, so the two never
            // run at once.
            Storyboard stb = this.Resources["magnifyStoryboard"] as Storyboard;
            if (stb != null)
                stb.Stop();
            stb = this.Resources["magnifyStoryboardReverse"] as Storyboard;
            if (stb != null)
                stb.Begin();
        }

        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
            // Only the enter animation stops here. The reverse storyboard waits for OnMouseLeave.
            Storyboard stb = this.Resources["magnifyStoryboard"] as Storyboard;
            if (stb != null)
                stb.Stop();
        }

        #endregion
        public static void OnImageChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ImageReflectedButton imgButton = (ImageReflectedButton)d;
            // The same source feeds both the image and its mirrored copy; any ImageSource is
            // accepted, while null clears both.
            imgButton.imgBackground.Source = (ImageSource)e.NewValue;
            imgButton.imgReflectedBackground.Source = (ImageSource)e.NewValue;
        }
        public static void OnTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ImageReflectedButton imgButton = (ImageReflectedButton)d;
            // A null Text is assigned unchanged.
            imgButton.txtButton.Text = (string)e.NewValue;
        }
    }
}
