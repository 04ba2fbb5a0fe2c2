using System;
using System.Diagnostics;
using System.Globalization;

namespace Telerik.WinForms.RichTextEditor.ColorEditor.ColorSchemas
{
    /// <summary>
    /// RGB colour with alpha; the channels are doubles in the range 0 to 255.
    /// </summary>
    [DebuggerDisplay("{Red} {Green} {Blue} {Alpha}")]
    public struct RgbaColor
    {
        private readonly double red;
        private readonly double green;
        private readonly double blue;
        private readonly double alpha;

        public RgbaColor(double red, double green, double blue, double alpha)
        {
            this.red = MathUtilities.Clamp(red, 0d, 255d, 5);
            this.green = MathUtilities.Clamp(green, 0d, 255d, 5);
            this.blue = MathUtilities.Clamp(blue, 0d, 255d, 5);
            this.alpha = MathUtilities.Clamp(alpha, 0d, 255d, 5);
        }

        public RgbaColor(Telerik.WinControls.RichTextEditor.UI.Color color)
            : this(color.R, color.G, color.B, color.A)
        {
        }

        public double Red { get { return this.red; } }

        public double Green { get { return this.green; } }

        public double Blue { get { return this.blue; } }

        public double Alpha { get { return this.alpha; } }
    }

    /// <summary>
    /// Hue, luminance and saturation with alpha. Hue is in degrees (0 to 360); luminance,
    /// saturation and alpha are fractions (0 to 1). The values are kept as given.
    /// </summary>
    [DebuggerDisplay("{Hue} {Luminance} {Saturation} {Alpha}")]
    public struct HlsaColor
    {
        private readonly double hue;
        private readonly double luminance;
        private readonly double saturation;
        private readonly double alpha;

        public HlsaColor(double hue, double luminance, double saturation)
            : this(hue, luminance, saturation, 1d)
        {
        }

        public HlsaColor(double hue, double luminance, double saturation, double alpha)
        {
            this.hue = hue;
            this.luminance = luminance;
            this.saturation = saturation;
            this.alpha = alpha;
        }

        public double Hue { get { return this.hue; } }

        public double Luminance { get { return this.luminance; } }

        public double Saturation { get { return this.saturation; } }

        public double Alpha { get { return this.alpha; } }
    }

    /// <summary>
    /// A colour written as six hexadecimal digits (RRGGBB, no '#'); a leading '#' and an alpha
    /// pair in front (AARRGGBB) are dropped.
    /// </summary>
    [DebuggerDisplay("{Value}")]
    public struct HexColor
    {
        private readonly string value;

        public HexColor(string value)
        {
            string v = (value ?? string.Empty).Trim().TrimStart('#').ToUpperInvariant();
            if (v.Length == 8)
            {
                v = v.Substring(2);
            }
            else if (v.Length == 3)
            {
                v = new string(new[] { v[0], v[0], v[1], v[1], v[2], v[2] });
            }

            this.value = v.PadLeft(6, '0');
        }

        public string Value { get { return this.value ?? "000000"; } }
    }
}
