/*
 * Converts a Padding to and from the text form "Left,Top,Right,Bottom", such as "5,10,5,10". Only
 * string is accepted as the source or target type.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace Telerik.WinForms.Documents.Layout
{
    public class PaddingConverter : TypeConverter
    { 
        public override bool CanConvertFrom(ITypeDescriptorContext typeDescriptorContext, Type sourceType)
        {
            return sourceType == typeof(string);
        }

        public override bool CanConvertTo(ITypeDescriptorContext typeDescriptorContext, Type destinationType)
        {
            return destinationType == typeof(string);
        }

        public override object ConvertFrom(ITypeDescriptorContext typeDescriptorContext, CultureInfo cultureInfo, object source)
        {
            // Parts are read by position in Left, Top, Right, Bottom order and each is parsed with
            // Convert.ToInt32. Fewer than four comma-separated parts makes the indexer throw, and
            // any extra parts are ignored.
            string valueString = (string)source;
            string[] split = valueString.Split(new [] { ','});

            Padding padding = new Padding();

            padding.Left = Convert.ToInt32(split[0]);
            padding.Top = Convert.ToInt32(split[1]);
            padding.Right = Convert.ToInt32(split[2]);
            padding.Bottom = Convert.ToInt32(split[3]);

            return padding;
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            Padding padding = (Padding)value;

            // Writes the sides in the same order ConvertFrom reads them, so the output parses back
            // to an equal Padding.
            string returnValue = string.Format("{0},{1},{2},{3}", padding.Left, padding.Top, padding.Right, padding.Bottom);

            return returnValue;
        }
    }
}
