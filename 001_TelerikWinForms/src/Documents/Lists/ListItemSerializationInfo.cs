/*
 * Converts list item serialization data to and from a comma-separated string that holds the list
 * ID, the list type, the symbol font size and an optional symbol character.
 */
using System;
using System.ComponentModel;

namespace Telerik.WinForms.Documents.Lists
{
	public class ListItemSerializationInfoConverter: TypeConverter
	{
		public override bool CanConvertFrom(ITypeDescriptorContext typeDescriptorContext, Type sourceType)
		{
			return sourceType == typeof(string);
		}

		public override bool CanConvertTo(ITypeDescriptorContext typeDescriptorContext, Type destinationType)
		{
			return destinationType == typeof(string);
		}

		/// <summary>
		/// Parts are read by position. The type name is matched ignoring case, and only the font
		/// size is parsed with the given culture. A fourth part is read as the symbol only when
		/// exactly four parts are present.
		/// </summary>
		public override object ConvertFrom(ITypeDescriptorContext typeDescriptorContext, System.Globalization.CultureInfo cultureInfo, object source)
		{
			string str = (string)source;
			string[] parts = str.Split(',');

			ListItemSerializationInfo info = new ListItemSerializationInfo();
			info.ListID = Convert.ToInt32(parts[0]);
			info.ListType = (ListType)Enum.Parse(typeof(ListType), parts[1], true);
			info.SymbolFontSize = Convert.ToDouble(parts[2], cultureInfo);
			if (parts.Length == 4)
				info.ListSymbol = Convert.ToChar(parts[3]);

			return info;
		}

		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
		{
			ListItemSerializationInfo info = (ListItemSerializationInfo)value;
			string result = string.Format(culture, "{0},{1},{2}", info.ListID, info.ListType, info.SymbolFontSize);
			// The symbol is written only when set, so ID 3, font size 12 and no symbol give three
			// parts, which parse back with ListSymbol left at '\0'.
			if (info.ListSymbol != '\0')
                result = result + "," + info.ListSymbol;
			return result;
		}
	}

	
	[TypeConverter(typeof(ListItemSerializationInfoConverter))]
	public class ListItemSerializationInfo
	{
		public int ListID
		{
			get;
			set;
		}

        public ListType ListType
		{
			get;
			set;
		}

		public char ListSymbol
		{
			get;
			set;
		}

		public double SymbolFontSize
		{
			get;
			set;
		}		
	}
}
