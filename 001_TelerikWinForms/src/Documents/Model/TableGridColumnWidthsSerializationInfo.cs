using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Utils;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Contains the widths of the grid columns in a table.
    /// </summary>
    [TypeConverter(typeof(TableGridColumnWidthsSerializationInfoConverter))]
    public class TableGridColumnWidthsSerializationInfo : ReadOnlyCollection<TableWidthUnit>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TableGridColumnWidthsSerializationInfo"/> class.
        /// </summary>
        /// <param name="gridColumnWidths">The grid column widths.</param>
        public TableGridColumnWidthsSerializationInfo(IList<TableWidthUnit> gridColumnWidths)
            : base(gridColumnWidths)
        {
        }
    }

    /// <summary>
    /// Converts <see cref="TableGridColumnWidthsSerializationInfo"/> instances to other representations.
    /// </summary>
    public class TableGridColumnWidthsSerializationInfoConverter : TypeConverter
    {
        /// <summary>
        /// Returns whether this converter can convert an object of the given type to the type of this converter, using the specified context.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="sourceType">The source type.</param>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            if (sourceType == typeof(string))
            {
                return true;
            }

            return base.CanConvertFrom(context, sourceType);
        }

        /// <summary>
        /// Returns whether this converter can convert the instance to the specified type.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="destinationType">The destination type.</param>
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            if (destinationType == typeof(string))
            {
                return true;
            }

            return base.CanConvertTo(context, destinationType);
        }

        /// <summary>
        /// Converts given value to the type of this converter.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="culture">The culture.</param>
        /// <param name="value">The value to convert.</param>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            // Splits on ';', the same separator ConvertTo joins with. A trailing ';' or an empty
            // string produces an empty item, which is still passed to TableWidthUnitConverter.
            if (value is string)
            {
                TableWidthUnitConverter converter = new TableWidthUnitConverter();
                List<TableWidthUnit> container = new List<TableWidthUnit>();
                string str = (string)value;
                foreach (string item in str.Split(';'))
                {
                    // ConvertFromString uses the current culture, not the culture argument.
                    TableWidthUnit widthUnit = (TableWidthUnit)converter.ConvertFromString(item);
                    container.Add(widthUnit);
                }
                // ReadOnlyCollection wraps the list without copying it. container is not kept
                // elsewhere, so the result does not change.
                return new TableGridColumnWidthsSerializationInfo(container);
            }

            return base.ConvertFrom(context, culture, value);
        }

        /// <summary>
        /// Converts given value object to the specified type, using the specified context and culture information.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="culture">The culture.</param>
        /// <param name="value">The value to convert.</param>
        /// <param name="destinationType">The destination type to convert to.</param>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string))
            {
                TableWidthUnitConverter converter = new TableWidthUnitConverter();
                TableGridColumnWidthsSerializationInfo serializationInfo = (TableGridColumnWidthsSerializationInfo)value;
                // The predicate selects null widths for TelerikHelper.TrimEnd. Each remaining
                // width is written by TableWidthUnitConverter, so three widths become "a;b;c". The
                // round trip holds only while no converted width contains ';'.
                string[] array = TelerikHelper.TrimEnd(serializationInfo, w => w == null).Select(w => converter.ConvertToString(w)).ToArray();
                return string.Join(";", array);
            }

            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
