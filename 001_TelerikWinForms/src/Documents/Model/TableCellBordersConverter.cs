using System;
using System.ComponentModel;
using System.Globalization;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.Model;

using Color = Telerik.WinControls.RichTextEditor.UI.Color;
using Telerik.WinForms.Documents.Model.Themes;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Converts table cell border instances.
    /// </summary>
    public class TableCellBordersConverter : TypeConverter
    {
        /// <summary>
        /// Writes "#AARRGGBB" with alpha first, two uppercase hex digits per channel. Opaque red
        /// gives "#FFFF0000", which is the form StringToColor reads back.
        /// </summary>
        private static string ColorToString(Color color)
        {
            string colorString = "#{0:X2}{1:X2}{2:X2}{3:X2}";

            return string.Format(colorString,
                 color.A,
                 color.R,
                 color.G,
                 color.B);
        }

        private static Color StringToColor(string str)
        {
            // Anything other than '#' plus exactly eight hex digits is rejected here with
            // InvalidOperationException. Non-hex digits make byte.Parse throw FormatException
            // instead.
            if (str.Length != 9)
            {
                throw new InvalidOperationException();
            }

            if (str[0] != '#')
            {
                throw new InvalidOperationException();
            }

            byte a = byte.Parse(str.Substring(1, 2), NumberStyles.HexNumber);
            byte r = byte.Parse(str.Substring(3, 2), NumberStyles.HexNumber);
            byte g = byte.Parse(str.Substring(5, 2), NumberStyles.HexNumber);
            byte b = byte.Parse(str.Substring(7, 2), NumberStyles.HexNumber);

            return Color.FromArgb(a, r, g, b);
        }

        /// <summary>
        /// Returns whether this converter can convert an object of the given type to the type of this converter, using the specified context.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="sourceType">The source type.</param>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string);
        }

        /// <summary>
        /// Returns whether this converter can convert the instance to a <see cref="string"/>.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="destinationType">The destination type.</param>
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return destinationType == typeof(string);
        }

        /// <summary>
        /// Thickness is parsed with the invariant culture, so "0.5" is read the same under every
        /// locale. Enum.Parse matches names case-sensitively.
        /// </summary>
        static Border StringToBorder(string thickness, string style, string color)
        {
            return new Border(float.Parse(thickness, CultureInfo.InvariantCulture),
                (BorderStyle)Enum.Parse(typeof(BorderStyle), style), StringToColor(color));
        }

        static Border StringToBorder(string thickness, string style, string color, string themeColor, string themeColorShade, string themeColorTint)
        {
            return new Border(float.Parse(thickness, CultureInfo.InvariantCulture),
                (BorderStyle)Enum.Parse(typeof(BorderStyle), style),
                StringToColor(color), (ThemeColorsEnum)Enum.Parse(typeof(ThemeColorsEnum), themeColor),
                themeColorShade, themeColorTint);
        }

        /// <summary>
        /// Converts given value to the type of this converter.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="culture">The culture.</param>
        /// <param name="value">The value to convert.</param>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string input = (string)value;
            // Separators are single characters and empty entries are kept, so "1, x, y" splits
            // into five tokens and is rejected. The token count selects the format: 2 is style and
            // color for all sides; 3 is thickness, style and color; 6 adds theme color, shade and
            // tint; 12 and 24 are four such groups.
            string[] options = input.Split(new char[] { ',', ' ', '\t' ,';'});

            if (options.Length == 2)
            {
                //single border style with the specified color:
                return new TableCellBorders((BorderStyle)Enum.Parse(typeof(BorderStyle), options[0]), StringToColor(options[1]));
            }
            else if (options.Length == 3)
            {
                //single border with the child's properties:
                return new TableCellBorders(StringToBorder(options[0], options[1], options[2]));
            }
            else if (options.Length == 6)
            {
                //single border with the child's properties:
                return new TableCellBorders(StringToBorder(options[0], options[1], options[2],
                    options[3], options[4], options[5]));
            }
            else if (options.Length == 12)
            {
                //multiple borders each with the child's properties:
                var result = new TableCellBorders(StringToBorder(options[0], options[1], options[2]),
                    StringToBorder(options[3], options[4], options[5]),
                    StringToBorder(options[6], options[7], options[8]),
                    StringToBorder(options[9], options[10], options[11]));

                return result;
            }
            else if (options.Length == 24)
            {
                //multiple borders each with the child's properties:
                var result = new TableCellBorders(StringToBorder(options[0 ],options[1 ],options[2 ],options[3 ],options[4 ],options[5 ]),
                    StringToBorder(options[6], options[7], options[8], options[9], options[10], options[11]),
                    StringToBorder(options[12], options[13], options[14], options[15], options[16], options[17]),
                    StringToBorder(options[18], options[19], options[20], options[21], options[22], options[23]));

                return result;
            }

            throw new FormatException("Value is not of the recognized TableCellBorders formats");
        }

        /// <summary>
        /// Always writes the six-field form, so ConvertTo produces either 6 or 24 tokens, both of
        /// which ConvertFrom accepts. Thickness uses the invariant culture; the culture argument is
        /// not used.
        /// </summary>
        static string BorderToString(Border border)
        {
            return border.Thickness.ToString(CultureInfo.InvariantCulture) + "," + border.Style + "," + TableCellBordersConverter.ColorToString(border.Color) + "," +
                border.ThemeColor.ToString() + "," + border.ThemeColorShade + "," + border.ThemeColorTint;
        }

        /// <summary>
        /// Converts given value object to the specified type, using the specified context and culture information.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="culture">The culture.</param>
        /// <param name="value">The value to convert.</param>
        /// <param name="destinationType">The destination type to convert to.</param>
        public override object ConvertTo(ITypeDescriptorContext context, 
            CultureInfo culture, 
            object value, 
            Type destinationType)
        {
            TableCellBorders borders = (TableCellBorders)value;
            // A non-null All is written as a single border. Otherwise the four sides are written
            // separated by ';'. destinationType is not checked, and a string is always returned.
            Border border = borders.All;
            if (border != null)
            {
                return BorderToString(border);
            }

            return BorderToString(borders.Left) + ";" + BorderToString(borders.Top) + ";" + BorderToString(borders.Right) + ";" + BorderToString(borders.Bottom);
        }
    }
}
