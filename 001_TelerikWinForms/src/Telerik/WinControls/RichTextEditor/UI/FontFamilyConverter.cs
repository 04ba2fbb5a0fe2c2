/*
 * Lets designers and the property grid edit a FontFamily as its family name, converting only to
 * and from strings. Any other type is passed to the base TypeConverter.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Converts a family name to a FontFamily and back (for the property grid and designers).
    /// </summary>
    public class FontFamilyConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return destinationType == typeof(string) || base.CanConvertTo(context, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string name = value as string;
            if (name != null)
            {
                name = name.Trim();
                // Surrounding spaces are trimmed, and empty or blank text gives null instead of a
                // family: " Arial " gives the Arial family and "  " gives null.
                return name.Length == 0 ? null : new FontFamily(name);
            }

            // Non-string input is left to TypeConverter, which throws NotSupportedException for
            // types it cannot convert.
            return base.ConvertFrom(context, culture, value);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string))
            {
                FontFamily family = value as FontFamily;
                // Null or any non-FontFamily value gives an empty string; otherwise the result is
                // the family's Source name.
                return family != null ? family.Source : string.Empty;
            }

            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
