/*
 * Blends linearly between two colors according to a double value, as a WPF binding converter.
 * value1 maps to color1 and value2 to color2, with each ARGB channel blended separately and
 * rounded. An input that is not a double, or a target type other than Color, gives Transparent,
 * and converting back is not supported.
 */
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Data;

namespace SelriVo.Runtime
{
    public class SEColorConverter : IValueConverter
    {
        double m_value1;
        double m_value2;
        Color m_color1;
        Color m_color2;
        
        public SEColorConverter(double value1, Color color1, double value2, Color color2)
        {
            m_value1 = value1;
            m_value2 = value2;
            m_color1 = color1;
            m_color2 = color2;
        }

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value is double && targetType == typeof(Color))
            {
                // The fraction of the way from value1 to value2; e.g. value1 0, value2 100 and an
                // input of 25 give 0.25, so a channel going from 0 to 255 becomes round(63.75) =
                // 64.
                double val = ((double)value - m_value1) / (m_value2 - m_value1);
                byte a1 = m_color1.A;
                byte r1 = m_color1.R;
                byte g1 = m_color1.G;
                byte b1 = m_color1.B;
                byte a2 = m_color2.A;
                byte r2 = m_color2.R;
                byte g2 = m_color2.G;
                byte b2 = m_color2.B;
                byte a = (byte)Math.Round(((a2 - a1) * val) + a1);
                byte r = (byte)Math.Round(((r2 - r1) * val) + r1);
                byte g = (byte)Math.Round(((g2 - g1) * val) + g1);
                byte b = (byte)Math.Round(((b2 - b1) * val) + b1);
                return Color.FromArgb(a, r, g, b);
            }
            return System.Windows.Media.Colors.Transparent;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
