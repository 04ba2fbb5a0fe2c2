/*
 * Converts TableBorders to and from text. Each border is a comma-separated thickness, style name
 * and "#AARRGGBB" color, optionally followed by theme color, shade and tint. Parsing picks a
 * layout from the piece count. Formatting writes one six-field border when All is set, and
 * otherwise six borders joined by semicolons, so its output parses back as 6 or 36 pieces.
 */
using System;
using System.ComponentModel;
using Telerik.WinControls.RichTextEditor.UI;
using System.Globalization;
using System.Resources;

namespace Telerik.WinForms.Documents.Model
{
    public class TableBordersConverter : TypeConverter
    {
        private static string ColorToString(Color color)
        {
            // Writes "#" and then alpha, red, green and blue as two uppercase hex digits each, so
            // opaque red becomes "#FFFF0000", the form StringToColor reads back.
            return string.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", color.A, color.R, color.G, color.B);
        }

        private static Color StringToColor(string str)
        {
            // Only the full "#AARRGGBB" form passes, so "#FF0000", which has no alpha, fails this
            // length check; non-hex digits make byte.Parse throw instead.
            if (str.Length != 9)
            {
                throw new InvalidOperationException();
            }

            if (str[0] != '#')
            {
                throw new InvalidOperationException();
            }

            byte alpha = byte.Parse(str.Substring(1, 2), NumberStyles.HexNumber);
            byte red = byte.Parse(str.Substring(3, 2), NumberStyles.HexNumber);
            byte green = byte.Parse(str.Substring(5, 2), NumberStyles.HexNumber);
            byte blue = byte.Parse(str.Substring(7, 2), NumberStyles.HexNumber);

            return Color.FromArgb(alpha, red, green, blue);
        }

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string);
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return destinationType == typeof(string);
        }

        private static Border StringToBorder(string thickness, string style, string color)
        {
            // Thickness uses the invariant culture, so fractions take a decimal point rather than
            // a comma, which would split the text. The style must be a BorderStyle name or number
            // that Enum.Parse accepts.
            return new Border(float.Parse(thickness, CultureInfo.InvariantCulture),
                                              (BorderStyle)Enum.Parse(typeof(BorderStyle), style),
                                              StringToColor(color));
        }

        /// <summary>
        /// The theme color must be a ThemeColorsEnum name, while shade and tint are passed on as
        /// raw strings.
        /// </summary>
        private static Border StringToBorder(string thickness, string style, string color, string themeColor, string themeColorShade, string themeColorTint)
        {
            return new Border(float.Parse(thickness, CultureInfo.InvariantCulture),
                                              (BorderStyle)Enum.Parse(typeof(BorderStyle), style),
                                              StringToColor(color),
                                              (Model.Themes.ThemeColorsEnum)Enum.Parse(typeof(Model.Themes.ThemeColorsEnum), themeColor),
                                              themeColorShade,
                                              themeColorTint);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string str = (string)value;

            // All four separators split alike and empty pieces are kept, so "1, Single" gives
            // three pieces, one of them empty.
            string[] pieces = str.Split(new[] { ',', ' ', '\t', ';' });

            // Three or six pieces describe one border, handed to the single-border TableBorders
            // constructor.
            if (pieces.Length == 3)
            {
                // this is normal border                
                return new TableBorders(StringToBorder(pieces[0], pieces[1], pieces[2]));
            }
            else if (pieces.Length == 6)
            {
                // this is normal border
                return new TableBorders(StringToBorder(pieces[0], pieces[1], pieces[2], pieces[3], pieces[4], pieces[5]));
            }
            else if (pieces.Length == 18)
            {
                // Eighteen pieces are six three-field borders, grouped in text order and passed in
                // that order.
                TableBorders tablesBorders = new TableBorders(
                    StringToBorder(pieces[0], pieces[1], pieces[2]),
                    StringToBorder(pieces[3], pieces[4], pieces[5]),
                    StringToBorder(pieces[6], pieces[7], pieces[8]),
                    StringToBorder(pieces[9], pieces[10], pieces[11]),
                    StringToBorder(pieces[12], pieces[13], pieces[14]),
                    StringToBorder(pieces[15], pieces[16], pieces[17]));

                return tablesBorders;
            }
            else if (pieces.Length == 36)
            {
                // Thirty-six pieces are six six-field borders, the shape ConvertTo writes when All
                // is null.
                TableBorders tablesBorders = new TableBorders(
                    StringToBorder(pieces[0], pieces[1], pieces[2], pieces[3], pieces[4], pieces[5]),
                    StringToBorder(pieces[6], pieces[7], pieces[8], pieces[9], pieces[10], pieces[11]),
                    StringToBorder(pieces[12], pieces[13], pieces[14], pieces[15], pieces[16], pieces[17]),
                    StringToBorder(pieces[18], pieces[19], pieces[20], pieces[21], pieces[22], pieces[23]),
                    StringToBorder(pieces[24], pieces[25], pieces[26], pieces[27], pieces[28], pieces[29]),
                    StringToBorder(pieces[30], pieces[31], pieces[32], pieces[33], pieces[34], pieces[35]));

                return tablesBorders;
            }
            else
            {
                // Any other count is rejected, including the single piece an empty string splits
                // into.
                throw new FormatException("Value is not of the recognized TableBorders formats");
            }
        }

        private static string BorderToString(Border border)
        {
            // All six fields are always written, even for a border parsed from three, so theme
            // data survives a round trip.
            return border.Thickness.ToString(CultureInfo.InvariantCulture) + "," +
                border.Style + "," +
                ColorToString(border.Color) + "," +
                border.ThemeColor.ToString() + "," +
                border.ThemeColorShade + "," +
                border.ThemeColorTint;
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            TableBorders tablesBorders = (TableBorders)value;
            Border b = tablesBorders.All;
            // When All is set, only that border is written; otherwise each border is written
            // separately.
            if (b != null)
            {
                return BorderToString(b);
            }

            // Borders are written Left, Top, Right, Bottom, InsideHorizontal, InsideVertical, and
            // the 36-piece parse passes them on in this same text order.
            return BorderToString(tablesBorders.Left) + ";" + BorderToString(tablesBorders.Top) + ";" +
                BorderToString(tablesBorders.Right) + ";" + BorderToString(tablesBorders.Bottom) + ";" +
                BorderToString(tablesBorders.InsideHorizontal) + ";" + BorderToString(tablesBorders.InsideVertical);
        }
    }
}
