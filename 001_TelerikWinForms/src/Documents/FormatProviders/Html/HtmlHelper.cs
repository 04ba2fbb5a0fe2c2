/*
 * Converts values between the document model and HTML/CSS strings in both directions: colours,
 * pixel lengths, borders, vertical alignment, hyperlink targets and list numbering formats. It
 * also encodes HTML text and decides which style properties the exporter writes. Every method is
 * static and the class holds no state, so callers may use them in any order. Number formatting and
 * parsing use the invariant culture, so the output does not depend on the machine's locale. Most
 * string-to-value methods trim and lower-case their input and fall back to a default for anything
 * unrecognised. Several model values share one CSS keyword, so a round trip can change the value.
 */
using System;
using System.Globalization;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// Conversions between the document model and HTML/CSS text used by the HTML import and export.
    /// </summary>
    internal static class HtmlHelper
    {
        /// <summary>
        /// True when the export settings name this CSS property of this tag as one not to write.
        /// </summary>
        public static bool IsPropertyForbiddenForExport(HtmlExportSettings settings, string tag, string property)
        {
            // A null settings object forbids nothing. A bare property name forbids that property
            // for every tag, while "tag:property", e.g. "td:width", forbids it only for that tag.
            return settings != null && (settings.PropertiesToIgnore.Contains(property) || settings.PropertiesToIgnore.Contains(tag + ":" + property));
        }

        /// <summary>
        /// True when the property is to be written: it is not forbidden, and it has a value of the element's own
        /// (or, with inline styles, one coming from the element's style).
        /// </summary>
        public static bool ShouldExportProperty(HtmlExportSettings settings, DocumentElementPropertiesBase properties, bool includeStyleValues, IStylePropertyDefinition propertyDefinition, string tag, string cssProperty)
        {
            if (IsPropertyForbiddenForExport(settings, tag, cssProperty))
            {
                return false;
            }

            // No style property object for this definition means there is nothing to write.
            StylePropertyBase property = properties.GetStyleProperty(propertyDefinition);
            if (property == null)
            {
                return false;
            }

            // When the property's own ShouldExport check passes, it is written whatever the
            // inline-style rule below would say.
            if (property.ShouldExport())
            {
                return true;
            }

            // Otherwise a value that comes from the element's style is still written, but only
            // when the caller asked for style values and styles are exported inline.
            return includeStyleValues && settings.StylesExportMode == StylesExportMode.Inline && property.ValueSource == RadValueSource.Style;
        }

        /// <summary>
        /// The same decision for a property whose value the caller then writes.
        /// </summary>
        public static bool ShouldExportProperty(HtmlExportSettings settings, DocumentElementPropertiesBase properties, bool includeStyleValues, IStylePropertyDefinition propertyDefinition, string tag, string cssProperty, object value)
        {
            // The value is not looked at; the result is that of the overload without it.
            return ShouldExportProperty(settings, properties, includeStyleValues, propertyDefinition, tag, cssProperty);
        }

        public static string HtmlEncode(string text)
        {
            // Null and empty input both give an empty string.
            if (string.IsNullOrEmpty(text))
            {
                return string.Empty;
            }

            StringBuilder result = new StringBuilder(text.Length);
            // Only these five characters are replaced, e.g. "a<b" gives "a&lt;b", and a
            // non-breaking space is written as the "&nbsp;" entity.
            foreach (char c in text)
            {
                switch (c)
                {
                    case '&': result.Append("&amp;"); break;
                    case '<': result.Append("&lt;"); break;
                    case '>': result.Append("&gt;"); break;
                    case '"': result.Append("&quot;"); break;
                    case '\u00A0': result.Append("&nbsp;"); break;
                    default: result.Append(c); break;
                }
            }

            return result.ToString();
        }

        public static string DipToPixelCssString(double value)
        {
            // Rounds to two decimals and formats with the invariant culture, so 12.3456 gives
            // "12.35px" with a dot on any locale.
            return Math.Round(value, 2).ToString(CultureInfo.InvariantCulture) + "px";
        }

        /// <summary>
        /// The number at the start of a CSS or attribute value ("12px", "3.5", "50%"); 0 when there is none.
        /// </summary>
        public static double ConvertToDouble(object value)
        {
            // A double is returned unchanged; anything else is read through its invariant-culture
            // string.
            if (value is double)
            {
                return (double)value;
            }

            string text = Convert.ToString(value, CultureInfo.InvariantCulture) ?? string.Empty;
            int end = 0;
            // Scans the leading number: digits and dots, with a sign allowed only as the first
            // character. "-12.5px" stops at "p" and parses "-12.5", while "auto" or null leaves an
            // empty prefix, TryParse fails and 0 is returned.
            while (end < text.Length && (char.IsDigit(text[end]) || text[end] == '.' || (end == 0 && (text[end] == '-' || text[end] == '+'))))
            {
                end++;
            }

            double result;
            return double.TryParse(text.Substring(0, end), NumberStyles.Float, CultureInfo.InvariantCulture, out result) ? result : 0;
        }

        public static string ColorToString(Color color)
        {
            // Alpha is dropped and the result is "#RRGGBB" in upper-case hex, e.g. R=255, G=0,
            // B=128 gives "#FF0080".
            return string.Format(CultureInfo.InvariantCulture, "#{0:X2}{1:X2}{2:X2}", color.R, color.G, color.B);
        }

        /// <summary>
        /// The colour as it shows over white paper, so a half-transparent colour is written as the lighter solid one.
        /// </summary>
        public static string ColorToStringBlended(Color color)
        {
            // A fully transparent colour gives the CSS keyword rather than a colour.
            if (color.A == 0)
            {
                return "transparent";
            }

            // The colour, made opaque, is blended over white using its alpha as a 0–1 fraction
            // (A=128 gives about 0.5), then written without alpha.
            return ColorToString(Colors.White.BlendWith(Color.FromArgb(255, color.R, color.G, color.B), color.A / 255f));
        }

        public static System.Drawing.Color ConvertToColor(object value)
        {
            // Colour values are returned as they are. Any other value is read as CSS text: as a
            // hex value when it starts with "#", otherwise as a plain string for ToColor to
            // interpret.
            if (value is System.Drawing.Color)
            {
                return (System.Drawing.Color)value;
            }

            if (value is Color)
            {
                return (Color)value;
            }

            CSS.PropertyValue parsed = new CSS.PropertyValue { Value = Convert.ToString(value, CultureInfo.InvariantCulture) };
            string text = parsed.Value ?? string.Empty;
            parsed.Type = text.StartsWith("#") ? CSS.PropertyValueType.Hex : CSS.PropertyValueType.String;
            return parsed.ToColor();
        }

        public static Color ToSystemWindowsMediaColor(System.Drawing.Color color)
        {
            return color;
        }

        public static string BorderToCssString(Border border)
        {
            // A missing border, a None or Inherit style, or a zero or negative thickness all give
            // "none".
            if (border == null || border.Style == BorderStyle.None || border.Style == BorderStyle.Inherit || border.Thickness <= 0)
            {
                return "none";
            }

            // Writes the CSS shorthand "width style colour", e.g. thickness 1, Dotted and red give
            // "1px dotted #FF0000"; the colour's alpha is dropped.
            return DipToPixelCssString(border.Thickness) + " " + BorderStyleToString(border.Style) + " " + ColorToString(border.Color);
        }

        private static string BorderStyleToString(BorderStyle style)
        {
            // Several model styles share one CSS keyword, and every style not listed here, Single
            // included, becomes "solid".
            switch (style)
            {
                case BorderStyle.Dotted: return "dotted";
                case BorderStyle.Dashed:
                case BorderStyle.DashSmallGap:
                case BorderStyle.DotDash:
                case BorderStyle.DotDotDash: return "dashed";
                case BorderStyle.Double:
                case BorderStyle.THINSMALLGAP: return "double";
                case BorderStyle.ThreeD:
                case BorderStyle.ThreeDEmboss: return "ridge";
                case BorderStyle.ThreeDEngrave:
                case BorderStyle.Engrave: return "groove";
                default: return "solid";
            }
        }

        public static BorderStyle StringToBorderStyle(string value)
        {
            // This is not the inverse of BorderStyleToString: "inset" and "outset" both become
            // ThreeD, which exports as "ridge". "solid", null or any unknown keyword gives Single.
            switch ((value ?? string.Empty).Trim().ToLowerInvariant())
            {
                case "none":
                case "hidden": return BorderStyle.None;
                case "dotted": return BorderStyle.Dotted;
                case "dashed": return BorderStyle.Dashed;
                case "double": return BorderStyle.Double;
                case "groove": return BorderStyle.ThreeDEngrave;
                case "ridge": return BorderStyle.ThreeDEmboss;
                case "inset":
                case "outset": return BorderStyle.ThreeD;
                default: return BorderStyle.Single;
            }
        }

        /// <summary>
        /// A 3D border draws two lines in the CSS width, so each line gets half of it.
        /// </summary>
        public static double ThicknesstoTo3DBorder(BorderStyle style, double thickness)
        {
            // Only these four styles are halved, e.g. a 4px ThreeDEmboss border gives 2 per line.
            bool threeD = style == BorderStyle.ThreeD || style == BorderStyle.ThreeDEmboss || style == BorderStyle.ThreeDEngrave || style == BorderStyle.Engrave;
            return threeD ? thickness / 2 : thickness;
        }

        public static string VerticalAlignmentToString(RadVerticalAlignment alignment)
        {
            // Anything other than Center or Bottom is written as "top".
            switch (alignment)
            {
                case RadVerticalAlignment.Center: return "middle";
                case RadVerticalAlignment.Bottom: return "bottom";
                default: return "top";
            }
        }

        public static RadVerticalAlignment StringToVerticalAlignment(string value)
        {
            // Both "middle" and "center" are accepted; unknown values such as "baseline", and
            // null, give Top.
            switch ((value ?? string.Empty).Trim().ToLowerInvariant())
            {
                case "middle":
                case "center": return RadVerticalAlignment.Center;
                case "bottom": return RadVerticalAlignment.Bottom;
                default: return RadVerticalAlignment.Top;
            }
        }

        public static HyperlinkTargets StringToHyperlinkTarget(string value)
        {
            // The comparison ignores case; only "_blank" gives Blank, and everything else, null
            // included, gives Self.
            return string.Equals(value, "_blank", StringComparison.OrdinalIgnoreCase) ? HyperlinkTargets.Blank : HyperlinkTargets.Self;
        }

        public static string ListNumberingFormatToTag(ListNumberingFormat format)
        {
            // None shares "ul" with Bullet; every numbered format uses "ol".
            return format == ListNumberingFormat.Bullet || format == ListNumberingFormat.None ? "ul" : "ol";
        }

        public static string ListNumberingFormatToString(ListNumberingFormat format)
        {
            // None gives "none"; Bullet and any format not listed give "disc".
            switch (format)
            {
                case ListNumberingFormat.Decimal: return "decimal";
                case ListNumberingFormat.LowerRoman: return "lower-roman";
                case ListNumberingFormat.UpperRoman: return "upper-roman";
                case ListNumberingFormat.LowerLetter: return "lower-alpha";
                case ListNumberingFormat.UpperLetter: return "upper-alpha";
                case ListNumberingFormat.None: return "none";
                default: return "disc";
            }
        }

        public static ListNumberingFormat StringToListNumberingFormat(string value)
        {
            // Both the alpha and latin spellings are accepted; "circle", "square", null and
            // anything else unknown give Bullet.
            switch ((value ?? string.Empty).Trim().ToLowerInvariant())
            {
                case "decimal": return ListNumberingFormat.Decimal;
                case "lower-roman": return ListNumberingFormat.LowerRoman;
                case "upper-roman": return ListNumberingFormat.UpperRoman;
                case "lower-alpha":
                case "lower-latin": return ListNumberingFormat.LowerLetter;
                case "upper-alpha":
                case "upper-latin": return ListNumberingFormat.UpperLetter;
                case "none": return ListNumberingFormat.None;
                default: return ListNumberingFormat.Bullet;
            }
        }
    }
}
