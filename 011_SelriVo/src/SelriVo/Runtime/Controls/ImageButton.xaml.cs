/*
 * A button whose face shows an image held in a dependency property, and which plays storyboards
 * from its own resources as the pointer enters, leaves and presses it. Setting
 * BackgroundImageSource fires OnImageChanged, which copies the value into the imgBackground
 * element, so InitializeComponent must have run first. Enter starts magnifyStoryboard. Leave stops
 * it and starts magnifyStoryboardReverse. A left press stops it and raises ButtonClick with the
 * press's mouse arguments.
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
    public partial class ImageButton : Button
    {
        #region "Declarations"
        /// <summary>
        /// The default is null, so a new button shows no image until a source is set, and the
        /// callback runs only when the value actually changes.
        /// </summary>
        public static readonly DependencyProperty BackgroundImageSourceProperty =
           DependencyProperty.Register("BackgroundImageSource", typeof(ImageSource), typeof(ImageButton), new PropertyMetadata(null, OnImageChanged));
        #endregion
        #region "Events"
        /// <summary>
        /// Raised on the left-button press itself, synchronously from OnMouseLeftButtonDown, and
        /// carrying that press's mouse arguments.
        /// </summary>
        public event MouseButtonEventHandler ButtonClick;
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
        #endregion
        #region "Constructor"

        public ImageButton()
        {
            InitializeComponent();

            // The as cast means a missing or non-Style resource leaves Style null instead of
            // throwing.
            Style = Resources["buttonStyle"] as Style;
        }
        #endregion
        #region "Event Overrides"
        protected override void OnMouseEnter(MouseEventArgs e)
        {
            base.OnMouseEnter(e);
            // The storyboard is looked up by key on every event, and a missing key yields null, so
            // the animation is skipped.
            Storyboard stb = this.Resources["magnifyStoryboard"] as Storyboard;
            if (stb != null)
                stb.Begin();
        }

        protected override void OnMouseLeave(MouseEventArgs e)
        {
            base.OnMouseLeave(e);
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
            Storyboard stb = this.Resources["magnifyStoryboard"] as Storyboard;
            if (stb != null)
                stb.Stop();
            // The null check avoids a NullReferenceException when nothing has subscribed.
            if (this.ButtonClick != null)
                this.ButtonClick(this, e);
                
        }

        #endregion
        public static void OnImageChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ImageButton imgButton = (ImageButton) d;
            // Any ImageSource is accepted; null passes through
            // and clears the image.
            imgButton.imgBackground.Source = (ImageSource) e.NewValue;
        }
    }
}
