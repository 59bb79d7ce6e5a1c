// The synoptic icons that 006 and 007 name in code
// (toolbox entries, property editors, tag scans). Each is an IconBase with the properties that
// 007's XamlCreator snippets and PropertyEditor rows set, each a dependency property of the icon's
// own type (the engine reads a page's tag bindings from the type's own fields), drawn plainly:
// images for the image icons, framed text for the value icons, DrawingContext for the gauges.
// The static AddOtherItems give the extra tags an icon's dialog reads, from the item names the
// dialogs of this folder use ("<prefix>[Name]", prefix = the bound ItemID up to '[').
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using System.Windows.Threading;
using SelriVo.Runtime;
using SelriVo.Icons.Dialogs;

namespace SelriVo.Icons
{
    static class IconHelper
    {
        internal static DependencyProperty Register<T>(string name, Type owner, T value, PropertyChangedCallback changed = null)
        {
            return DependencyProperty.Register(name, typeof(T), owner, new PropertyMetadata(value, changed));
        }

        /// <summary>A property the icon draws itself (OnRender) with.</summary>
        internal static DependencyProperty Drawn<T>(string name, Type owner, T value)
        {
            return DependencyProperty.Register(name, typeof(T), owner, new FrameworkPropertyMetadata(value, FrameworkPropertyMetadataOptions.AffectsRender));
        }

        /// <summary>Prefix of a structured item ID ("PLC.Loop1[X]" gives "PLC.Loop1"), or null.</summary>
        internal static string Prefix(string itemid)
        {
            return (itemid != null && itemid.Contains("[")) ? itemid.Substring(0, itemid.IndexOf("[")) : null;
        }

        internal static void Add(ref List<string> items, string prefix, params string[] names)
        {
            if (items == null || prefix == null) return;
            foreach (string name in names) items.Add(prefix + "[" + name + "]");
        }

        internal static string BoundItemID(FrameworkElement icon, DependencyProperty property)
        {
            BindingExpression expression = icon.GetBindingExpression(property);
            SEBinding binding = expression == null ? null : expression.ParentBinding as SEBinding;
            return binding == null ? null : binding.ItemID;
        }

        internal static void Bind(FrameworkElement target, DependencyProperty property, IconBase icon, string path)
        {
            target.SetBinding(property, new Binding(path) { Source = icon, Mode = BindingMode.OneWay });
        }

        /// <summary>Binds target's property to convert(the icon's values at paths).</summary>
        internal static void Bind(FrameworkElement target, DependencyProperty property, IconBase icon, Func<object[], object> convert, params string[] paths)
        {
            MultiBinding binding = new MultiBinding() { Converter = new Converter(convert), Mode = BindingMode.OneWay };
            foreach (string path in paths) binding.Bindings.Add(new Binding(path) { Source = icon });
            target.SetBinding(property, binding);
        }

        class Converter : IMultiValueConverter
        {
            readonly Func<object[], object> m_convert;
            public Converter(Func<object[], object> convert) { m_convert = convert; }
            public object Convert(object[] values, Type t, object p, CultureInfo c) { return m_convert(values); }
            public object[] ConvertBack(object value, Type[] t, object p, CultureInfo c) { throw new NotSupportedException(); }
        }

        internal static Image ImageOf(IconBase icon, string property)
        {
            Image image = new Image() { Stretch = Stretch.Fill };
            Bind(image, Image.SourceProperty, icon, property);
            return image;
        }

        /// <summary>Image1Source while the state paths give an odd number of trues (IsOn, InverseMode), else Image0Source.</summary>
        internal static Image StateImage(IconBase icon, params string[] state)
        {
            Image image = new Image() { Stretch = Stretch.Fill };
            Bind(image, Image.SourceProperty, icon, v => v.Skip(2).Count(b => b is bool && (bool)b) % 2 == 1 ? v[1] : v[0], new[] { "Image0Source", "Image1Source" }.Concat(state).ToArray());
            return image;
        }

        internal static TextBlock TextOf(IconBase icon, string property)
        {
            TextBlock text = new TextBlock() { HorizontalAlignment = HorizontalAlignment.Center, VerticalAlignment = VerticalAlignment.Center };
            Bind(text, TextBlock.TextProperty, icon, property);
            return text;
        }

        /// <summary>text in the icon's text box: TextBackground, TextBorder*, Text*Alignment.</summary>
        internal static Border Framed(IconBase icon, FrameworkElement text)
        {
            Border border = new Border() { Child = text };
            Bind(border, Border.BackgroundProperty, icon, "TextBackground");
            Bind(border, Border.BorderBrushProperty, icon, "TextBorderBrush");
            Bind(border, Border.BorderThicknessProperty, icon, "TextBorderThickness");
            Bind(border, Border.CornerRadiusProperty, icon, "TextBorderRadius");
            Bind(text, FrameworkElement.HorizontalAlignmentProperty, icon, "TextHorizontalAlignment");
            Bind(text, FrameworkElement.VerticalAlignmentProperty, icon, "TextVerticalAlignment");
            return border;
        }

        /// <summary>A regulator's picture (mirrored by FlipBackgroundImage) with its Text at ValueLeftPosition, ValueTopPosition.</summary>
        internal static Grid WithValue(IconBase icon, Image image)
        {
            image.RenderTransformOrigin = new Point(0.5, 0.5);
            Bind(image, UIElement.RenderTransformProperty, icon, v => new ScaleTransform((bool)v[0] ? -1 : 1, 1), "FlipBackgroundImage");
            TextBlock text = new TextBlock();
            Bind(text, TextBlock.TextProperty, icon, "Text");
            Bind(text, Canvas.LeftProperty, icon, v => (double)(uint)v[0], "ValueLeftPosition");
            Bind(text, Canvas.TopProperty, icon, v => (double)(uint)v[0], "ValueTopPosition");
            Canvas canvas = new Canvas();
            canvas.Children.Add(text);
            Grid grid = new Grid();
            grid.Children.Add(image);
            grid.Children.Add(canvas);
            return grid;
        }

        /// <summary>Draws text centred on center in the icon's font.</summary>
        internal static void DrawText(DrawingContext dc, Control icon, string text, double size, Point center)
        {
            if (size <= 0 || string.IsNullOrEmpty(text)) return;
            FormattedText formatted = new FormattedText(text, CultureInfo.CurrentCulture, FlowDirection.LeftToRight,
                new Typeface(icon.FontFamily, icon.FontStyle, icon.FontWeight, icon.FontStretch), size, icon.Foreground, VisualTreeHelper.GetDpi(icon).PixelsPerDip);
            dc.DrawText(formatted, new Point(center.X - formatted.Width / 2, center.Y - formatted.Height / 2));
        }
    }

    /// <summary>A value shown as text in a framed box (bound with SENumericBinding and the like); typed in unless read-only.</summary>
    public class TextDisplay : IconBase
    {
        public static readonly DependencyProperty TextProperty = IconHelper.Register<object>("Text", typeof(TextDisplay), "");
        public static readonly DependencyProperty TextHorizontalAlignmentProperty = IconHelper.Register("TextHorizontalAlignment", typeof(TextDisplay), HorizontalAlignment.Center);
        public static readonly DependencyProperty TextVerticalAlignmentProperty = IconHelper.Register("TextVerticalAlignment", typeof(TextDisplay), VerticalAlignment.Center);
        public static readonly DependencyProperty TextBackgroundProperty = IconHelper.Register<Brush>("TextBackground", typeof(TextDisplay), null);
        public static readonly DependencyProperty TextBorderBrushProperty = IconHelper.Register<Brush>("TextBorderBrush", typeof(TextDisplay), null);
        public static readonly DependencyProperty TextBorderThicknessProperty = IconHelper.Register("TextBorderThickness", typeof(TextDisplay), new Thickness());
        public static readonly DependencyProperty TextBorderRadiusProperty = IconHelper.Register("TextBorderRadius", typeof(TextDisplay), new CornerRadius());
        public static readonly DependencyProperty IsReadOnlyProperty = IconHelper.Register("IsReadOnly", typeof(TextDisplay), true);
        public static readonly DependencyProperty DialogModifyProperty = IconHelper.Register("DialogModify", typeof(TextDisplay), false);
        public object Text { get { return GetValue(TextProperty); } set { SetValue(TextProperty, value); } }
        public HorizontalAlignment TextHorizontalAlignment { get { return (HorizontalAlignment)GetValue(TextHorizontalAlignmentProperty); } set { SetValue(TextHorizontalAlignmentProperty, value); } }
        public VerticalAlignment TextVerticalAlignment { get { return (VerticalAlignment)GetValue(TextVerticalAlignmentProperty); } set { SetValue(TextVerticalAlignmentProperty, value); } }
        public Brush TextBackground { get { return (Brush)GetValue(TextBackgroundProperty); } set { SetValue(TextBackgroundProperty, value); } }
        public Brush TextBorderBrush { get { return (Brush)GetValue(TextBorderBrushProperty); } set { SetValue(TextBorderBrushProperty, value); } }
        public Thickness TextBorderThickness { get { return (Thickness)GetValue(TextBorderThicknessProperty); } set { SetValue(TextBorderThicknessProperty, value); } }
        public CornerRadius TextBorderRadius { get { return (CornerRadius)GetValue(TextBorderRadiusProperty); } set { SetValue(TextBorderRadiusProperty, value); } }
        public bool IsReadOnly { get { return (bool)GetValue(IsReadOnlyProperty); } set { SetValue(IsReadOnlyProperty, value); } }
        /// <summary>The value is changed in a dialog (ValueDialog), not typed in the box.</summary>
        public bool DialogModify { get { return (bool)GetValue(DialogModifyProperty); } set { SetValue(DialogModifyProperty, value); } }
        public TextDisplay()
        {
            TextBox box = new TextBox() { Background = null, BorderThickness = new Thickness(0), Focusable = !DesignMode };
            IconHelper.Bind(box, TextBox.TextProperty, this, "Text");
            IconHelper.Bind(box, TextBox.ForegroundProperty, this, "Foreground");
            IconHelper.Bind(box, TextBoxBase.IsReadOnlyProperty, this, v => (bool)v[0] || (bool)v[1], "IsReadOnly", "DialogModify");
            Content = IconHelper.Framed(this, box);
        }
    }

    /// <summary>A setpoint shown as text, raised and lowered by Increment with its up and down buttons.</summary>
    public class SetpointDisplay : IconBase
    {
        public static readonly DependencyProperty ValueProperty = IconHelper.Register("Value", typeof(SetpointDisplay), 0.0);
        public static readonly DependencyProperty IncrementProperty = IconHelper.Register("Increment", typeof(SetpointDisplay), 1.0);
        public static readonly DependencyProperty ButtonSizeProperty = IconHelper.Register("ButtonSize", typeof(SetpointDisplay), 30.0);
        public static readonly DependencyProperty ImageUpSourceProperty = IconHelper.Register<ImageSource>("ImageUpSource", typeof(SetpointDisplay), null);
        public static readonly DependencyProperty ImageDwSourceProperty = IconHelper.Register<ImageSource>("ImageDwSource", typeof(SetpointDisplay), null);
        public static readonly DependencyProperty TextHorizontalAlignmentProperty = IconHelper.Register("TextHorizontalAlignment", typeof(SetpointDisplay), HorizontalAlignment.Center);
        public static readonly DependencyProperty TextVerticalAlignmentProperty = IconHelper.Register("TextVerticalAlignment", typeof(SetpointDisplay), VerticalAlignment.Center);
        public static readonly DependencyProperty TextBackgroundProperty = IconHelper.Register<Brush>("TextBackground", typeof(SetpointDisplay), null);
        public static readonly DependencyProperty TextBorderBrushProperty = IconHelper.Register<Brush>("TextBorderBrush", typeof(SetpointDisplay), null);
        public static readonly DependencyProperty TextBorderThicknessProperty = IconHelper.Register("TextBorderThickness", typeof(SetpointDisplay), new Thickness());
        public static readonly DependencyProperty TextBorderRadiusProperty = IconHelper.Register("TextBorderRadius", typeof(SetpointDisplay), new CornerRadius());
        public double Value { get { return (double)GetValue(ValueProperty); } set { SetValue(ValueProperty, value); } }
        public double Increment { get { return (double)GetValue(IncrementProperty); } set { SetValue(IncrementProperty, value); } }
        public double ButtonSize { get { return (double)GetValue(ButtonSizeProperty); } set { SetValue(ButtonSizeProperty, value); } }
        public ImageSource ImageUpSource { get { return (ImageSource)GetValue(ImageUpSourceProperty); } set { SetValue(ImageUpSourceProperty, value); } }
        public ImageSource ImageDwSource { get { return (ImageSource)GetValue(ImageDwSourceProperty); } set { SetValue(ImageDwSourceProperty, value); } }
        public HorizontalAlignment TextHorizontalAlignment { get { return (HorizontalAlignment)GetValue(TextHorizontalAlignmentProperty); } set { SetValue(TextHorizontalAlignmentProperty, value); } }
        public VerticalAlignment TextVerticalAlignment { get { return (VerticalAlignment)GetValue(TextVerticalAlignmentProperty); } set { SetValue(TextVerticalAlignmentProperty, value); } }
        public Brush TextBackground { get { return (Brush)GetValue(TextBackgroundProperty); } set { SetValue(TextBackgroundProperty, value); } }
        public Brush TextBorderBrush { get { return (Brush)GetValue(TextBorderBrushProperty); } set { SetValue(TextBorderBrushProperty, value); } }
        public Thickness TextBorderThickness { get { return (Thickness)GetValue(TextBorderThicknessProperty); } set { SetValue(TextBorderThicknessProperty, value); } }
        public CornerRadius TextBorderRadius { get { return (CornerRadius)GetValue(TextBorderRadiusProperty); } set { SetValue(TextBorderRadiusProperty, value); } }
        public SetpointDisplay()
        {
            DockPanel panel = new DockPanel();
            panel.Children.Add(Button("ImageUpSource", 1, Dock.Top));
            panel.Children.Add(Button("ImageDwSource", -1, Dock.Bottom));
            panel.Children.Add(IconHelper.Framed(this, IconHelper.TextOf(this, "Value")));
            Content = panel;
        }
        Image Button(string source, int direction, Dock dock)
        {
            Image button = IconHelper.ImageOf(this, source);
            button.Stretch = Stretch.Uniform;
            IconHelper.Bind(button, HeightProperty, this, "ButtonSize");
            DockPanel.SetDock(button, dock);
            button.MouseLeftButtonDown += (s, e) => { if (!DesignMode) SetCurrentValue(ValueProperty, Value + direction * Increment); };
            return button;
        }
    }

    /// <summary>A button image that runs ExeCommand (OPEN_SYNOPTIC, OPEN_ALARMS...) with its parameters.</summary>
    public class Command : IconBase
    {
        public static readonly DependencyProperty ImageSourceProperty = IconHelper.Register<ImageSource>("ImageSource", typeof(Command), null);
        public static readonly DependencyProperty ExeCommandProperty = IconHelper.Register<string>("ExeCommand", typeof(Command), "");
        public static readonly DependencyProperty Parameters1Property = IconHelper.Register<string>("Parameters1", typeof(Command), "");
        public static readonly DependencyProperty Parameters2Property = IconHelper.Register<string>("Parameters2", typeof(Command), "");
        public ImageSource ImageSource { get { return (ImageSource)GetValue(ImageSourceProperty); } set { SetValue(ImageSourceProperty, value); } }
        public string ExeCommand { get { return (string)GetValue(ExeCommandProperty); } set { SetValue(ExeCommandProperty, value); } }
        public string Parameters1 { get { return (string)GetValue(Parameters1Property); } set { SetValue(Parameters1Property, value); } }
        public string Parameters2 { get { return (string)GetValue(Parameters2Property); } set { SetValue(Parameters2Property, value); } }
        public Command() { Content = IconHelper.ImageOf(this, "ImageSource"); }
    }

    /// <summary>A date/time shown as text in a framed box (SEDateTimeBinding).</summary>
    public class Clock : IconBase
    {
        public static readonly DependencyProperty TextProperty = IconHelper.Register<object>("Text", typeof(Clock), "");
        public static readonly DependencyProperty TextHorizontalAlignmentProperty = IconHelper.Register("TextHorizontalAlignment", typeof(Clock), HorizontalAlignment.Center);
        public static readonly DependencyProperty TextVerticalAlignmentProperty = IconHelper.Register("TextVerticalAlignment", typeof(Clock), VerticalAlignment.Center);
        public static readonly DependencyProperty TextBackgroundProperty = IconHelper.Register<Brush>("TextBackground", typeof(Clock), null);
        public static readonly DependencyProperty TextBorderBrushProperty = IconHelper.Register<Brush>("TextBorderBrush", typeof(Clock), null);
        public static readonly DependencyProperty TextBorderThicknessProperty = IconHelper.Register("TextBorderThickness", typeof(Clock), new Thickness());
        public static readonly DependencyProperty TextBorderRadiusProperty = IconHelper.Register("TextBorderRadius", typeof(Clock), new CornerRadius());
        public object Text { get { return GetValue(TextProperty); } set { SetValue(TextProperty, value); } }
        public HorizontalAlignment TextHorizontalAlignment { get { return (HorizontalAlignment)GetValue(TextHorizontalAlignmentProperty); } set { SetValue(TextHorizontalAlignmentProperty, value); } }
        public VerticalAlignment TextVerticalAlignment { get { return (VerticalAlignment)GetValue(TextVerticalAlignmentProperty); } set { SetValue(TextVerticalAlignmentProperty, value); } }
        public Brush TextBackground { get { return (Brush)GetValue(TextBackgroundProperty); } set { SetValue(TextBackgroundProperty, value); } }
        public Brush TextBorderBrush { get { return (Brush)GetValue(TextBorderBrushProperty); } set { SetValue(TextBorderBrushProperty, value); } }
        public Thickness TextBorderThickness { get { return (Thickness)GetValue(TextBorderThicknessProperty); } set { SetValue(TextBorderThicknessProperty, value); } }
        public CornerRadius TextBorderRadius { get { return (CornerRadius)GetValue(TextBorderRadiusProperty); } set { SetValue(TextBorderRadiusProperty, value); } }
        public Clock() { Content = IconHelper.Framed(this, IconHelper.TextOf(this, "Text")); }
    }

    /// <summary>A still image.</summary>
    public class ExtendedImage : IconBase
    {
        public static readonly DependencyProperty BackgroundImageSourceProperty = IconHelper.Register<ImageSource>("BackgroundImageSource", typeof(ExtendedImage), null);
        public ImageSource BackgroundImageSource { get { return (ImageSource)GetValue(BackgroundImageSourceProperty); } set { SetValue(BackgroundImageSourceProperty, value); } }
        public ExtendedImage() { Content = IconHelper.ImageOf(this, "BackgroundImageSource"); }
    }

    /// <summary>An image that turns while IsOn, RotationSpeed turns a second, clockwise or not.</summary>
    public class RotateImage : IconBase
    {
        public static readonly DependencyProperty ImageSourceProperty = IconHelper.Register<ImageSource>("ImageSource", typeof(RotateImage), null);
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register("IsOn", typeof(RotateImage), false, OnSpinChanged);
        public static readonly DependencyProperty ClockWiseProperty = IconHelper.Register("ClockWise", typeof(RotateImage), true, OnSpinChanged);
        public static readonly DependencyProperty RotationSpeedProperty = IconHelper.Register("RotationSpeed", typeof(RotateImage), 1.0, OnSpinChanged);
        public ImageSource ImageSource { get { return (ImageSource)GetValue(ImageSourceProperty); } set { SetValue(ImageSourceProperty, value); } }
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public bool ClockWise { get { return (bool)GetValue(ClockWiseProperty); } set { SetValue(ClockWiseProperty, value); } }
        public double RotationSpeed { get { return (double)GetValue(RotationSpeedProperty); } set { SetValue(RotationSpeedProperty, value); } }
        RotateTransform m_rotation = new RotateTransform();
        public RotateImage()
        {
            Image image = IconHelper.ImageOf(this, "ImageSource");
            image.RenderTransformOrigin = new Point(0.5, 0.5);
            image.RenderTransform = m_rotation;
            Content = image;
        }
        static void OnSpinChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            RotateImage icon = (RotateImage)d;
            icon.m_rotation.BeginAnimation(RotateTransform.AngleProperty, icon.IsOn && icon.RotationSpeed > 0
                ? new DoubleAnimation(0, icon.ClockWise ? 360 : -360, TimeSpan.FromSeconds(1 / icon.RotationSpeed)) { RepeatBehavior = RepeatBehavior.Forever } : null);
        }
    }

    /// <summary>An animation: frames F1..F4 (those set) in turn while running (IsOn, or not IsOn in InverseMode), F0 while stopped.</summary>
    public class Movie : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register("IsOn", typeof(Movie), false, OnMovieChanged);
        public static readonly DependencyProperty InverseModeProperty = IconHelper.Register("InverseMode", typeof(Movie), false, OnMovieChanged);
        public static readonly DependencyProperty F0SourceProperty = IconHelper.Register<ImageSource>("F0Source", typeof(Movie), null, OnMovieChanged);
        public static readonly DependencyProperty F1SourceProperty = IconHelper.Register<ImageSource>("F1Source", typeof(Movie), null, OnMovieChanged);
        public static readonly DependencyProperty F2SourceProperty = IconHelper.Register<ImageSource>("F2Source", typeof(Movie), null, OnMovieChanged);
        public static readonly DependencyProperty F3SourceProperty = IconHelper.Register<ImageSource>("F3Source", typeof(Movie), null, OnMovieChanged);
        public static readonly DependencyProperty F4SourceProperty = IconHelper.Register<ImageSource>("F4Source", typeof(Movie), null, OnMovieChanged);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public bool InverseMode { get { return (bool)GetValue(InverseModeProperty); } set { SetValue(InverseModeProperty, value); } }
        public ImageSource F0Source { get { return (ImageSource)GetValue(F0SourceProperty); } set { SetValue(F0SourceProperty, value); } }
        public ImageSource F1Source { get { return (ImageSource)GetValue(F1SourceProperty); } set { SetValue(F1SourceProperty, value); } }
        public ImageSource F2Source { get { return (ImageSource)GetValue(F2SourceProperty); } set { SetValue(F2SourceProperty, value); } }
        public ImageSource F3Source { get { return (ImageSource)GetValue(F3SourceProperty); } set { SetValue(F3SourceProperty, value); } }
        public ImageSource F4Source { get { return (ImageSource)GetValue(F4SourceProperty); } set { SetValue(F4SourceProperty, value); } }
        Image m_image = new Image() { Stretch = Stretch.Fill };
        DispatcherTimer m_timer = new DispatcherTimer() { Interval = TimeSpan.FromMilliseconds(200) };
        int m_frame;
        public Movie()
        {
            m_timer.Tick += (s, e) => NextFrame();
            Content = m_image;
        }
        static void OnMovieChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Movie icon = (Movie)d;
            icon.m_timer.IsEnabled = icon.IsOn != icon.InverseMode;
            icon.NextFrame();
        }
        void NextFrame()
        {
            ImageSource[] frames = new[] { F1Source, F2Source, F3Source, F4Source }.Where(f => f != null).ToArray();
            m_image.Source = m_timer.IsEnabled && frames.Length > 0 ? frames[m_frame++ % frames.Length] : F0Source;
        }
        public override void Dispose()
        {
            m_timer.Stop();
            base.Dispose();
        }
    }

    /// <summary>
    /// An image and text chosen by Value: those of the first condition that holds (a number, with
    /// =, &lt;&gt;, &lt;, &lt;=, &gt; or &gt;= before it; = when none), else the default ones.
    /// </summary>
    public class StatusImage : IconBase
    {
        public static readonly DependencyProperty ValueProperty = IconHelper.Register("Value", typeof(StatusImage), 0.0, OnStatusChanged);
        public static readonly DependencyProperty Condition1Property = IconHelper.Register("Condition1", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Condition2Property = IconHelper.Register("Condition2", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Condition3Property = IconHelper.Register("Condition3", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Condition4Property = IconHelper.Register("Condition4", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Condition5Property = IconHelper.Register("Condition5", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Condition6Property = IconHelper.Register("Condition6", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Image1SourceProperty = IconHelper.Register<ImageSource>("Image1Source", typeof(StatusImage), null, OnStatusChanged);
        public static readonly DependencyProperty Image2SourceProperty = IconHelper.Register<ImageSource>("Image2Source", typeof(StatusImage), null, OnStatusChanged);
        public static readonly DependencyProperty Image3SourceProperty = IconHelper.Register<ImageSource>("Image3Source", typeof(StatusImage), null, OnStatusChanged);
        public static readonly DependencyProperty Image4SourceProperty = IconHelper.Register<ImageSource>("Image4Source", typeof(StatusImage), null, OnStatusChanged);
        public static readonly DependencyProperty Image5SourceProperty = IconHelper.Register<ImageSource>("Image5Source", typeof(StatusImage), null, OnStatusChanged);
        public static readonly DependencyProperty Image6SourceProperty = IconHelper.Register<ImageSource>("Image6Source", typeof(StatusImage), null, OnStatusChanged);
        public static readonly DependencyProperty ImageDefaultSourceProperty = IconHelper.Register<ImageSource>("ImageDefaultSource", typeof(StatusImage), null, OnStatusChanged);
        public static readonly DependencyProperty Status1StringProperty = IconHelper.Register("Status1String", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Status2StringProperty = IconHelper.Register("Status2String", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Status3StringProperty = IconHelper.Register("Status3String", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Status4StringProperty = IconHelper.Register("Status4String", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Status5StringProperty = IconHelper.Register("Status5String", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty Status6StringProperty = IconHelper.Register("Status6String", typeof(StatusImage), "", OnStatusChanged);
        public static readonly DependencyProperty StatusDefaultStringProperty = IconHelper.Register("StatusDefaultString", typeof(StatusImage), "", OnStatusChanged);
        public double Value { get { return (double)GetValue(ValueProperty); } set { SetValue(ValueProperty, value); } }
        public string Condition1 { get { return (string)GetValue(Condition1Property); } set { SetValue(Condition1Property, value); } }
        public string Condition2 { get { return (string)GetValue(Condition2Property); } set { SetValue(Condition2Property, value); } }
        public string Condition3 { get { return (string)GetValue(Condition3Property); } set { SetValue(Condition3Property, value); } }
        public string Condition4 { get { return (string)GetValue(Condition4Property); } set { SetValue(Condition4Property, value); } }
        public string Condition5 { get { return (string)GetValue(Condition5Property); } set { SetValue(Condition5Property, value); } }
        public string Condition6 { get { return (string)GetValue(Condition6Property); } set { SetValue(Condition6Property, value); } }
        public ImageSource Image1Source { get { return (ImageSource)GetValue(Image1SourceProperty); } set { SetValue(Image1SourceProperty, value); } }
        public ImageSource Image2Source { get { return (ImageSource)GetValue(Image2SourceProperty); } set { SetValue(Image2SourceProperty, value); } }
        public ImageSource Image3Source { get { return (ImageSource)GetValue(Image3SourceProperty); } set { SetValue(Image3SourceProperty, value); } }
        public ImageSource Image4Source { get { return (ImageSource)GetValue(Image4SourceProperty); } set { SetValue(Image4SourceProperty, value); } }
        public ImageSource Image5Source { get { return (ImageSource)GetValue(Image5SourceProperty); } set { SetValue(Image5SourceProperty, value); } }
        public ImageSource Image6Source { get { return (ImageSource)GetValue(Image6SourceProperty); } set { SetValue(Image6SourceProperty, value); } }
        public ImageSource ImageDefaultSource { get { return (ImageSource)GetValue(ImageDefaultSourceProperty); } set { SetValue(ImageDefaultSourceProperty, value); } }
        public string Status1String { get { return (string)GetValue(Status1StringProperty); } set { SetValue(Status1StringProperty, value); } }
        public string Status2String { get { return (string)GetValue(Status2StringProperty); } set { SetValue(Status2StringProperty, value); } }
        public string Status3String { get { return (string)GetValue(Status3StringProperty); } set { SetValue(Status3StringProperty, value); } }
        public string Status4String { get { return (string)GetValue(Status4StringProperty); } set { SetValue(Status4StringProperty, value); } }
        public string Status5String { get { return (string)GetValue(Status5StringProperty); } set { SetValue(Status5StringProperty, value); } }
        public string Status6String { get { return (string)GetValue(Status6StringProperty); } set { SetValue(Status6StringProperty, value); } }
        public string StatusDefaultString { get { return (string)GetValue(StatusDefaultStringProperty); } set { SetValue(StatusDefaultStringProperty, value); } }
        Image m_image = new Image() { Stretch = Stretch.Fill };
        TextBlock m_text = new TextBlock() { HorizontalAlignment = HorizontalAlignment.Center, VerticalAlignment = VerticalAlignment.Center };
        public StatusImage()
        {
            Grid grid = new Grid();
            grid.Children.Add(m_image);
            grid.Children.Add(m_text);
            Content = grid;
        }
        static void OnStatusChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            StatusImage icon = (StatusImage)d;
            string[] conditions = { icon.Condition1, icon.Condition2, icon.Condition3, icon.Condition4, icon.Condition5, icon.Condition6 };
            ImageSource[] images = { icon.Image1Source, icon.Image2Source, icon.Image3Source, icon.Image4Source, icon.Image5Source, icon.Image6Source, icon.ImageDefaultSource };
            string[] strings = { icon.Status1String, icon.Status2String, icon.Status3String, icon.Status4String, icon.Status5String, icon.Status6String, icon.StatusDefaultString };
            int i = 0;
            while (i < conditions.Length && !Holds(conditions[i], icon.Value)) i++;
            icon.m_image.Source = images[i];
            icon.m_text.Text = strings[i];
        }
        static bool Holds(string condition, double value)
        {
            Match m = Regex.Match(condition ?? "", @"^\s*(<=|>=|<>|<|>|=)?\s*(\S+)\s*$");
            double limit;
            if (!m.Success || !double.TryParse(m.Groups[2].Value, NumberStyles.Float, CultureInfo.InvariantCulture, out limit)) return false;
            switch (m.Groups[1].Value)
            {
                case "<": return value < limit;
                case "<=": return value <= limit;
                case ">": return value > limit;
                case ">=": return value >= limit;
                case "<>": return value != limit;
                default: return value == limit;
            }
        }
    }

    /// <summary>
    /// A command switch: its state (Image1Source/OnString when IsOn, Image0Source/OffString when not)
    /// and a button (ButtonSource, ButtonPressedSource while IsPressed) that drives IsOnCommand at
    /// run time: WriteMode 0 monostable (true for PulseTime ms, or while pressed when 0), 1 bistable
    /// (toggles), 2 synchronous (the opposite of IsOn); ShowDoubleButton gives an on and an off button.
    /// </summary>
    public class Switch : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register("IsOn", typeof(Switch), false);
        public static readonly DependencyProperty IsOnCommandProperty = IconHelper.Register("IsOnCommand", typeof(Switch), false);
        public static readonly DependencyProperty IsPressedProperty = IconHelper.Register("IsPressed", typeof(Switch), false);
        public static readonly DependencyProperty PulseTimeProperty = IconHelper.Register("PulseTime", typeof(Switch), 0);
        public static readonly DependencyProperty WriteModeProperty = IconHelper.Register("WriteMode", typeof(Switch), 0);
        public static readonly DependencyProperty ShowDoubleButtonProperty = IconHelper.Register("ShowDoubleButton", typeof(Switch), false);
        public static readonly DependencyProperty OffStringProperty = IconHelper.Register("OffString", typeof(Switch), "OFF");
        public static readonly DependencyProperty OnStringProperty = IconHelper.Register("OnString", typeof(Switch), "ON");
        public static readonly DependencyProperty Image0SourceProperty = IconHelper.Register<ImageSource>("Image0Source", typeof(Switch), null);
        public static readonly DependencyProperty Image1SourceProperty = IconHelper.Register<ImageSource>("Image1Source", typeof(Switch), null);
        public static readonly DependencyProperty ButtonSourceProperty = IconHelper.Register<ImageSource>("ButtonSource", typeof(Switch), null);
        public static readonly DependencyProperty ButtonPressedSourceProperty = IconHelper.Register<ImageSource>("ButtonPressedSource", typeof(Switch), null);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public bool IsOnCommand { get { return (bool)GetValue(IsOnCommandProperty); } set { SetValue(IsOnCommandProperty, value); } }
        public bool IsPressed { get { return (bool)GetValue(IsPressedProperty); } set { SetValue(IsPressedProperty, value); } }
        public int PulseTime { get { return (int)GetValue(PulseTimeProperty); } set { SetValue(PulseTimeProperty, value); } }
        public int WriteMode { get { return (int)GetValue(WriteModeProperty); } set { SetValue(WriteModeProperty, value); } }
        public bool ShowDoubleButton { get { return (bool)GetValue(ShowDoubleButtonProperty); } set { SetValue(ShowDoubleButtonProperty, value); } }
        public string OffString { get { return (string)GetValue(OffStringProperty); } set { SetValue(OffStringProperty, value); } }
        public string OnString { get { return (string)GetValue(OnStringProperty); } set { SetValue(OnStringProperty, value); } }
        public ImageSource Image0Source { get { return (ImageSource)GetValue(Image0SourceProperty); } set { SetValue(Image0SourceProperty, value); } }
        public ImageSource Image1Source { get { return (ImageSource)GetValue(Image1SourceProperty); } set { SetValue(Image1SourceProperty, value); } }
        public ImageSource ButtonSource { get { return (ImageSource)GetValue(ButtonSourceProperty); } set { SetValue(ButtonSourceProperty, value); } }
        public ImageSource ButtonPressedSource { get { return (ImageSource)GetValue(ButtonPressedSourceProperty); } set { SetValue(ButtonPressedSourceProperty, value); } }
        public Switch()
        {
            Grid state = new Grid();
            state.Children.Add(IconHelper.StateImage(this, "IsOn"));
            TextBlock text = new TextBlock() { HorizontalAlignment = HorizontalAlignment.Center, VerticalAlignment = VerticalAlignment.Center };
            IconHelper.Bind(text, TextBlock.TextProperty, this, v => (bool)v[0] ? v[1] : v[2], "IsOn", "OnString", "OffString");
            state.Children.Add(text);
            UniformGrid panel = new UniformGrid() { Rows = 1 };
            panel.Children.Add(state);
            panel.Children.Add(Button(true));
            Image off = Button(false);
            IconHelper.Bind(off, VisibilityProperty, this, v => (bool)v[0] ? Visibility.Visible : Visibility.Collapsed, "ShowDoubleButton");
            panel.Children.Add(off);
            Content = panel;
        }
        Image Button(bool on)
        {
            Image button = new Image() { Stretch = Stretch.Uniform };
            IconHelper.Bind(button, Image.SourceProperty, this, v => (bool)v[0] ? v[2] : v[1], "IsPressed", "ButtonSource", "ButtonPressedSource");
            button.MouseLeftButtonDown += (s, e) => Press(ShowDoubleButton ? on : null);
            button.MouseLeftButtonUp += (s, e) => Release();
            return button;
        }
        bool Pulse { get { return !ShowDoubleButton && WriteMode == 0; } }
        void Press(bool? value)
        {
            if (DesignMode) return;
            IsPressed = true;
            SetCurrentValue(IsOnCommandProperty, value ?? (WriteMode == 1 ? !IsOnCommand : WriteMode == 2 ? !IsOn : true));
            if (!Pulse || PulseTime <= 0) return;
            DispatcherTimer timer = new DispatcherTimer() { Interval = TimeSpan.FromMilliseconds(PulseTime) };
            timer.Tick += (s, e) => { timer.Stop(); SetCurrentValue(IsOnCommandProperty, false); };
            timer.Start();
        }
        void Release()
        {
            if (!IsPressed) return;
            IsPressed = false;
            if (Pulse && PulseTime <= 0) SetCurrentValue(IsOnCommandProperty, false);
        }
    }

    /// <summary>A digital point: Image1Source when on (IsOn, inverted by InverseMode), Image0Source when off; on a click at run time, DigitalDialog changes it.</summary>
    public class SwitchImage : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register("IsOn", typeof(SwitchImage), false);
        public static readonly DependencyProperty InverseModeProperty = IconHelper.Register("InverseMode", typeof(SwitchImage), false);
        public static readonly DependencyProperty Image0SourceProperty = IconHelper.Register<ImageSource>("Image0Source", typeof(SwitchImage), null);
        public static readonly DependencyProperty Image1SourceProperty = IconHelper.Register<ImageSource>("Image1Source", typeof(SwitchImage), null);
        public static readonly DependencyProperty OnStringProperty = IconHelper.Register("OnString", typeof(SwitchImage), "ON");
        public static readonly DependencyProperty OffStringProperty = IconHelper.Register("OffString", typeof(SwitchImage), "OFF");
        public static readonly DependencyProperty IsReadOnlyProperty = IconHelper.Register("IsReadOnly", typeof(SwitchImage), false);
        public static readonly DependencyProperty DialogModifyProperty = IconHelper.Register("DialogModify", typeof(SwitchImage), true);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public bool InverseMode { get { return (bool)GetValue(InverseModeProperty); } set { SetValue(InverseModeProperty, value); } }
        public ImageSource Image0Source { get { return (ImageSource)GetValue(Image0SourceProperty); } set { SetValue(Image0SourceProperty, value); } }
        public ImageSource Image1Source { get { return (ImageSource)GetValue(Image1SourceProperty); } set { SetValue(Image1SourceProperty, value); } }
        /// <summary>Names of the two states in DigitalDialog.</summary>
        public string OnString { get { return (string)GetValue(OnStringProperty); } set { SetValue(OnStringProperty, value); } }
        public string OffString { get { return (string)GetValue(OffStringProperty); } set { SetValue(OffStringProperty, value); } }
        /// <summary>DigitalDialog offers no Modify.</summary>
        public bool IsReadOnly { get { return (bool)GetValue(IsReadOnlyProperty); } set { SetValue(IsReadOnlyProperty, value); } }
        /// <summary>A click opens DigitalDialog.</summary>
        public bool DialogModify { get { return (bool)GetValue(DialogModifyProperty); } set { SetValue(DialogModifyProperty, value); } }
        public SwitchImage()
        {
            Content = IconHelper.StateImage(this, "IsOn", "InverseMode");
            MouseLeftButtonDown += new MouseButtonEventHandler(OnMouseLeftButtonDown);
        }
        void OnMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (DesignMode || !DialogModify || !IsGlobalQualityGood || GetBindingExpression(IsOnProperty) == null) return;
            new DigitalDialog(this).ShowDialog();
        }
    }

    /// <summary>A lamp of LedColor: lit when IsOn, dimmed when off; blinking while on with Blink, a half cycle every 0.5 s / BlinkSpeed.</summary>
    public class Light : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register("IsOn", typeof(Light), false, OnStateChanged);
        public static readonly DependencyProperty BlinkProperty = IconHelper.Register("Blink", typeof(Light), false, OnStateChanged);
        public static readonly DependencyProperty BlinkSpeedProperty = IconHelper.Register("BlinkSpeed", typeof(Light), 1.0, OnStateChanged);
        public static readonly DependencyProperty LedColorProperty = IconHelper.Register<Brush>("LedColor", typeof(Light), Brushes.LimeGreen);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public bool Blink { get { return (bool)GetValue(BlinkProperty); } set { SetValue(BlinkProperty, value); } }
        public double BlinkSpeed { get { return (double)GetValue(BlinkSpeedProperty); } set { SetValue(BlinkSpeedProperty, value); } }
        public Brush LedColor { get { return (Brush)GetValue(LedColorProperty); } set { SetValue(LedColorProperty, value); } }
        Ellipse m_lamp = new Ellipse() { Stroke = Brushes.Gray, Opacity = 0.3 };
        public Light()
        {
            IconHelper.Bind(m_lamp, Shape.FillProperty, this, "LedColor");
            Content = m_lamp;
        }
        static void OnStateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Light icon = (Light)d;
            icon.m_lamp.Opacity = icon.IsOn ? 1 : 0.3;
            icon.m_lamp.BeginAnimation(OpacityProperty, icon.IsOn && icon.Blink && icon.BlinkSpeed > 0
                ? new DoubleAnimation(0.3, TimeSpan.FromSeconds(0.5)) { AutoReverse = true, RepeatBehavior = RepeatBehavior.Forever, SpeedRatio = icon.BlinkSpeed } : null);
        }
    }

    /// <summary>
    /// A dial of Value on a scale from MinValue at MinAngle to MaxValue at MaxAngle (degrees clockwise
    /// from the top): ticks and labels TickBorderOffset inside the rim, the range marks (from
    /// RangeValue1 in RangeColor1, from RangeValue2 in RangeColor2; in RiseMode they grow along the
    /// scale up to RangeHeight), the needle, the value and the description.
    /// </summary>
    public class RadialGauge : IconBase
    {
        public enum BorderTypes { None, Border1 }
        public enum NeedleTypes { NeedleLine, NeedleArrow1, NeedleArrow2 }
        public enum RangeTypes { Normal, RiseMode }
        public static readonly DependencyProperty ValueProperty = IconHelper.Drawn("Value", typeof(RadialGauge), 0.0);
        public static readonly DependencyProperty MinValueProperty = IconHelper.Drawn("MinValue", typeof(RadialGauge), 0.0);
        public static readonly DependencyProperty MaxValueProperty = IconHelper.Drawn("MaxValue", typeof(RadialGauge), 100.0);
        public static readonly DependencyProperty MinAngleProperty = IconHelper.Drawn("MinAngle", typeof(RadialGauge), -135.0);
        public static readonly DependencyProperty MaxAngleProperty = IconHelper.Drawn("MaxAngle", typeof(RadialGauge), 135.0);
        public static readonly DependencyProperty MajorTickIntervalProperty = IconHelper.Drawn("MajorTickInterval", typeof(RadialGauge), 10.0);
        public static readonly DependencyProperty MinorTickIntervalProperty = IconHelper.Drawn("MinorTickInterval", typeof(RadialGauge), 2.0);
        public static readonly DependencyProperty MajorTickLenghtProperty = IconHelper.Drawn("MajorTickLenght", typeof(RadialGauge), 10.0);
        public static readonly DependencyProperty MinorTickLenghtProperty = IconHelper.Drawn("MinorTickLenght", typeof(RadialGauge), 5.0);
        public static readonly DependencyProperty TickBorderOffsetProperty = IconHelper.Drawn("TickBorderOffset", typeof(RadialGauge), 10.0);
        public static readonly DependencyProperty MajorTickColorProperty = IconHelper.Drawn<Brush>("MajorTickColor", typeof(RadialGauge), Brushes.Black);
        public static readonly DependencyProperty MinorTickColorProperty = IconHelper.Drawn<Brush>("MinorTickColor", typeof(RadialGauge), Brushes.Gray);
        public static readonly DependencyProperty BackgroundColorProperty = IconHelper.Drawn<Brush>("BackgroundColor", typeof(RadialGauge), Brushes.WhiteSmoke);
        public static readonly DependencyProperty BorderColorProperty = IconHelper.Drawn<Brush>("BorderColor", typeof(RadialGauge), Brushes.Gray);
        public static readonly DependencyProperty BorderTypeProperty = IconHelper.Drawn("BorderType", typeof(RadialGauge), BorderTypes.Border1);
        public static readonly DependencyProperty NeedleTypeProperty = IconHelper.Drawn("NeedleType", typeof(RadialGauge), NeedleTypes.NeedleArrow1);
        public static readonly DependencyProperty NeedleColorProperty = IconHelper.Drawn<Brush>("NeedleColor", typeof(RadialGauge), Brushes.Red);
        public static readonly DependencyProperty ShowLabelsProperty = IconHelper.Drawn("ShowLabels", typeof(RadialGauge), true);
        public static readonly DependencyProperty ShowValueProperty = IconHelper.Drawn("ShowValue", typeof(RadialGauge), true);
        public static readonly DependencyProperty ShowDescriptionProperty = IconHelper.Drawn("ShowDescription", typeof(RadialGauge), true);
        public static readonly DependencyProperty LabelFontSizeProperty = IconHelper.Drawn("LabelFontSize", typeof(RadialGauge), 10.0);
        public static readonly DependencyProperty ValueFontSizeProperty = IconHelper.Drawn("ValueFontSize", typeof(RadialGauge), 14.0);
        public static readonly DependencyProperty DescriptionFontSizeProperty = IconHelper.Drawn("DescriptionFontSize", typeof(RadialGauge), 10.0);
        public static readonly DependencyProperty ValueUMProperty = IconHelper.Drawn("ValueUM", typeof(RadialGauge), "");
        public static readonly DependencyProperty ValueFormatProperty = IconHelper.Drawn("ValueFormat", typeof(RadialGauge), "0.0");
        public static readonly DependencyProperty ScaleFormatProperty = IconHelper.Drawn("ScaleFormat", typeof(RadialGauge), "0");
        public static readonly DependencyProperty ShowRangeProperty = IconHelper.Drawn("ShowRange", typeof(RadialGauge), false);
        public static readonly DependencyProperty RangeTypeProperty = IconHelper.Drawn("RangeType", typeof(RadialGauge), RangeTypes.Normal);
        public static readonly DependencyProperty RangeValue1Property = IconHelper.Drawn("RangeValue1", typeof(RadialGauge), 70.0);
        public static readonly DependencyProperty RangeValue2Property = IconHelper.Drawn("RangeValue2", typeof(RadialGauge), 90.0);
        public static readonly DependencyProperty RangeColor1Property = IconHelper.Drawn<Brush>("RangeColor1", typeof(RadialGauge), Brushes.Orange);
        public static readonly DependencyProperty RangeColor2Property = IconHelper.Drawn<Brush>("RangeColor2", typeof(RadialGauge), Brushes.Red);
        public static readonly DependencyProperty RangeOffsetProperty = IconHelper.Drawn("RangeOffset", typeof(RadialGauge), 0.0);
        public static readonly DependencyProperty RangeTickIntervalProperty = IconHelper.Drawn("RangeTickInterval", typeof(RadialGauge), 1.0);
        public static readonly DependencyProperty RangeWidthProperty = IconHelper.Drawn("RangeWidth", typeof(RadialGauge), 2.0);
        public static readonly DependencyProperty RangeHeightProperty = IconHelper.Drawn("RangeHeight", typeof(RadialGauge), 8.0);
        public static readonly DependencyProperty ShowScrollBarsProperty = IconHelper.Register("ShowScrollBars", typeof(RadialGauge), false);
        public static readonly DependencyProperty ShowChartCommandsProperty = IconHelper.Register("ShowChartCommands", typeof(RadialGauge), false);
        public double Value { get { return (double)GetValue(ValueProperty); } set { SetValue(ValueProperty, value); } }
        public double MinValue { get { return (double)GetValue(MinValueProperty); } set { SetValue(MinValueProperty, value); } }
        public double MaxValue { get { return (double)GetValue(MaxValueProperty); } set { SetValue(MaxValueProperty, value); } }
        public double MinAngle { get { return (double)GetValue(MinAngleProperty); } set { SetValue(MinAngleProperty, value); } }
        public double MaxAngle { get { return (double)GetValue(MaxAngleProperty); } set { SetValue(MaxAngleProperty, value); } }
        public double MajorTickInterval { get { return (double)GetValue(MajorTickIntervalProperty); } set { SetValue(MajorTickIntervalProperty, value); } }
        public double MinorTickInterval { get { return (double)GetValue(MinorTickIntervalProperty); } set { SetValue(MinorTickIntervalProperty, value); } }
        public double MajorTickLenght { get { return (double)GetValue(MajorTickLenghtProperty); } set { SetValue(MajorTickLenghtProperty, value); } }
        public double MinorTickLenght { get { return (double)GetValue(MinorTickLenghtProperty); } set { SetValue(MinorTickLenghtProperty, value); } }
        public double TickBorderOffset { get { return (double)GetValue(TickBorderOffsetProperty); } set { SetValue(TickBorderOffsetProperty, value); } }
        public Brush MajorTickColor { get { return (Brush)GetValue(MajorTickColorProperty); } set { SetValue(MajorTickColorProperty, value); } }
        public Brush MinorTickColor { get { return (Brush)GetValue(MinorTickColorProperty); } set { SetValue(MinorTickColorProperty, value); } }
        public Brush BackgroundColor { get { return (Brush)GetValue(BackgroundColorProperty); } set { SetValue(BackgroundColorProperty, value); } }
        public Brush BorderColor { get { return (Brush)GetValue(BorderColorProperty); } set { SetValue(BorderColorProperty, value); } }
        public BorderTypes BorderType { get { return (BorderTypes)GetValue(BorderTypeProperty); } set { SetValue(BorderTypeProperty, value); } }
        public NeedleTypes NeedleType { get { return (NeedleTypes)GetValue(NeedleTypeProperty); } set { SetValue(NeedleTypeProperty, value); } }
        public Brush NeedleColor { get { return (Brush)GetValue(NeedleColorProperty); } set { SetValue(NeedleColorProperty, value); } }
        public bool ShowLabels { get { return (bool)GetValue(ShowLabelsProperty); } set { SetValue(ShowLabelsProperty, value); } }
        public bool ShowValue { get { return (bool)GetValue(ShowValueProperty); } set { SetValue(ShowValueProperty, value); } }
        public bool ShowDescription { get { return (bool)GetValue(ShowDescriptionProperty); } set { SetValue(ShowDescriptionProperty, value); } }
        public double LabelFontSize { get { return (double)GetValue(LabelFontSizeProperty); } set { SetValue(LabelFontSizeProperty, value); } }
        public double ValueFontSize { get { return (double)GetValue(ValueFontSizeProperty); } set { SetValue(ValueFontSizeProperty, value); } }
        public double DescriptionFontSize { get { return (double)GetValue(DescriptionFontSizeProperty); } set { SetValue(DescriptionFontSizeProperty, value); } }
        public string ValueUM { get { return (string)GetValue(ValueUMProperty); } set { SetValue(ValueUMProperty, value); } }
        public string ValueFormat { get { return (string)GetValue(ValueFormatProperty); } set { SetValue(ValueFormatProperty, value); } }
        public string ScaleFormat { get { return (string)GetValue(ScaleFormatProperty); } set { SetValue(ScaleFormatProperty, value); } }
        public bool ShowRange { get { return (bool)GetValue(ShowRangeProperty); } set { SetValue(ShowRangeProperty, value); } }
        public RangeTypes RangeType { get { return (RangeTypes)GetValue(RangeTypeProperty); } set { SetValue(RangeTypeProperty, value); } }
        public double RangeValue1 { get { return (double)GetValue(RangeValue1Property); } set { SetValue(RangeValue1Property, value); } }
        public double RangeValue2 { get { return (double)GetValue(RangeValue2Property); } set { SetValue(RangeValue2Property, value); } }
        public Brush RangeColor1 { get { return (Brush)GetValue(RangeColor1Property); } set { SetValue(RangeColor1Property, value); } }
        public Brush RangeColor2 { get { return (Brush)GetValue(RangeColor2Property); } set { SetValue(RangeColor2Property, value); } }
        public double RangeOffset { get { return (double)GetValue(RangeOffsetProperty); } set { SetValue(RangeOffsetProperty, value); } }
        public double RangeTickInterval { get { return (double)GetValue(RangeTickIntervalProperty); } set { SetValue(RangeTickIntervalProperty, value); } }
        public double RangeWidth { get { return (double)GetValue(RangeWidthProperty); } set { SetValue(RangeWidthProperty, value); } }
        public double RangeHeight { get { return (double)GetValue(RangeHeightProperty); } set { SetValue(RangeHeightProperty, value); } }
        /// <summary>Set by XamlCreator's gauge snippet (as on the chart); a gauge has no scroll bars.</summary>
        public bool ShowScrollBars { get { return (bool)GetValue(ShowScrollBarsProperty); } set { SetValue(ShowScrollBarsProperty, value); } }
        /// <summary>Set by XamlCreator's gauge snippet (as on the chart); a gauge has no chart commands.</summary>
        public bool ShowChartCommands { get { return (bool)GetValue(ShowChartCommandsProperty); } set { SetValue(ShowChartCommandsProperty, value); } }

        Point m_center;
        double m_radius;

        /// <summary>The point at radius from the centre where value sits on the scale.</summary>
        Point At(double value, double radius)
        {
            double a = (MinAngle + (Math.Max(MinValue, Math.Min(MaxValue, value)) - MinValue) / (MaxValue - MinValue) * (MaxAngle - MinAngle)) * Math.PI / 180;
            return new Point(m_center.X + radius * Math.Sin(a), m_center.Y - radius * Math.Cos(a));
        }

        /// <summary>Calls mark for each value from first to MaxValue, step apart (at most 1000).</summary>
        void Each(double first, double step, Action<double> mark)
        {
            if (step <= 0 || (MaxValue - first) / step > 1000) return;
            for (double v = first; v <= MaxValue + step / 1000; v += step) mark(v);
        }

        protected override void OnRender(DrawingContext dc)
        {
            m_radius = Math.Min(ActualWidth, ActualHeight) / 2;
            m_center = new Point(ActualWidth / 2, ActualHeight / 2);
            if (m_radius <= 0) return;
            dc.DrawEllipse(BackgroundColor, BorderType == BorderTypes.Border1 ? new Pen(BorderColor, m_radius / 20) : null, m_center, m_radius, m_radius);
            if (MaxValue <= MinValue) return;
            double edge = m_radius - TickBorderOffset;
            if (ShowRange)
                Each(RangeValue1, RangeTickInterval, v =>
                {
                    double height = RangeType == RangeTypes.RiseMode ? RangeHeight * (v - MinValue) / (MaxValue - MinValue) : RangeHeight;
                    dc.DrawLine(new Pen(v < RangeValue2 ? RangeColor1 : RangeColor2, RangeWidth), At(v, edge - RangeOffset), At(v, edge - RangeOffset - height));
                });
            Each(MinValue, MinorTickInterval, v => dc.DrawLine(new Pen(MinorTickColor, 1), At(v, edge), At(v, edge - MinorTickLenght)));
            Each(MinValue, MajorTickInterval, v =>
            {
                dc.DrawLine(new Pen(MajorTickColor, 2), At(v, edge), At(v, edge - MajorTickLenght));
                if (ShowLabels) IconHelper.DrawText(dc, this, v.ToString(ScaleFormat), LabelFontSize, At(v, edge - MajorTickLenght - LabelFontSize));
            });
            if (ShowDescription) IconHelper.DrawText(dc, this, Description, DescriptionFontSize, new Point(m_center.X, m_center.Y - m_radius / 3));
            if (ShowValue) IconHelper.DrawText(dc, this, (Value.ToString(ValueFormat) + " " + ValueUM).Trim(), ValueFontSize, new Point(m_center.X, m_center.Y + m_radius / 2));
            Point tip = At(Value, edge - MinorTickLenght);
            if (NeedleType == NeedleTypes.NeedleLine)
                dc.DrawLine(new Pen(NeedleColor, 2), m_center, tip);
            else
            {
                Vector side = tip - m_center;
                side = new Vector(-side.Y, side.X) / side.Length * m_radius / 20;
                Point neck = NeedleType == NeedleTypes.NeedleArrow1 ? m_center : m_center + (tip - m_center) * 0.8;
                if (NeedleType == NeedleTypes.NeedleArrow2) dc.DrawLine(new Pen(NeedleColor, 1), m_center, neck);
                StreamGeometry arrow = new StreamGeometry();
                using (StreamGeometryContext g = arrow.Open())
                {
                    g.BeginFigure(tip, true, true);
                    g.PolyLineTo(new[] { neck + side, neck - side }, true, false);
                }
                dc.DrawGeometry(NeedleColor, null, arrow);
            }
            dc.DrawEllipse(NeedleColor, null, m_center, m_radius / 15, m_radius / 15);
        }
    }

    /// <summary>A bar of ForegroundColor filling the gauge from MinValue to Value (of MaxValue) in GaugeType's direction, with the value.</summary>
    public class LinearGauge : IconBase
    {
        public enum GaugeDirections { Up, Down, Left, Right }
        public static readonly DependencyProperty ValueProperty = IconHelper.Drawn("Value", typeof(LinearGauge), 0.0);
        public static readonly DependencyProperty MinValueProperty = IconHelper.Drawn("MinValue", typeof(LinearGauge), 0.0);
        public static readonly DependencyProperty MaxValueProperty = IconHelper.Drawn("MaxValue", typeof(LinearGauge), 100.0);
        public static readonly DependencyProperty ShowValueProperty = IconHelper.Drawn("ShowValue", typeof(LinearGauge), true);
        public static readonly DependencyProperty ValueUMProperty = IconHelper.Drawn("ValueUM", typeof(LinearGauge), "");
        public static readonly DependencyProperty ValueFormatProperty = IconHelper.Drawn("ValueFormat", typeof(LinearGauge), "0.0");
        public static readonly DependencyProperty GaugeTypeProperty = IconHelper.Drawn("GaugeType", typeof(LinearGauge), GaugeDirections.Up);
        public static readonly DependencyProperty BackgroundColorProperty = IconHelper.Drawn<Brush>("BackgroundColor", typeof(LinearGauge), Brushes.WhiteSmoke);
        public static readonly DependencyProperty ForegroundColorProperty = IconHelper.Drawn<Brush>("ForegroundColor", typeof(LinearGauge), Brushes.SteelBlue);
        public static readonly DependencyProperty BorderColorProperty = IconHelper.Drawn<Brush>("BorderColor", typeof(LinearGauge), Brushes.Gray);
        public static readonly DependencyProperty BorderRadiusProperty = IconHelper.Drawn("BorderRadius", typeof(LinearGauge), 0.0);
        public double Value { get { return (double)GetValue(ValueProperty); } set { SetValue(ValueProperty, value); } }
        public double MinValue { get { return (double)GetValue(MinValueProperty); } set { SetValue(MinValueProperty, value); } }
        public double MaxValue { get { return (double)GetValue(MaxValueProperty); } set { SetValue(MaxValueProperty, value); } }
        public bool ShowValue { get { return (bool)GetValue(ShowValueProperty); } set { SetValue(ShowValueProperty, value); } }
        public string ValueUM { get { return (string)GetValue(ValueUMProperty); } set { SetValue(ValueUMProperty, value); } }
        public string ValueFormat { get { return (string)GetValue(ValueFormatProperty); } set { SetValue(ValueFormatProperty, value); } }
        public GaugeDirections GaugeType { get { return (GaugeDirections)GetValue(GaugeTypeProperty); } set { SetValue(GaugeTypeProperty, value); } }
        public Brush BackgroundColor { get { return (Brush)GetValue(BackgroundColorProperty); } set { SetValue(BackgroundColorProperty, value); } }
        public Brush ForegroundColor { get { return (Brush)GetValue(ForegroundColorProperty); } set { SetValue(ForegroundColorProperty, value); } }
        public Brush BorderColor { get { return (Brush)GetValue(BorderColorProperty); } set { SetValue(BorderColorProperty, value); } }
        public double BorderRadius { get { return (double)GetValue(BorderRadiusProperty); } set { SetValue(BorderRadiusProperty, value); } }
        protected override void OnRender(DrawingContext dc)
        {
            double w = ActualWidth, h = ActualHeight;
            dc.DrawRoundedRectangle(BackgroundColor, new Pen(BorderColor, 1), new Rect(0, 0, w, h), BorderRadius, BorderRadius);
            double f = MaxValue > MinValue ? Math.Max(0, Math.Min(1, (Value - MinValue) / (MaxValue - MinValue))) : 0;
            Rect bar = GaugeType == GaugeDirections.Up ? new Rect(0, h * (1 - f), w, h * f) : GaugeType == GaugeDirections.Down ? new Rect(0, 0, w, h * f)
                : GaugeType == GaugeDirections.Left ? new Rect(w * (1 - f), 0, w * f, h) : new Rect(0, 0, w * f, h);
            dc.DrawRoundedRectangle(ForegroundColor, null, bar, BorderRadius, BorderRadius);
            if (ShowValue) IconHelper.DrawText(dc, this, (Value.ToString(ValueFormat) + " " + ValueUM).Trim(), FontSize, new Point(w / 2, h / 2));
        }
    }

    /// <summary>A pipe segment: FluidBrush while its medium flows (IsOn), PipeBrush otherwise.</summary>
    public class Pipe : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register("IsOn", typeof(Pipe), false);
        public static readonly DependencyProperty FluidBrushProperty = IconHelper.Register<Brush>("FluidBrush", typeof(Pipe), Brushes.SteelBlue);
        public static readonly DependencyProperty PipeBrushProperty = IconHelper.Register<Brush>("PipeBrush", typeof(Pipe), Brushes.LightGray);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public Brush FluidBrush { get { return (Brush)GetValue(FluidBrushProperty); } set { SetValue(FluidBrushProperty, value); } }
        public Brush PipeBrush { get { return (Brush)GetValue(PipeBrushProperty); } set { SetValue(PipeBrushProperty, value); } }
        public Pipe()
        {
            Rectangle pipe = new Rectangle() { Stroke = Brushes.Gray };
            IconHelper.Bind(pipe, Shape.FillProperty, this, v => (bool)v[0] ? v[1] : v[2], "IsOn", "FluidBrush", "PipeBrush");
            Content = pipe;
        }
    }

    /// <summary>A PID loop: AutoImageSource or ManualImageSource by its auto/manual state (IsAutomatic), with its regulated value (Text).</summary>
    public class PID : IconBase
    {
        public static readonly DependencyProperty TextProperty = IconHelper.Register<object>("Text", typeof(PID), "");
        public static readonly DependencyProperty IsAutomaticProperty = IconHelper.Register("IsAutomatic", typeof(PID), false);
        public static readonly DependencyProperty AutoImageSourceProperty = IconHelper.Register<ImageSource>("AutoImageSource", typeof(PID), null);
        public static readonly DependencyProperty ManualImageSourceProperty = IconHelper.Register<ImageSource>("ManualImageSource", typeof(PID), null);
        public static readonly DependencyProperty FlipBackgroundImageProperty = IconHelper.Register("FlipBackgroundImage", typeof(PID), false);
        public static readonly DependencyProperty ValueLeftPositionProperty = IconHelper.Register("ValueLeftPosition", typeof(PID), 1u);
        public static readonly DependencyProperty ValueTopPositionProperty = IconHelper.Register("ValueTopPosition", typeof(PID), 1u);
        public static readonly DependencyProperty UseSetpointProperty = IconHelper.Register("UseSetpoint", typeof(PID), false);
        public static readonly DependencyProperty ExtendedProperty = IconHelper.Register("Extended", typeof(PID), true);
        public static readonly DependencyProperty XUMProperty = IconHelper.Register("XUM", typeof(PID), "");
        public static readonly DependencyProperty XFormatProperty = IconHelper.Register("XFormat", typeof(PID), "");
        public static readonly DependencyProperty MinSetpointProperty = IconHelper.Register("MinSetpoint", typeof(PID), 0.0);
        public static readonly DependencyProperty MaxSetpointProperty = IconHelper.Register("MaxSetpoint", typeof(PID), 0.0);
        public static readonly DependencyProperty XpCenterProperty = IconHelper.Register("XpCenter", typeof(PID), false);
        public object Text { get { return GetValue(TextProperty); } set { SetValue(TextProperty, value); } }
        public bool IsAutomatic { get { return (bool)GetValue(IsAutomaticProperty); } set { SetValue(IsAutomaticProperty, value); } }
        public ImageSource AutoImageSource { get { return (ImageSource)GetValue(AutoImageSourceProperty); } set { SetValue(AutoImageSourceProperty, value); } }
        public ImageSource ManualImageSource { get { return (ImageSource)GetValue(ManualImageSourceProperty); } set { SetValue(ManualImageSourceProperty, value); } }
        public bool FlipBackgroundImage { get { return (bool)GetValue(FlipBackgroundImageProperty); } set { SetValue(FlipBackgroundImageProperty, value); } }
        public uint ValueLeftPosition { get { return (uint)GetValue(ValueLeftPositionProperty); } set { SetValue(ValueLeftPositionProperty, value); } }
        public uint ValueTopPosition { get { return (uint)GetValue(ValueTopPositionProperty); } set { SetValue(ValueTopPositionProperty, value); } }
        public bool UseSetpoint { get { return (bool)GetValue(UseSetpointProperty); } set { SetValue(UseSetpointProperty, value); } }
        public bool Extended { get { return (bool)GetValue(ExtendedProperty); } set { SetValue(ExtendedProperty, value); } }
        public string XUM { get { return (string)GetValue(XUMProperty); } set { SetValue(XUMProperty, value); } }
        public string XFormat { get { return (string)GetValue(XFormatProperty); } set { SetValue(XFormatProperty, value); } }
        /// <summary>XFormat as a composite format ("{0:0.0}"), as the dialog passes it to string.Format.</summary>
        public string CSXFormat { get { return string.IsNullOrEmpty(XFormat) ? "{0}" : "{0:" + XFormat + "}"; } }
        public double MinSetpoint { get { return (double)GetValue(MinSetpointProperty); } set { SetValue(MinSetpointProperty, value); } }
        public double MaxSetpoint { get { return (double)GetValue(MaxSetpointProperty); } set { SetValue(MaxSetpointProperty, value); } }
        public bool XpCenter { get { return (bool)GetValue(XpCenterProperty); } set { SetValue(XpCenterProperty, value); } }
        public PID()
        {
            Image image = new Image() { Stretch = Stretch.Fill };
            IconHelper.Bind(image, Image.SourceProperty, this, v => (bool)v[0] ? v[1] : v[2], "IsAutomatic", "AutoImageSource", "ManualImageSource");
            Content = IconHelper.WithValue(this, image);
        }

        /// <summary>The loop's tags as PIDDialog reads them.</summary>
        public static void AddOtherItems(string baseitemID, bool usesetpoint, bool extended, ref List<string> items)
        {
            string prefix = IconHelper.Prefix(baseitemID);
            if (usesetpoint) IconHelper.Add(ref items, prefix, "Xp");
            IconHelper.Add(ref items, prefix, "Xwp", "X", "Y", "Ymin", "Ymax", "Yman", "Ti");
            if (extended) IconHelper.Add(ref items, prefix, "Windup");
            IconHelper.Add(ref items, prefix, "Bp", "Inv", "AutoMan", "State");
        }

        public override void AddOtherItems(ref List<string> items)
        {
            AddOtherItems(IconHelper.BoundItemID(this, TextProperty) ?? IconHelper.BoundItemID(this, IsAutomaticProperty), UseSetpoint, Extended, ref items);
        }
    }

    /// <summary>An on/off regulator with Steps outputs (StepsReverse: switched in reverse order): pictured as the PID loop.</summary>
    public class ROnOff : IconBase
    {
        public static readonly DependencyProperty TextProperty = IconHelper.Register<object>("Text", typeof(ROnOff), "");
        public static readonly DependencyProperty IsAutomaticProperty = IconHelper.Register("IsAutomatic", typeof(ROnOff), false);
        public static readonly DependencyProperty AutoImageSourceProperty = IconHelper.Register<ImageSource>("AutoImageSource", typeof(ROnOff), null);
        public static readonly DependencyProperty ManualImageSourceProperty = IconHelper.Register<ImageSource>("ManualImageSource", typeof(ROnOff), null);
        public static readonly DependencyProperty FlipBackgroundImageProperty = IconHelper.Register("FlipBackgroundImage", typeof(ROnOff), false);
        public static readonly DependencyProperty ValueLeftPositionProperty = IconHelper.Register("ValueLeftPosition", typeof(ROnOff), 1u);
        public static readonly DependencyProperty ValueTopPositionProperty = IconHelper.Register("ValueTopPosition", typeof(ROnOff), 1u);
        public static readonly DependencyProperty UseSetpointProperty = IconHelper.Register("UseSetpoint", typeof(ROnOff), false);
        public static readonly DependencyProperty StepsProperty = IconHelper.Register("Steps", typeof(ROnOff), 1);
        public static readonly DependencyProperty StepsReverseProperty = IconHelper.Register("StepsReverse", typeof(ROnOff), false);
        public static readonly DependencyProperty XUMProperty = IconHelper.Register("XUM", typeof(ROnOff), "");
        public static readonly DependencyProperty XFormatProperty = IconHelper.Register("XFormat", typeof(ROnOff), "");
        public static readonly DependencyProperty MinSetpointProperty = IconHelper.Register("MinSetpoint", typeof(ROnOff), 0.0);
        public static readonly DependencyProperty MaxSetpointProperty = IconHelper.Register("MaxSetpoint", typeof(ROnOff), 0.0);
        public static readonly DependencyProperty XpCenterProperty = IconHelper.Register("XpCenter", typeof(ROnOff), false);
        public object Text { get { return GetValue(TextProperty); } set { SetValue(TextProperty, value); } }
        public bool IsAutomatic { get { return (bool)GetValue(IsAutomaticProperty); } set { SetValue(IsAutomaticProperty, value); } }
        public ImageSource AutoImageSource { get { return (ImageSource)GetValue(AutoImageSourceProperty); } set { SetValue(AutoImageSourceProperty, value); } }
        public ImageSource ManualImageSource { get { return (ImageSource)GetValue(ManualImageSourceProperty); } set { SetValue(ManualImageSourceProperty, value); } }
        public bool FlipBackgroundImage { get { return (bool)GetValue(FlipBackgroundImageProperty); } set { SetValue(FlipBackgroundImageProperty, value); } }
        public uint ValueLeftPosition { get { return (uint)GetValue(ValueLeftPositionProperty); } set { SetValue(ValueLeftPositionProperty, value); } }
        public uint ValueTopPosition { get { return (uint)GetValue(ValueTopPositionProperty); } set { SetValue(ValueTopPositionProperty, value); } }
        public bool UseSetpoint { get { return (bool)GetValue(UseSetpointProperty); } set { SetValue(UseSetpointProperty, value); } }
        public int Steps { get { return (int)GetValue(StepsProperty); } set { SetValue(StepsProperty, value); } }
        public bool StepsReverse { get { return (bool)GetValue(StepsReverseProperty); } set { SetValue(StepsReverseProperty, value); } }
        public string XUM { get { return (string)GetValue(XUMProperty); } set { SetValue(XUMProperty, value); } }
        public string XFormat { get { return (string)GetValue(XFormatProperty); } set { SetValue(XFormatProperty, value); } }
        public double MinSetpoint { get { return (double)GetValue(MinSetpointProperty); } set { SetValue(MinSetpointProperty, value); } }
        public double MaxSetpoint { get { return (double)GetValue(MaxSetpointProperty); } set { SetValue(MaxSetpointProperty, value); } }
        public bool XpCenter { get { return (bool)GetValue(XpCenterProperty); } set { SetValue(XpCenterProperty, value); } }
        public ROnOff()
        {
            Image image = new Image() { Stretch = Stretch.Fill };
            IconHelper.Bind(image, Image.SourceProperty, this, v => (bool)v[0] ? v[1] : v[2], "IsAutomatic", "AutoImageSource", "ManualImageSource");
            Content = IconHelper.WithValue(this, image);
        }

        /// <summary>
        /// No ROnOff dialog is in the repository: only the setpoint tag, named as the PID loop's,
        /// can be told from the icon's options.
        /// </summary>
        public static void AddOtherItems(string baseitemID, bool usesetpoint, int steps, ref List<string> items)
        {
            if (usesetpoint) IconHelper.Add(ref items, IconHelper.Prefix(baseitemID), "Xp");
        }

        public override void AddOtherItems(ref List<string> items)
        {
            AddOtherItems(IconHelper.BoundItemID(this, TextProperty), UseSetpoint, Steps, ref items);
        }
    }

    /// <summary>A compensation curve: its picture (BackgroundImageSource, faded while not IsAutomatic) with its output (Text).</summary>
    public class Compensator : IconBase
    {
        public static readonly DependencyProperty TextProperty = IconHelper.Register<object>("Text", typeof(Compensator), "");
        public static readonly DependencyProperty IsAutomaticProperty = IconHelper.Register("IsAutomatic", typeof(Compensator), true);
        public static readonly DependencyProperty BackgroundImageSourceProperty = IconHelper.Register<ImageSource>("BackgroundImageSource", typeof(Compensator), null);
        public static readonly DependencyProperty FlipBackgroundImageProperty = IconHelper.Register("FlipBackgroundImage", typeof(Compensator), false);
        public static readonly DependencyProperty ValueLeftPositionProperty = IconHelper.Register("ValueLeftPosition", typeof(Compensator), 1u);
        public static readonly DependencyProperty ValueTopPositionProperty = IconHelper.Register("ValueTopPosition", typeof(Compensator), 1u);
        public static readonly DependencyProperty ExtendedProperty = IconHelper.Register("Extended", typeof(Compensator), true);
        public static readonly DependencyProperty XUMProperty = IconHelper.Register("XUM", typeof(Compensator), "");
        public static readonly DependencyProperty YUMProperty = IconHelper.Register("YUM", typeof(Compensator), "");
        public static readonly DependencyProperty XFormatProperty = IconHelper.Register("XFormat", typeof(Compensator), "");
        public static readonly DependencyProperty YFormatProperty = IconHelper.Register("YFormat", typeof(Compensator), "");
        public static readonly DependencyProperty MinXProperty = IconHelper.Register("MinX", typeof(Compensator), 0.0);
        public static readonly DependencyProperty MaxXProperty = IconHelper.Register("MaxX", typeof(Compensator), 0.0);
        public static readonly DependencyProperty MinYProperty = IconHelper.Register("MinY", typeof(Compensator), 0.0);
        public static readonly DependencyProperty MaxYProperty = IconHelper.Register("MaxY", typeof(Compensator), 0.0);
        public object Text { get { return GetValue(TextProperty); } set { SetValue(TextProperty, value); } }
        public bool IsAutomatic { get { return (bool)GetValue(IsAutomaticProperty); } set { SetValue(IsAutomaticProperty, value); } }
        public ImageSource BackgroundImageSource { get { return (ImageSource)GetValue(BackgroundImageSourceProperty); } set { SetValue(BackgroundImageSourceProperty, value); } }
        public bool FlipBackgroundImage { get { return (bool)GetValue(FlipBackgroundImageProperty); } set { SetValue(FlipBackgroundImageProperty, value); } }
        public uint ValueLeftPosition { get { return (uint)GetValue(ValueLeftPositionProperty); } set { SetValue(ValueLeftPositionProperty, value); } }
        public uint ValueTopPosition { get { return (uint)GetValue(ValueTopPositionProperty); } set { SetValue(ValueTopPositionProperty, value); } }
        public bool Extended { get { return (bool)GetValue(ExtendedProperty); } set { SetValue(ExtendedProperty, value); } }
        public string XUM { get { return (string)GetValue(XUMProperty); } set { SetValue(XUMProperty, value); } }
        public string YUM { get { return (string)GetValue(YUMProperty); } set { SetValue(YUMProperty, value); } }
        public string XFormat { get { return (string)GetValue(XFormatProperty); } set { SetValue(XFormatProperty, value); } }
        public string YFormat { get { return (string)GetValue(YFormatProperty); } set { SetValue(YFormatProperty, value); } }
        public string CSXFormat { get { return string.IsNullOrEmpty(XFormat) ? "{0}" : "{0:" + XFormat + "}"; } }
        public string CSYFormat { get { return string.IsNullOrEmpty(YFormat) ? "{0}" : "{0:" + YFormat + "}"; } }
        public double MinX { get { return (double)GetValue(MinXProperty); } set { SetValue(MinXProperty, value); } }
        public double MaxX { get { return (double)GetValue(MaxXProperty); } set { SetValue(MaxXProperty, value); } }
        public double MinY { get { return (double)GetValue(MinYProperty); } set { SetValue(MinYProperty, value); } }
        public double MaxY { get { return (double)GetValue(MaxYProperty); } set { SetValue(MaxYProperty, value); } }
        public Compensator()
        {
            Image image = IconHelper.ImageOf(this, "BackgroundImageSource");
            IconHelper.Bind(image, OpacityProperty, this, v => (bool)v[0] ? 1.0 : 0.5, "IsAutomatic");
            Content = IconHelper.WithValue(this, image);
        }

        /// <summary>X, Y and the curve points (7 extended, 4 otherwise) as CompensatorDialog reads them.</summary>
        public static void AddOtherItems(string baseitemID, bool extended, ref List<string> items)
        {
            string prefix = IconHelper.Prefix(baseitemID);
            IconHelper.Add(ref items, prefix, "X", "Y");
            for (int i = 1; i <= (extended ? 7 : 4); i++) IconHelper.Add(ref items, prefix, "Xp" + i, "Yp" + i);
        }

        public override void AddOtherItems(ref List<string> items)
        {
            AddOtherItems(IconHelper.BoundItemID(this, TextProperty), Extended, ref items);
        }
    }

    /// <summary>
    /// A time program's output: Image1Source when on (IsOn), Image0Source when off; its program is
    /// edited in SchedulerDailyDialog. The server's schedulers list (ScadaServices) reads BandColor,
    /// GroupIndex (254: left out) and GroupOrder from the page.
    /// </summary>
    public class Scheduler : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register("IsOn", typeof(Scheduler), false);
        public static readonly DependencyProperty Image0SourceProperty = IconHelper.Register<ImageSource>("Image0Source", typeof(Scheduler), null);
        public static readonly DependencyProperty Image1SourceProperty = IconHelper.Register<ImageSource>("Image1Source", typeof(Scheduler), null);
        public static readonly DependencyProperty IsDailyProperty = IconHelper.Register("IsDaily", typeof(Scheduler), false);
        public static readonly DependencyProperty BandColorProperty = IconHelper.Register<Brush>("BandColor", typeof(Scheduler), Brushes.SteelBlue);
        public static readonly DependencyProperty GroupIndexProperty = IconHelper.Register("GroupIndex", typeof(Scheduler), 0);
        public static readonly DependencyProperty GroupOrderProperty = IconHelper.Register("GroupOrder", typeof(Scheduler), 0);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public ImageSource Image0Source { get { return (ImageSource)GetValue(Image0SourceProperty); } set { SetValue(Image0SourceProperty, value); } }
        public ImageSource Image1Source { get { return (ImageSource)GetValue(Image1SourceProperty); } set { SetValue(Image1SourceProperty, value); } }
        public bool IsDaily { get { return (bool)GetValue(IsDailyProperty); } set { SetValue(IsDailyProperty, value); } }
        public Brush BandColor { get { return (Brush)GetValue(BandColorProperty); } set { SetValue(BandColorProperty, value); } }
        public int GroupIndex { get { return (int)GetValue(GroupIndexProperty); } set { SetValue(GroupIndexProperty, value); } }
        public int GroupOrder { get { return (int)GetValue(GroupOrderProperty); } set { SetValue(GroupOrderProperty, value); } }
        public Scheduler() { Content = IconHelper.StateImage(this, "IsOn"); }

        /// <summary>The program array SchedulerDailyDialog reads.</summary>
        public static void AddOtherItems(string baseitemID, bool isdaily, ref List<string> items)
        {
            IconHelper.Add(ref items, IconHelper.Prefix(baseitemID), "Program");
        }

        public override void AddOtherItems(ref List<string> items)
        {
            AddOtherItems(IconHelper.BoundItemID(this, IsOnProperty), IsDaily, ref items);
        }
    }

    /// <summary>A stand-alone scheduler's output, pictured as the scheduler's, with its program's layout (Bands named BandNames, comma separated, Holidays, Festivities).</summary>
    public class SAScheduler : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register("IsOn", typeof(SAScheduler), false);
        public static readonly DependencyProperty Image0SourceProperty = IconHelper.Register<ImageSource>("Image0Source", typeof(SAScheduler), null);
        public static readonly DependencyProperty Image1SourceProperty = IconHelper.Register<ImageSource>("Image1Source", typeof(SAScheduler), null);
        public static readonly DependencyProperty IsDailyProperty = IconHelper.Register("IsDaily", typeof(SAScheduler), false);
        public static readonly DependencyProperty BandColorProperty = IconHelper.Register<Brush>("BandColor", typeof(SAScheduler), Brushes.SteelBlue);
        public static readonly DependencyProperty GroupIndexProperty = IconHelper.Register("GroupIndex", typeof(SAScheduler), 0);
        public static readonly DependencyProperty GroupOrderProperty = IconHelper.Register("GroupOrder", typeof(SAScheduler), 0);
        public static readonly DependencyProperty BandsProperty = IconHelper.Register("Bands", typeof(SAScheduler), 0);
        public static readonly DependencyProperty HolidaysProperty = IconHelper.Register("Holidays", typeof(SAScheduler), 0);
        public static readonly DependencyProperty FestivitiesProperty = IconHelper.Register("Festivities", typeof(SAScheduler), 0);
        public static readonly DependencyProperty IsMultioutputProperty = IconHelper.Register("IsMultioutput", typeof(SAScheduler), false);
        public static readonly DependencyProperty BandNamesProperty = IconHelper.Register("BandNames", typeof(SAScheduler), "");
        public static readonly DependencyProperty CheckBandOverlappingProperty = IconHelper.Register("CheckBandOverlapping", typeof(SAScheduler), false);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public ImageSource Image0Source { get { return (ImageSource)GetValue(Image0SourceProperty); } set { SetValue(Image0SourceProperty, value); } }
        public ImageSource Image1Source { get { return (ImageSource)GetValue(Image1SourceProperty); } set { SetValue(Image1SourceProperty, value); } }
        public bool IsDaily { get { return (bool)GetValue(IsDailyProperty); } set { SetValue(IsDailyProperty, value); } }
        public Brush BandColor { get { return (Brush)GetValue(BandColorProperty); } set { SetValue(BandColorProperty, value); } }
        public int GroupIndex { get { return (int)GetValue(GroupIndexProperty); } set { SetValue(GroupIndexProperty, value); } }
        public int GroupOrder { get { return (int)GetValue(GroupOrderProperty); } set { SetValue(GroupOrderProperty, value); } }
        public int Bands { get { return (int)GetValue(BandsProperty); } set { SetValue(BandsProperty, value); } }
        public int Holidays { get { return (int)GetValue(HolidaysProperty); } set { SetValue(HolidaysProperty, value); } }
        public int Festivities { get { return (int)GetValue(FestivitiesProperty); } set { SetValue(FestivitiesProperty, value); } }
        public bool IsMultioutput { get { return (bool)GetValue(IsMultioutputProperty); } set { SetValue(IsMultioutputProperty, value); } }
        public string BandNames { get { return (string)GetValue(BandNamesProperty); } set { SetValue(BandNamesProperty, value); } }
        public bool CheckBandOverlapping { get { return (bool)GetValue(CheckBandOverlappingProperty); } set { SetValue(CheckBandOverlappingProperty, value); } }
        public SAScheduler() { Content = IconHelper.StateImage(this, "IsOn"); }

        /// <summary>
        /// No SAScheduler dialog is in the repository: its program is taken to be the scheduler's
        /// "[Program]" array.
        /// </summary>
        public static void AddOtherItems(string baseitemID, bool isdaily, int bands, int holidays, int festivities, bool multioutput, ref List<string> items)
        {
            Scheduler.AddOtherItems(baseitemID, isdaily, ref items);
        }

        public override void AddOtherItems(ref List<string> items)
        {
            AddOtherItems(IconHelper.BoundItemID(this, IsOnProperty), IsDaily, Bands, Holidays, Festivities, IsMultioutput, ref items);
        }
    }
}
