// The RGB/HSL conversion ColorPicker uses, with hue,
// saturation and lightness each in 0..1.
using System;

namespace SelriVo.Designer
{
    public static class RGBHSL
    {
        public class HSL
        {
            public double H;
            public double S;
            public double L;
        }

        public static HSL RGB_to_HSL(System.Drawing.Color c)
        {
            return new HSL() { H = c.GetHue() / 360.0, S = c.GetSaturation(), L = c.GetBrightness() };
        }

        public static System.Drawing.Color HSL_to_RGB(HSL hsl)
        {
            double r = hsl.L, g = hsl.L, b = hsl.L;
            if (hsl.S != 0)
            {
                double q = hsl.L < 0.5 ? hsl.L * (1 + hsl.S) : hsl.L + hsl.S - hsl.L * hsl.S;
                double p = 2 * hsl.L - q;
                r = Channel(p, q, hsl.H + 1.0 / 3);
                g = Channel(p, q, hsl.H);
                b = Channel(p, q, hsl.H - 1.0 / 3);
            }
            return System.Drawing.Color.FromArgb((int)Math.Round(r * 255), (int)Math.Round(g * 255), (int)Math.Round(b * 255));
        }

        private static double Channel(double p, double q, double t)
        {
            if (t < 0) t += 1;
            if (t > 1) t -= 1;
            if (t < 1.0 / 6) return p + (q - p) * 6 * t;
            if (t < 0.5) return q;
            if (t < 2.0 / 3) return p + (q - p) * (2.0 / 3 - t) * 6;
            return p;
        }
    }
}
