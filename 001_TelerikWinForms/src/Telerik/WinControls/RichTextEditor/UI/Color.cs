/*
 * Four byte channels that convert implicitly to and from System.Drawing.Color, so values pass
 * between this layer and GDI+ without casts. The named properties forward to Colors, and equality
 * and hashing look only at the channel values. The blend, darken and lighten helpers each return a
 * new value. Lightening reads System.Drawing's hue, saturation and brightness, then rebuilds RGB
 * in FromHsl.
 */
using System;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// An ARGB color of the editor's own UI layer; converts freely to and from <see cref="System.Drawing.Color"/>.
    /// </summary>
    public struct Color
    {
        public byte A { get; set; }
        public byte R { get; set; }
        public byte G { get; set; }
        public byte B { get; set; }

        public static Color FromArgb(int a, int r, int g, int b)
        {
            // Each int is cast to byte with no range check, so only its low eight bits are kept:
            // 256 becomes 0 and -1 becomes 255.
            return new Color { A = (byte)a, R = (byte)r, G = (byte)g, B = (byte)b };
        }

        public static Color FromArgb(int r, int g, int b)
        {
            return FromArgb(255, r, g, b);
        }

        public static Color FromArgb(int argb)
        {
            // Unpacks a value laid out as 0xAARRGGBB through System.Drawing.Color and the implicit
            // conversion further down.
            return System.Drawing.Color.FromArgb(argb);
        }

        public static Color FromArgb(int a, Color baseColor)
        {
            return FromArgb(a, baseColor.R, baseColor.G, baseColor.B);
        }

        public int ToArgb()
        {
            // Alpha goes in the top byte, so any alpha of 128 or more gives a negative int; opaque
            // black gives -16777216.
            return (A << 24) | (R << 16) | (G << 8) | B;
        }

        public static Color Empty { get { return new Color(); } }
        public static Color Transparent { get { return Colors.Transparent; } }
        public static Color Black { get { return Colors.Black; } }
        public static Color White { get { return Colors.White; } }
        public static Color Gray { get { return Colors.Gray; } }
        public static Color LightGray { get { return Colors.LightGray; } }
        public static Color DarkGray { get { return Colors.DarkGray; } }
        public static Color DimGray { get { return Colors.DimGray; } }
        public static Color Silver { get { return Colors.Silver; } }
        public static Color LightBlue { get { return Colors.LightBlue; } }
        public static Color Red { get { return Colors.Red; } }
        public static Color Blue { get { return Colors.Blue; } }

        /// <summary>
        /// True for any all-zero value, such as Empty or default(Color); Transparent has alpha 0
        /// but white channels, so it is not empty.
        /// </summary>
        public bool IsEmpty { get { return A == 0 && R == 0 && G == 0 && B == 0; } }

        public static implicit operator System.Drawing.Color(Color color)
        {
            return System.Drawing.Color.FromArgb(color.A, color.R, color.G, color.B);
        }

        public static implicit operator Color(System.Drawing.Color color)
        {
            return FromArgb(color.A, color.R, color.G, color.B);
        }

        public static bool operator ==(Color a, Color b)
        {
            return a.A == b.A && a.R == b.R && a.G == b.G && a.B == b.B;
        }

        public static bool operator !=(Color a, Color b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            if (obj is Color)
            {
                return this == (Color)obj;
            }

            if (obj is System.Drawing.Color)
            {
                // A GDI color counts as equal when its four channels match, whatever its name.
                return this == (Color)(System.Drawing.Color)obj;
            }

            return false;
        }

        public override int GetHashCode()
        {
            return ToArgb();
        }

        /// <summary>
        /// Mixes this color with another; amount 0 keeps this color, 1 gives the other one.
        /// </summary>
        public Color BlendWith(Color other, float amount = 0.5f)
        {
            // A linear mix per channel, alpha included: with amount 0.5, R values of 100 and 200
            // give 150.
            Func<byte, byte, byte> mix = (x, y) => (byte)Math.Round(x + (y - x) * amount);
            return FromArgb(mix(A, other.A), mix(R, other.R), mix(G, other.G), mix(B, other.B));
        }

        /// <summary>The other colour drawn over this one with its own alpha (opaque result when this one is opaque).</summary>
        public Color Blend(Color overlay)
        {
            float a = overlay.A / 255f;
            Func<byte, byte, byte> mix = (under, over) => (byte)Math.Round(under + (over - under) * a);
            // Channels move toward the overlay by its alpha fraction, and alpha takes the larger
            // of the two. An overlay with A 128 gives a ≈ 0.502, so R 0 under R 255 becomes 128.
            return FromArgb(Math.Max(A, overlay.A), mix(R, overlay.R), mix(G, overlay.G), mix(B, overlay.B));
        }

        /// <summary>Each channel scaled by the factor (0..1): 0.8 gives a colour 20% darker; alpha is kept.</summary>
        public Color Darker(double factor)
        {
            // Products are clamped to 0..255 before rounding, so a factor above 1 brightens up to
            // white: R 200 gives 160 at 0.8 and 255 at 1.5.
            Func<byte, byte> scale = x => (byte)Math.Round(Math.Max(0, Math.Min(255, x * factor)));
            return FromArgb(A, scale(R), scale(G), scale(B));
        }

        /// <summary>Half way to white in lightness (a pale shade for guides and marks).</summary>
        public Color Lighter()
        {
            return this.LighterUsingHsl(0.5f);
        }

        /// <summary>
        /// Raises the HSL lightness by the given fraction (0..1) of what is left up to white.
        /// </summary>
        public Color LighterUsingHsl(float amount = 0.5f)
        {
            System.Drawing.Color c = this;
            float h = c.GetHue(), s = c.GetSaturation(), l = c.GetBrightness();
            // Lightness moves the given share of its distance to 1: l 0.4 with amount 0.5 gives
            // 0.4 + 0.6 × 0.5 = 0.7.
            l = Math.Min(1f, l + (1f - l) * amount);
            return FromHsl(A, h, s, l);
        }

        private static Color FromHsl(byte a, float h, float s, float l)
        {
            // No saturation means gray: all three channels are l scaled to 0..255, so l 0.5 gives
            // 128.
            if (s == 0)
            {
                byte v = (byte)Math.Round(l * 255);
                return FromArgb(a, v, v, v);
            }

            float q = l < 0.5f ? l * (1 + s) : l + s - l * s;
            float p = 2 * l - q;
            Func<float, byte> channel = t =>
            {
                t = t < 0 ? t + 1 : (t > 1 ? t - 1 : t);
                float v = t < 1f / 6 ? p + (q - p) * 6 * t : t < 0.5f ? q : t < 2f / 3 ? p + (q - p) * (2f / 3 - t) * 6 : p;
                return (byte)Math.Round(v * 255);
            };
            float hk = h / 360f;
            // Red samples the hue a third of a turn ahead and blue a third behind. For h 0, s 1, l
            // 0.5, q is 1 and p is 0, so red at t 1/3 gives 255 and green at t 0 gives 0.
            return FromArgb(a, channel(hk + 1f / 3), channel(hk), channel(hk - 1f / 3));
        }

        public override string ToString()
        {
            // Hex in A, R, G, B order; Colors.Red prints #FFFF0000.
            return string.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", A, R, G, B);
        }
    }
}
