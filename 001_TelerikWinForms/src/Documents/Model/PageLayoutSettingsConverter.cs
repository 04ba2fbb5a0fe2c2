/*
 * Converts PageLayoutSettings to and from the text "Width,Height", parsing and formatting both
 * numbers as float with the supplied culture. Only string is supported as the source or target
 * type.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace Telerik.WinForms.Documents.Model
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("This class is obsolete. Please use RadDocument.SectionDefaultPageSize property instead.")]
    public class PageLayoutSettingsConverter: TypeConverter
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
            string valueString = (string)source;
            // The first two comma-separated parts are read as Width and Height. With fewer than
            // two parts the indexer throws, and any extra parts are ignored.
            string[] split = valueString.Split(new char[] { ',' });

            PageLayoutSettings pageLayoutSettings = new PageLayoutSettings();

            pageLayoutSettings.Width = Convert.ToSingle(split[0], cultureInfo);
            pageLayoutSettings.Height = Convert.ToSingle(split[1], cultureInfo);

            return pageLayoutSettings;
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            PageLayoutSettings thickness = (PageLayoutSettings)value;

            // Writes Width and then Height, in the order that ConvertFrom reads them back.
            string returnValue = string.Format(culture, "{0},{1}", thickness.Width, thickness.Height);

            return returnValue;
        }
    }
}
