// Written for this build (no file held them): the synoptic icons that 006 and 007 name in code
// (toolbox entries, property editors, tag scans). Each is an IconBase with the properties its
// callers set and bind, drawn plainly: images for the image icons, text for the value icons.
// The static AddOtherItems give the extra tags an icon's dialog reads, from the item names the
// dialogs of this folder use ("<prefix>[Name]", prefix = the bound ItemID up to '[').
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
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

        internal static Image ImageOf(IconBase icon, string property)
        {
            Image image = new Image() { Stretch = Stretch.Fill };
            image.SetBinding(Image.SourceProperty, new Binding(property) { Source = icon });
            return image;
        }

        internal static TextBlock TextOf(IconBase icon, string property)
        {
            TextBlock text = new TextBlock() { HorizontalAlignment = HorizontalAlignment.Center, VerticalAlignment = VerticalAlignment.Center };
            text.SetBinding(TextBlock.TextProperty, new Binding(property) { Source = icon });
            return text;
        }
    }

    /// <summary>A value shown as text (bound with SENumericBinding and the like).</summary>
    public class TextDisplay : IconBase
    {
        public static readonly DependencyProperty TextProperty = IconHelper.Register<object>("Text", typeof(TextDisplay), "");
        public object Text { get { return GetValue(TextProperty); } set { SetValue(TextProperty, value); } }
        public TextDisplay() { Content = IconHelper.TextOf(this, "Text"); }
    }

    /// <summary>A setpoint shown as text, with the images of its up and down buttons.</summary>
    public class SetpointDisplay : TextDisplay
    {
        public static readonly DependencyProperty ImageUpSourceProperty = IconHelper.Register<ImageSource>("ImageUpSource", typeof(SetpointDisplay), null);
        public static readonly DependencyProperty ImageDwSourceProperty = IconHelper.Register<ImageSource>("ImageDwSource", typeof(SetpointDisplay), null);
        public ImageSource ImageUpSource { get { return (ImageSource)GetValue(ImageUpSourceProperty); } set { SetValue(ImageUpSourceProperty, value); } }
        public ImageSource ImageDwSource { get { return (ImageSource)GetValue(ImageDwSourceProperty); } set { SetValue(ImageDwSourceProperty, value); } }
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

    /// <summary>A date/time shown as text (SEDateTimeBinding).</summary>
    public class Clock : TextDisplay { }

    /// <summary>A still image.</summary>
    public class ExtendedImage : IconBase
    {
        public static readonly DependencyProperty BackgroundImageSourceProperty = IconHelper.Register<ImageSource>("BackgroundImageSource", typeof(ExtendedImage), null);
        public ImageSource BackgroundImageSource { get { return (ImageSource)GetValue(BackgroundImageSourceProperty); } set { SetValue(BackgroundImageSourceProperty, value); } }
        public ExtendedImage() { Content = IconHelper.ImageOf(this, "BackgroundImageSource"); }
    }

    /// <summary>An image turned by its Angle.</summary>
    public class RotateImage : IconBase
    {
        public static readonly DependencyProperty ImageSourceProperty = IconHelper.Register<ImageSource>("ImageSource", typeof(RotateImage), null);
        public static readonly DependencyProperty AngleProperty = IconHelper.Register<double>("Angle", typeof(RotateImage), 0.0);
        public ImageSource ImageSource { get { return (ImageSource)GetValue(ImageSourceProperty); } set { SetValue(ImageSourceProperty, value); } }
        public double Angle { get { return (double)GetValue(AngleProperty); } set { SetValue(AngleProperty, value); } }
        public RotateImage()
        {
            Image image = IconHelper.ImageOf(this, "ImageSource");
            RotateTransform rotation = new RotateTransform();
            BindingOperations.SetBinding(rotation, RotateTransform.AngleProperty, new Binding("Angle") { Source = this });
            image.RenderTransformOrigin = new Point(0.5, 0.5);
            image.RenderTransform = rotation;
            Content = image;
        }
    }

    /// <summary>An animation: its first frame while stopped.</summary>
    public class Movie : IconBase
    {
        public static readonly DependencyProperty F0SourceProperty = IconHelper.Register<ImageSource>("F0Source", typeof(Movie), null);
        public ImageSource F0Source { get { return (ImageSource)GetValue(F0SourceProperty); } set { SetValue(F0SourceProperty, value); } }
        public Movie() { Content = IconHelper.ImageOf(this, "F0Source"); }
    }

    /// <summary>An image chosen by a status; the default one until a status is set.</summary>
    public class StatusImage : IconBase
    {
        public static readonly DependencyProperty ImageDefaultSourceProperty = IconHelper.Register<ImageSource>("ImageDefaultSource", typeof(StatusImage), null);
        public ImageSource ImageDefaultSource { get { return (ImageSource)GetValue(ImageDefaultSourceProperty); } set { SetValue(ImageDefaultSourceProperty, value); } }
        public StatusImage() { Content = IconHelper.ImageOf(this, "ImageDefaultSource"); }
    }

    /// <summary>Two images for a digital state: Image1Source when on, Image0Source when off.</summary>
    public class Switch : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register<bool>("IsOn", typeof(Switch), false, OnStateChanged);
        public static readonly DependencyProperty Image0SourceProperty = IconHelper.Register<ImageSource>("Image0Source", typeof(Switch), null, OnStateChanged);
        public static readonly DependencyProperty Image1SourceProperty = IconHelper.Register<ImageSource>("Image1Source", typeof(Switch), null, OnStateChanged);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public ImageSource Image0Source { get { return (ImageSource)GetValue(Image0SourceProperty); } set { SetValue(Image0SourceProperty, value); } }
        public ImageSource Image1Source { get { return (ImageSource)GetValue(Image1SourceProperty); } set { SetValue(Image1SourceProperty, value); } }
        Image m_image = new Image() { Stretch = Stretch.Fill };
        public Switch() { Content = m_image; }
        static void OnStateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Switch icon = (Switch)d;
            icon.m_image.Source = icon.IsOn ? icon.Image1Source : icon.Image0Source;
        }
    }

    /// <summary>A digital point: shows its state and, on a click at run time, opens DigitalDialog to change it.</summary>
    public class SwitchImage : Switch
    {
        public bool InverseMode { get; set; }
        public bool IsReadOnly { get; set; }
        public string OnString { get; set; }
        public string OffString { get; set; }
        public SwitchImage()
        {
            OnString = "ON";
            OffString = "OFF";
            MouseLeftButtonDown += new MouseButtonEventHandler(OnMouseLeftButtonDown);
        }
        void OnMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (DesignMode || !IsGlobalQualityGood || GetBindingExpression(IsOnProperty) == null) return;
            new DigitalDialog(this).ShowDialog();
        }
    }

    /// <summary>A lamp: green when IsOn, dark red otherwise.</summary>
    public class Light : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register<bool>("IsOn", typeof(Light), false, OnIsOnChanged);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        Ellipse m_lamp = new Ellipse() { Fill = Brushes.DarkRed, Stroke = Brushes.Gray };
        public Light() { Content = m_lamp; }
        static void OnIsOnChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Light)d).m_lamp.Fill = (bool)e.NewValue ? Brushes.LimeGreen : Brushes.DarkRed;
        }
    }

    /// <summary>A dial gauge of Value between Minimum and Maximum.</summary>
    public class RadialGauge : IconBase
    {
        public enum BorderTypes { None, Border1 }
        public enum NeedleTypes { NeedleLine, NeedleArrow1, NeedleArrow2 }
        public enum RangeTypes { Normal, RiseMode }
        public static readonly DependencyProperty ValueProperty = IconHelper.Register<double>("Value", typeof(RadialGauge), 0.0);
        public double Value { get { return (double)GetValue(ValueProperty); } set { SetValue(ValueProperty, value); } }
        public double Minimum { get; set; }
        public double Maximum { get; set; }
        public BorderTypes BorderType { get; set; }
        public NeedleTypes NeedleType { get; set; }
        public RangeTypes RangeType { get; set; }
        public RadialGauge() { Maximum = 100; Content = IconHelper.TextOf(this, "Value"); }
    }

    /// <summary>A bar gauge of Value, growing in Direction.</summary>
    public class LinearGauge : IconBase
    {
        public enum GaugeDirections { Up, Down, Left, Right }
        public static readonly DependencyProperty ValueProperty = IconHelper.Register<double>("Value", typeof(LinearGauge), 0.0);
        public double Value { get { return (double)GetValue(ValueProperty); } set { SetValue(ValueProperty, value); } }
        public GaugeDirections Direction { get; set; }
        public LinearGauge() { Content = IconHelper.TextOf(this, "Value"); }
    }

    /// <summary>A pipe segment, coloured when its medium flows.</summary>
    public class Pipe : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register<bool>("IsOn", typeof(Pipe), false);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public Pipe()
        {
            Rectangle pipe = new Rectangle() { Stroke = Brushes.Gray };
            pipe.SetBinding(Shape.FillProperty, new Binding("IsOn") { Source = this, Converter = new BooleanToBrushConverter() });
            Content = pipe;
        }
        class BooleanToBrushConverter : IValueConverter
        {
            public object Convert(object value, Type t, object p, System.Globalization.CultureInfo c) { return (bool)value ? Brushes.SteelBlue : Brushes.LightGray; }
            public object ConvertBack(object value, Type t, object p, System.Globalization.CultureInfo c) { throw new NotSupportedException(); }
        }
    }

    /// <summary>A PID loop: its regulated value (Text) and auto/manual state (IsAutomatic).</summary>
    public class PID : IconBase
    {
        public static readonly DependencyProperty TextProperty = IconHelper.Register<object>("Text", typeof(PID), "");
        public static readonly DependencyProperty IsAutomaticProperty = IconHelper.Register<bool>("IsAutomatic", typeof(PID), false);
        public object Text { get { return GetValue(TextProperty); } set { SetValue(TextProperty, value); } }
        public bool IsAutomatic { get { return (bool)GetValue(IsAutomaticProperty); } set { SetValue(IsAutomaticProperty, value); } }
        public bool UseSetpoint { get; set; }
        public bool Extended { get; set; }
        public string XUM { get; set; }
        public string XFormat { get; set; }
        /// <summary>XFormat as a composite format ("{0:0.0}"), as the dialog passes it to string.Format.</summary>
        public string CSXFormat { get { return string.IsNullOrEmpty(XFormat) ? "{0}" : "{0:" + XFormat + "}"; } }
        public double MinSetpoint { get; set; }
        public double MaxSetpoint { get; set; }
        public bool XpCenter { get; set; }
        public PID() { Extended = true; Content = IconHelper.TextOf(this, "Text"); }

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

    /// <summary>An on/off regulator with Steps outputs: its value (Text) and auto/manual state.</summary>
    public class ROnOff : IconBase
    {
        public static readonly DependencyProperty TextProperty = IconHelper.Register<object>("Text", typeof(ROnOff), "");
        public static readonly DependencyProperty IsAutomaticProperty = IconHelper.Register<bool>("IsAutomatic", typeof(ROnOff), false);
        public object Text { get { return GetValue(TextProperty); } set { SetValue(TextProperty, value); } }
        public bool IsAutomatic { get { return (bool)GetValue(IsAutomaticProperty); } set { SetValue(IsAutomaticProperty, value); } }
        public bool UseSetpoint { get; set; }
        public int Steps { get; set; }
        public ROnOff() { Steps = 1; Content = IconHelper.TextOf(this, "Text"); }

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

    /// <summary>A compensation curve: its output (Text).</summary>
    public class Compensator : IconBase
    {
        public static readonly DependencyProperty TextProperty = IconHelper.Register<object>("Text", typeof(Compensator), "");
        public object Text { get { return GetValue(TextProperty); } set { SetValue(TextProperty, value); } }
        public bool Extended { get; set; }
        public string XUM { get; set; }
        public string YUM { get; set; }
        public string XFormat { get; set; }
        public string YFormat { get; set; }
        public string CSXFormat { get { return string.IsNullOrEmpty(XFormat) ? "{0}" : "{0:" + XFormat + "}"; } }
        public string CSYFormat { get { return string.IsNullOrEmpty(YFormat) ? "{0}" : "{0:" + YFormat + "}"; } }
        public double MinX { get; set; }
        public double MaxX { get; set; }
        public double MinY { get; set; }
        public double MaxY { get; set; }
        public Compensator() { Extended = true; Content = IconHelper.TextOf(this, "Text"); }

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

    /// <summary>A time program's output (IsOn); its program is edited in SchedulerDailyDialog.</summary>
    public class Scheduler : IconBase
    {
        public static readonly DependencyProperty IsOnProperty = IconHelper.Register<bool>("IsOn", typeof(Scheduler), false);
        public bool IsOn { get { return (bool)GetValue(IsOnProperty); } set { SetValue(IsOnProperty, value); } }
        public bool IsDaily { get; set; }
        public Scheduler() { Content = new Light() { IsHitTestVisible = false }; }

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

    /// <summary>A stand-alone scheduler's output (IsOn).</summary>
    public class SAScheduler : Scheduler
    {
        public int Bands { get; set; }
        public int Holidays { get; set; }
        public int Festivities { get; set; }
        public bool IsMultioutput { get; set; }

        /// <summary>
        /// No SAScheduler dialog is in the repository: its program is taken to be the scheduler's
        /// "[Program]" array.
        /// </summary>
        public static void AddOtherItems(string baseitemID, bool isdaily, int bands, int holidays, int festivities, bool multioutput, ref List<string> items)
        {
            Scheduler.AddOtherItems(baseitemID, isdaily, ref items);
        }
    }
}
