using System;
using System.Drawing;
using System.Drawing.Text;
using Size = Telerik.WinControls.RichTextEditor.UI.Size;

namespace Telerik.WinForms.Documents.Core.TextMeasurer
{
    /// <summary>
    /// Measures text with GDI+ (System.Drawing): the width of the text in the font, the line height and the
    /// baseline offset (the font's ascent), all in DIP (pixels at 96 DPI, the unit of the document's font sizes).
    /// Text is measured typographically, without the padding GDI+ adds around a string, and trailing spaces
    /// count, so the parts of a word measured on their own add up to the word.
    /// </summary>
    public class RadTextMeasurer
    {
        private static readonly object SyncRoot = new object();
        private static readonly Bitmap MeasureBitmap = new Bitmap(1, 1);
        private static readonly Graphics MeasureGraphics = CreateGraphics();
        private static readonly StringFormat MeasureFormat = CreateFormat();

        /// <summary>
        /// The size of the text in the font; a line's height when the text is empty.
        /// </summary>
        public TextMeasurementInfo MeasureText(TextProperties textProperties, FontProperties fontProperties)
        {
            float size = (float)Math.Max(textProperties.Size, 0.1);
            System.Drawing.FontFamily family = GetFamily(fontProperties);
            FontStyle style = GetStyle(family, fontProperties);

            float emHeight = family.GetEmHeight(style);
            float ascent = size * family.GetCellAscent(style) / emHeight;
            float lineSpacing = size * family.GetLineSpacing(style) / emHeight;

            TextMeasurementInfo info = new TextMeasurementInfo();
            info.Size = new Size(MeasureWidth(textProperties.Text, family, style, size), lineSpacing);
            info.BaselineOffset = ascent;
            return info;
        }

        /// <summary>
        /// How much narrower (negative) or wider a pair of characters is than its two characters apart, at
        /// font size 100: the kerning the font applies to the pair.
        /// </summary>
        public static double GetPairWidthKerningError(string pair, FontProperties fontProperties)
        {
            if (string.IsNullOrEmpty(pair) || pair.Length < 2)
            {
                return 0;
            }

            System.Drawing.FontFamily family = GetFamily(fontProperties);
            FontStyle style = GetStyle(family, fontProperties);
            const float size = 100;
            float pairWidth = MeasureWidth(pair.Substring(0, 2), family, style, size);
            float firstWidth = MeasureWidth(pair.Substring(0, 1), family, style, size);
            float secondWidth = MeasureWidth(pair.Substring(1, 1), family, style, size);
            return pairWidth - firstWidth - secondWidth;
        }

        private static float MeasureWidth(string text, System.Drawing.FontFamily family, FontStyle style, float size)
        {
            if (string.IsNullOrEmpty(text))
            {
                return 0;
            }

            lock (SyncRoot)
            {
                using (Font font = new Font(family, size, style, GraphicsUnit.Pixel))
                {
                    return MeasureGraphics.MeasureString(text, font, PointF.Empty, MeasureFormat).Width;
                }
            }
        }

        private static System.Drawing.FontFamily GetFamily(FontProperties fontProperties)
        {
            if (fontProperties.FontFamily == null)
            {
                return System.Drawing.FontFamily.GenericSansSerif;
            }

            System.Drawing.FontFamily family = fontProperties.FontFamily;
            return family ?? System.Drawing.FontFamily.GenericSansSerif;
        }

        /// <summary>
        /// The GDI+ style of the font properties, dropped to one the family has (a family without a bold face
        /// is measured regular).
        /// </summary>
        private static FontStyle GetStyle(System.Drawing.FontFamily family, FontProperties fontProperties)
        {
            FontStyle style = FontStyle.Regular;
            if (fontProperties.FontWeight.ToOpenTypeWeight() >= 600)
            {
                style |= FontStyle.Bold;
            }

            if (fontProperties.FontStyle == Telerik.WinControls.RichTextEditor.UI.FontStyles.Italic)
            {
                style |= FontStyle.Italic;
            }

            if (family.IsStyleAvailable(style))
            {
                return style;
            }

            return family.IsStyleAvailable(FontStyle.Regular) ? FontStyle.Regular : style;
        }

        private static Graphics CreateGraphics()
        {
            Graphics graphics = Graphics.FromImage(MeasureBitmap);
            graphics.PageUnit = GraphicsUnit.Pixel;
            graphics.TextRenderingHint = TextRenderingHint.AntiAlias;
            return graphics;
        }

        private static StringFormat CreateFormat()
        {
            StringFormat format = (StringFormat)StringFormat.GenericTypographic.Clone();
            format.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces | StringFormatFlags.NoWrap;
            return format;
        }
    }
}
