// The value converters the engine sets on the
// SE*Binding clones of a synoptic page (UIEngine GetSynopticItemEntities).
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using LorleLor.Math;

namespace SelriVo.Runtime
{
    /// <summary>Tag value to bool, inverted on request (SEBooleanBinding).</summary>
    public class BooleanConverter : IValueConverter
    {
        bool m_inverse;

        public BooleanConverter(bool inverse)
        {
            m_inverse = inverse;
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null) return DependencyProperty.UnsetValue;
            return System.Convert.ToBoolean(value, CultureInfo.InvariantCulture) != m_inverse;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return System.Convert.ToBoolean(value, CultureInfo.InvariantCulture) != m_inverse;
        }
    }

    /// <summary>Tag value to Visibility: true shows the element, or hides it when inverse (SEVisibilityBinding).</summary>
    public class VisibilityConverter : IValueConverter
    {
        bool m_inverse;

        public VisibilityConverter(bool inverse)
        {
            m_inverse = inverse;
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null) return DependencyProperty.UnsetValue;
            return (System.Convert.ToBoolean(value, CultureInfo.InvariantCulture) != m_inverse) ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return ((Visibility)value == Visibility.Visible) != m_inverse;
        }
    }

    /// <summary>Date/time tag value shown as text (SEDateTimeBinding).</summary>
    public class DateTimeConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is DateTime && targetType == typeof(string)) return ((DateTime)value).ToString(culture);
            return value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return System.Convert.ToDateTime(value, culture);
        }
    }

    /// <summary>
    /// Numeric tag value scaled by Formula (of "Me"), shown with Format and unit UM; a value
    /// written back is parsed, refused outside MinValue..MaxValue (when these differ) and scaled
    /// back by InvFormula (SENumericBinding).
    /// </summary>
    public class NumericConverter : IValueConverter
    {
        string m_format, m_um, m_formula, m_invformula;
        double m_min, m_max;

        public NumericConverter(string format, string um, double min, double max, string formula, string invformula)
        {
            m_format = format ?? "";
            m_um = um ?? "";
            m_min = min;
            m_max = max;
            m_formula = formula ?? "";
            m_invformula = invformula ?? "";
        }

        static double Evaluate(string formula, double x)
        {
            if (formula == "") return x;
            DoubleParser parser = new DoubleParser();
            parser.AddVariable("Me", x);
            return parser.Evaluate(formula);
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            double x;
            if (value == null || !double.TryParse(System.Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, out x))
                return value;
            x = Evaluate(m_formula, x);
            if (targetType != typeof(string) && targetType != typeof(object)) return x;
            string text = m_format.StartsWith("X") ? ((long)x).ToString(m_format, culture) : x.ToString(m_format, culture);
            return m_um == "" ? text : text + " " + m_um;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string text = System.Convert.ToString(value, culture).Trim();
            if (m_um != "" && text.EndsWith(m_um)) text = text.Substring(0, text.Length - m_um.Length).Trim();
            double x;
            if (!double.TryParse(text, NumberStyles.Any, culture, out x)) return DependencyProperty.UnsetValue;
            if (m_max > m_min && (x < m_min || x > m_max)) return DependencyProperty.UnsetValue;
            return Evaluate(m_invformula, x);
        }
    }
}
