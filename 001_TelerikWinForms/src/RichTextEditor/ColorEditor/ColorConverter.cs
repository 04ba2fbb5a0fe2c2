/*
 * Converts between the colour editor's three colour forms. Hex is parsed as two-digit red, green
 * and blue pairs, and RGBA is written back as uppercase pairs. HLSA uses hue in degrees with
 * luminance, saturation and alpha as 0–1 fractions. The combined hex/HLSA conversions go through
 * RGBA.
 */
using System;
using System.Globalization;
using Telerik.WinForms.RichTextEditor.ColorEditor.ColorSchemas;
using UIColor = Telerik.WinControls.RichTextEditor.UI.Color;

namespace Telerik.WinForms.RichTextEditor.ColorEditor
{
    /// <summary>
    /// Converts colours between the hexadecimal, RGBA and HLSA schemas of the colour editor.
    /// </summary>
    public class ColorConverter
    {
        /// <summary>The colour of a hexadecimal string ("A31515", "#A31515" or "FFA31515"); opaque.</summary>
        public static UIColor ColorFromString(string value)
        {
            // Channels are cast to int, which truncates, and alpha is set to 255 whatever the
            // parse returns.
            RgbaColor rgb = new ColorConverter().HexToRgba(new HexColor(value));
            return UIColor.FromArgb(255, (int)rgb.Red, (int)rgb.Green, (int)rgb.Blue);
        }

        /// <summary>Same as ColorFromString, boxed (for callers written against a type converter).</summary>
        public object ConvertFromString(string value)
        {
            return ColorFromString(value);
        }

        public RgbaColor HexToRgba(HexColor hex)
        {
            string v = hex.Value;
            // The first six characters of Value are read as RR, GG and BB, and anything after them
            // is ignored. For "A31515" this gives 163, 21, 21. Fewer than six characters throw
            // ArgumentOutOfRangeException, and non-hex digits throw FormatException.
            int r = int.Parse(v.Substring(0, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
            int g = int.Parse(v.Substring(2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
            int b = int.Parse(v.Substring(4, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
            return new RgbaColor(r, g, b, 255);
        }

        public HexColor RgbaToHex(RgbaColor rgba)
        {
            // Alpha is dropped, and each channel is rounded before it is formatted.
            return new HexColor(string.Format(CultureInfo.InvariantCulture, "{0:X2}{1:X2}{2:X2}",
                (int)Math.Round(rgba.Red), (int)Math.Round(rgba.Green), (int)Math.Round(rgba.Blue)));
        }

        public HlsaColor RgbaToHlsa(RgbaColor rgba)
        {
            // Worked example (163, 21, 21): r≈0.639 and g=b≈0.082, giving l≈0.361 and d≈0.557.
            // Since l is at most 0.5, s=d/(max+min)≈0.772, and since red is the maximum with g
            // equal to b, the hue is 0°.
            double r = rgba.Red / 255d, g = rgba.Green / 255d, b = rgba.Blue / 255d;
            double max = Math.Max(r, Math.Max(g, b));
            double min = Math.Min(r, Math.Min(g, b));
            double l = (max + min) / 2d;
            double h = 0, s = 0;
            double d = max - min;
            // Greys have d = 0 and keep hue and saturation at 0, which avoids dividing by zero.
            if (d > 0)
            {
                s = l > 0.5 ? d / (2d - max - min) : d / (max + min);
                if (max == r)
                {
                    // Adding 6 when g is below b keeps the hue in 0–360 rather than negative.
                    h = (g - b) / d + (g < b ? 6 : 0);
                }
                else if (max == g)
                {
                    h = (b - r) / d + 2;
                }
                else
                {
                    h = (r - g) / d + 4;
                }

                h *= 60d;
            }

            return new HlsaColor(h, l, s, rgba.Alpha / 255d);
        }

        public RgbaColor HlsaToRgba(HlsaColor hlsa)
        {
            // Luminance, saturation and alpha are clamped to 0–1; hue is not clamped but wrapped
            // below.
            double l = Math.Max(0, Math.Min(1, hlsa.Luminance));
            double s = Math.Max(0, Math.Min(1, hlsa.Saturation));
            double alpha = Math.Max(0, Math.Min(1, hlsa.Alpha)) * 255d;
            if (s == 0)
            {
                double v = Math.Round(l * 255d);
                return new RgbaColor(v, v, v, alpha);
            }

            // Continuing the example: q≈0.639 and p≈0.082. Red uses t=1/3, which falls below 0.5
            // and returns q, giving 163; green and blue return p, giving 21. That is a round trip.
            double q = l < 0.5 ? l * (1 + s) : l + s - l * s;
            double p = 2 * l - q;
            // The hue wraps into 0–1 of a turn, so -30 becomes 330 and then about 0.917.
            double hk = (((hlsa.Hue % 360d) + 360d) % 360d) / 360d;
            return new RgbaColor(
                Math.Round(HueToChannel(p, q, hk + 1d / 3) * 255d),
                Math.Round(HueToChannel(p, q, hk) * 255d),
                Math.Round(HueToChannel(p, q, hk - 1d / 3) * 255d),
                alpha);
        }

        public HexColor HlsaToHex(HlsaColor hlsa)
        {
            return this.RgbaToHex(this.HlsaToRgba(hlsa));
        }

        public HlsaColor HexToHlsa(HexColor hex)
        {
            return this.RgbaToHlsa(this.HexToRgba(hex));
        }

        private static double HueToChannel(double p, double q, double t)
        {
            // Shifting t by one turn keeps the ±1/3 offsets in range for the linear ramps.
            if (t < 0) t += 1;
            if (t > 1) t -= 1;
            if (t < 1d / 6) return p + (q - p) * 6 * t;
            if (t < 0.5) return q;
            if (t < 2d / 3) return p + (q - p) * (2d / 3 - t) * 6;
            return p;
        }
    }
}
