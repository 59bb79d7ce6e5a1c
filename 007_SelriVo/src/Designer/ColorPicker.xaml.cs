/*
 * A WPF color picker control. The user picks hue and saturation by dragging over an image, sets
 * lightness with BSlider and alpha with ASlider, types an #AARRGGBB string, or clicks one of five
 * favorite swatches. Sampling keeps an opaque base color in m_precolor, which FillGradient turns
 * into a lightness strip and BSlider shades. Input paths finish by assigning SelectedColor, which
 * repaints rctColor, raises ColorChanged and rewrites the text box. AlignColor works the other
 * way, moving the sliders and marker to match a color.
 */
namespace SelriVo.Designer {
    using System;
    using System.Collections.Generic;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Documents;
    using System.Windows.Input;
    using System.Windows.Media;
    using System.Windows.Media.Imaging;
    using System.Windows.Shapes;
    using System.Windows.Ink;

    public partial class ColorPicker : UserControl {
        /// <summary>
        /// Opaque base color taken from the last sample or alignment; FillGradient and
        /// BSlider_ValueChanged keep its hue and saturation and replace only lightness.
        /// </summary>
        private Color m_precolor;
        /// <summary>
        /// Alpha is held apart from the color channels and reapplied by each path that builds a new
        /// color.
        /// </summary>
        private byte m_alpha;
        private DrawingAttributes drawingAttributes = new DrawingAttributes();
        private bool IsMouseDown;
        private Color m_selectedColor = Colors.Transparent;
        private bool m_initialized;

        /// <summary>
        /// Static, so shared by every picker; FavColorsUpdate and fav_MouseDown index entries 0 to
        /// 4, so fewer than five entries throws.
        /// </summary>
        public static List<Color> FavColors = new List<Color>();
        /// <summary>
        /// Set true after a favorite click and cleared again by any AlignColor call.
        /// </summary>
        public static bool ChoiceFav = false;
        public static int NextFavColors = 0;

        public event ColorChangedDelegate ColorChanged;

        public ColorPicker() {
            m_initialized = false;
            m_precolor = Colors.White;
            InitializeComponent();
            Loaded += new RoutedEventHandler(ColorPicker_Loaded);
            txtColorString.KeyDown += new KeyEventHandler(txtColorString_KeyDown);
            CanvImage.MouseLeave += new MouseEventHandler(CanvImage_MouseLeave);
        }

        private void txtColorString_KeyDown(object sender, KeyEventArgs e) {
            if (e.Key == Key.Return) {
                // Short input is padded with zeros, so "#80FF" becomes "#80FF0000": alpha 0x80,
                // red 0xFF, green and blue 0. Text longer than nine characters is not cut and
                // falls to the reset branch.
                var s = txtColorString.Text.PadRight(9, '0');
                if (s.Length == 9 && s[0] == '#') {
                    try {
                        var alpha = Convert.ToByte(s.Substring(1, 2), 16);
                        var red = Convert.ToByte(s.Substring(3, 2), 16);

                        var green = Convert.ToByte(s.Substring(5, 2), 16);
                        var blue = Convert.ToByte(s.Substring(7, 2), 16);

                        // m_alpha must be set before AlignColor, which copies it into ASlider.
                        m_alpha = alpha;
                        SelectedColor = Color.FromArgb(alpha, red, green, blue);
                        AlignColor(m_selectedColor);
                    } catch {
                        if (txtColorString != null) {
                            txtColorString.Text = m_selectedColor.ToString();
                        }
                    }
                } else {
                    if (txtColorString != null) {
                        txtColorString.Text = m_selectedColor.ToString();
                    }
                }
            }
        }

        #region Public Properties
        /// <summary>
        /// Gets or sets the currently selected color.
        /// </summary>
        public Color SelectedColor {
            get {
                return m_selectedColor;
            }
            set {
                m_selectedColor = value;
                if (rctColor != null) {
                    // The preview uses m_alpha, not the alpha of the assigned value.
                    rctColor.Fill = new SolidColorBrush(Color.FromArgb(m_alpha,m_selectedColor.R, m_selectedColor.G, m_selectedColor.B));
                }
                // Raised on every assignment, even when the value is unchanged.
                if (ColorChanged != null) {
                    ColorChanged(this, new ColorChangedEventArgs(m_selectedColor));
                }
                // Update the string representation of the selected color.
                if (txtColorString != null) {
                    txtColorString.Text = m_selectedColor.ToString();
                }
            }
        }

        public class ColorChangedEventArgs {
            public Color Color;
            public string PropertyName;
            public object Owner;
            public FrameworkElement SelectedIcon { get; set; }
            public ColorChangedEventArgs(Color color) {
                Color = color;
            }
        }

        public delegate void ColorChangedDelegate(object sender, ColorChangedEventArgs e);

        #endregion
        /// <summary>
        /// Draws 241 horizontal lines from lightness 1 at the top to 0 at the bottom, each with the
        /// hue and saturation of m_precolor. With an ActualHeight of 240 each line is 1 pixel thick
        /// and 1 pixel apart.
        /// </summary>
        private void FillGradient() {
            cvsGradient.Children.Clear();
            byte r = m_precolor.R;
            byte g = m_precolor.G;
            byte b = m_precolor.B;
            var hsl = RGBHSL.RGB_to_HSL(System.Drawing.Color.FromArgb(r, g, b));

            double top = 0;
            double step = cvsGradient.ActualHeight / 240.0;

            for (int i = 240; i >= 0; i--) {
                var rgbResult = RGBHSL.HSL_to_RGB(new RGBHSL.HSL() { H = hsl.H, S = hsl.S, L = i / 240.0 });
                var val = new System.Windows.Shapes.Line();
                val.SnapsToDevicePixels = false;
                var newColor = Color.FromArgb(255, rgbResult.R, rgbResult.G, rgbResult.B);
                val.Stroke = new SolidColorBrush(newColor);
                val.StrokeThickness = cvsGradient.ActualHeight / 240.0;
                val.X1 = 0;
                val.X2 = cvsGradient.Width;
                val.Y1 = top;
                val.Y2 = top; top += step;
                this.cvsGradient.Children.Add(val);
            }
        }

        private void ColorPicker_Loaded(object sender, RoutedEventArgs e) {
            m_initialized = true;
            AlignColor(m_selectedColor);
        }

        private void CreateAlphaLinearBrush() {
            Color divColor = Color.FromArgb(0, SelectedColor.R, SelectedColor.G, SelectedColor.B);
            Color opacityFloor = Color.FromArgb(255, SelectedColor.R, SelectedColor.G, SelectedColor.B);

            LinearGradientBrush linearBrush = new LinearGradientBrush(divColor, opacityFloor,new Point(0, 0), new Point(1, 0));
        }

        /// <summary>
        /// Replaces the image that later drags sample from.
        /// </summary>
        private void Swatch_MouseLeftButtonDown(object sender, MouseButtonEventArgs e) {
            var selectedSwatch = sender as Image;
            ColorImage.Source = selectedSwatch.Source;
        }

        private void CanvImage_MouseLeave(object sender, MouseEventArgs e) {
            IsMouseDown = false;
        }

        private void CanvImage_MouseMove(object sender, MouseEventArgs e) {
            if (IsMouseDown) {
                try {
                    // A 1x1 crop at the pointer; a point outside the bitmap throws, and the outer
                    // catch then leaves the state as it was.
                    var vis = new CroppedBitmap(ColorImage.Source as BitmapSource, new Int32Rect((int)Mouse.GetPosition(CanvImage).X, (int)Mouse.GetPosition(CanvImage).Y, 1, 1));
                    var pix = new byte[4];
                    try {
                        // If the copy fails, pix stays all zeros and the sample becomes black.
                        vis.CopyPixels(pix, 4, 0);
                    } catch (Exception) {}
                    ellipsePixel.SetValue(Canvas.LeftProperty, Mouse.GetPosition(CanvImage).X - 5);
                    ellipsePixel.SetValue(Canvas.TopProperty, Mouse.GetPosition(CanvImage).Y - 5);

                    CanvImage.InvalidateVisual();

                    // Bytes are read in blue, green, red order, the layout of a Bgra32 pixel.
                    m_precolor = Color.FromArgb(255, pix[2], pix[1], pix[0]);

                    FillGradient();

                    // Resetting BSlider comes before the next assignment, so the sampled color,
                    // not a lightness-0 shade, is what remains selected.
                    BSlider.Value = 0;
                    SelectedColor = Color.FromArgb(m_alpha,m_precolor.R, m_precolor.G, m_precolor.B);

                } catch (Exception) {

                }
            }
        }

        private void CanvImage_MouseDown(object sender, MouseButtonEventArgs e) {
            IsMouseDown = true;
        }

        private void CanvImage_MouseUp(object sender, MouseButtonEventArgs e) {
            IsMouseDown = false;
        }

        private void ASlider_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e) {
            // The cast truncates, so a slider value of 127.6 gives alpha 127.
            m_alpha = (byte)e.NewValue;
            SelectedColor = Color.FromArgb(m_alpha, m_selectedColor.R, m_selectedColor.G, m_selectedColor.B);
        }

        private void BSlider_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e) {
            byte r = m_precolor.R;
            byte g = m_precolor.G;
            byte b = m_precolor.B;
            var hsl = RGBHSL.RGB_to_HSL(System.Drawing.Color.FromArgb(r, g, b));
            // NewValue is a double, so this maps 0 to 255 onto lightness 0 to 1; for example,
            // 127.5 gives 0.5.
            double l = e.NewValue / 255;
            var rgbResult = RGBHSL.HSL_to_RGB(new RGBHSL.HSL() { H = hsl.H, S = hsl.S, L = l });
            SelectedColor = Color.FromArgb(m_alpha,rgbResult.R,rgbResult.G,rgbResult.B);
        }
        /// <summary>
        /// Maps the color back onto the picker, treating H and S as fractions of the image size.
        /// With H 0.5, S 1, a 200-wide image and a 10-wide marker, x is 95 and y is -5.
        /// </summary>
        internal void AlignColor(Color color) {
            ChoiceFav = false;
            m_precolor = Color.FromArgb(255, color.R, color.G, color.B);
            byte r = color.R;
            byte g = color.G;
            byte b = color.B;
            var hsl = RGBHSL.RGB_to_HSL(System.Drawing.Color.FromArgb(r, g, b));

            BSlider.Value = hsl.L * 255;
            // ASlider takes m_alpha, not color.A, so callers set m_alpha first.
            ASlider.Value = m_alpha;

            double x = hsl.H * CanvImage.Width - ellipsePixel.Width / 2;
            double y = (1 - hsl.S) * CanvImage.Height - ellipsePixel.Height / 2;

            ellipsePixel.SetValue(Canvas.LeftProperty, x);
            ellipsePixel.SetValue(Canvas.TopProperty, y);

            FillGradient();
        }
        /// <summary>
        /// Fills the five swatches from the first five FavColors entries in order.
        /// </summary>
        internal void FavColorsUpdate() {
            fav1.Fill = new SolidColorBrush(FavColors[0]);
            fav2.Fill = new SolidColorBrush(FavColors[1]);
            fav3.Fill = new SolidColorBrush(FavColors[2]);
            fav4.Fill = new SolidColorBrush(FavColors[3]);
            fav5.Fill = new SolidColorBrush(FavColors[4]);

        }
        /// <summary>
        /// A sender that matches no swatch leaves SelectedColor unchanged, but the control is still
        /// realigned and ChoiceFav set.
        /// </summary>
        private void fav_MouseDown(object sender, MouseButtonEventArgs e) {

            if(sender == fav1) {
                SelectedColor = FavColors[0];
            }
            if (sender == fav2) {
                SelectedColor = FavColors[1];
            }
            if (sender == fav3) {
                SelectedColor = FavColors[2];
            }
            if (sender == fav4) {
                SelectedColor = FavColors[3];
            }
            if (sender == fav5) {
                SelectedColor = FavColors[4];
            }
            // Alpha is copied from the favorite before AlignColor so that ASlider shows it.
            m_alpha = SelectedColor.A;
            AlignColor(SelectedColor);
            // Set after AlignColor, which clears the flag.
            ChoiceFav = true;
        }
    }
}
