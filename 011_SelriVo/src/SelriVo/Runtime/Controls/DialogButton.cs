/*
 * Provides a button whose look comes from its own markup resources, with a background image and a
 * caption exposed as dependency properties. The constructor loads the markup and applies the
 * "buttonStyle" resource. Each property's change callback writes the new value into the named
 * child elements imgBackground and txt. The mouse overrides drive two hover storyboards, playing
 * one forward on enter and the reverse one on leave.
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
    public partial class DialogButton : Button
    {
        /// <summary>
        /// The change callback copies each new value into imgBackground, so binding or setting this
        /// property updates the visible image.
        /// </summary>
        public static readonly DependencyProperty BackgroundImageSourceProperty = DependencyProperty.Register("BackgroundImageSource",
            typeof(ImageSource), typeof(DialogButton), new PropertyMetadata(null, new PropertyChangedCallback(OnImageChanged)));

        /// <summary>
        /// The default "" does not raise OnTextChanged, so txt keeps its markup text until Text is
        /// first set to a different value.
        /// </summary>
        public static readonly DependencyProperty TextProperty = DependencyProperty.Register("Text", typeof(string), typeof(DialogButton), new PropertyMetadata("", new PropertyChangedCallback(OnTextChanged)));
        public ImageSource BackgroundImageSource
        {
            get { return (ImageSource)GetValue(BackgroundImageSourceProperty); }
            set { SetValue(BackgroundImageSourceProperty, value); }
        }
        public string Text
        {
            get { return (string)GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }
        public DialogButton()
        {
            InitializeComponent();
            // This lookup must come after InitializeComponent, because the style lives in the
            // resources that call loads.
            Style = (Style)Resources["buttonStyle"];
        }
        protected override void OnMouseEnter(MouseEventArgs e)
        {
            base.OnMouseEnter(e);
            // The resource indexer gives null for a missing key, so a button without this
            // storyboard skips the animation.
            Storyboard storyboard = (Storyboard)Resources["mouseoverStoryboard"];
            if (storyboard != null)
                storyboard.Begin();
        }
        protected override void OnMouseLeave(MouseEventArgs e)
        {
            base.OnMouseLeave(e);
            // Stopping the forward animation first keeps it from competing with the reverse one
            // that starts next.
            Storyboard storyboard = (Storyboard)Resources["mouseoverStoryboard"];
            if (storyboard != null)
                storyboard.Stop();
            storyboard = (Storyboard)Resources["mouseoverStoryboardReverse"];
            if (storyboard != null)
                storyboard.Begin();
        }
        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
            // Pressing stops the hover animation at once.
            Storyboard storyboard = (Storyboard)Resources["mouseoverStoryboard"];
            if (storyboard != null)
                storyboard.Stop();
        }

        public static void OnImageChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            DialogButton dialogButton = (DialogButton)d;
            // The new value must be null or a BitmapSource; any other ImageSource kind makes this
            // cast throw.
            dialogButton.imgBackground.Source = (BitmapSource)e.NewValue;
        }
        public static void OnTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            DialogButton dialogButton = (DialogButton)d;
            dialogButton.txt.Text = (string)e.NewValue;
        }
    }
}
