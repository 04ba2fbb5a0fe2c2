/*
 * Converts SizeF to and from "width,height" text, parsing and formatting each number with the
 * supplied culture. For example, with the invariant culture "12.5,40" gives Width 12.5 and Height
 * 40, and ConvertTo turns that size back into "12.5,40".
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;

namespace Telerik.WinForms.Documents.Model
{
	public class SizeFConverter : TypeConverter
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
			var sourceString = (string)source;
			// Parts beyond the second are ignored. Text without a comma throws
			// IndexOutOfRangeException when reading parts[1].
			var parts = sourceString.Split(',');

			var size = new SizeF();
			size.Width = Convert.ToSingle(parts[0], cultureInfo);
			size.Height = Convert.ToSingle(parts[1], cultureInfo);

			return size;
		}

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			SizeF sizeF = (SizeF)value;
			var text = string.Format(culture, "{0},{1}", sizeF.Width, sizeF.Height);

			return text;
		}
	}
}
