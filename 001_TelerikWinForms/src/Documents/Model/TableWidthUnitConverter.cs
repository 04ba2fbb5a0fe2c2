using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents a Class that converts TableWidthUnit to a value that can be stored in Design-time code.
    /// </summary>
    public class TableWidthUnitConverter : TypeConverter
    {
        /// <summary>
        /// Returns whether this converter can convert an object of the given type to the type of this converter.
        /// </summary>
        /// <param name="context">A <see cref="ITypeDescriptorContext" /> that provides a format context. </param>
        /// <param name="sourceType">A <see cref="Type" /> that represents the type you wish to convert from. </param>
        /// <returns>
        /// true if this object can perform the conversion; otherwise, false.
        /// </returns>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string);
        }

        /// <summary>
        /// Returns whether this converter can convert the object to the specified type, using the specified context.
        /// </summary>
        /// <param name="context">A <see cref="ITypeDescriptorContext" /> that provides a format context.</param>
        /// <param name="destinationType">A <see cref="Type" /> that represents the type you wish to convert to.</param>
        /// <returns>
        /// true if this converter can perform the conversion; otherwise, false.
        /// </returns>
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return destinationType == typeof(string);
        }

        /// <summary>
        /// Converts the given object to the type of this converter, using the specified context and culture information.
        /// </summary>
        /// <param name="context">A <see cref="ITypeDescriptorContext" /> that provides a format context.</param>
        /// <param name="culture">The <see cref="CultureInfo" /> to use as the current culture.</param>
        /// <param name="value">The object to convert.</param>
        /// <returns>
        /// An <see cref="Object" /> that represents the converted value.
        /// </returns>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string text = (string)value;
            // Strings look like "Auto", "" for null, or "Type,value" with an invariant-culture
            // number, for example "Percent,50".
            string[] components = text.Split(',');

            if (components.Length == 1)
            {
                // An empty string stands for null, matching what ConvertTo writes.
                if (components[0] == "")//representation of null
                {
                    return null;
                }
                else if (components[0] != "Auto")
                {
                    throw new ArgumentException("TableWidthUnit with one component must be Auto.");
                }

                return new TableWidthUnit(TableWidthUnitType.Auto);
            }
            else if (components.Length == 2)
            {
                TableWidthUnitType type;
                if (!TelerikUtils.EnumTryParse<TableWidthUnitType>(components[0], out type))
                {
                    throw new ArgumentException("Unrecognized TableWidthUnitType");
                }

                float value2;
                // The invariant culture is used so that the comma can serve only as the separator
                // and never as a decimal mark.
                if (!float.TryParse(components[1], NumberStyles.Float, CultureInfo.InvariantCulture, out value2))
                {
                    throw new ArgumentException("Unrecognized Value");
                }

                return new TableWidthUnit(type, value2);
            }
            else
            {
                throw new ArgumentException("TableWidthUnit must have one or two components.");
            }
        }

        /// <summary>
        /// Converts the given value object to the specified type, using the specified context and culture information. 
        /// </summary>
        /// <param name="context">A <see cref="ITypeDescriptorContext" /> that provides a format context.</param>
        /// <param name="culture">A <see cref="CultureInfo" />. If null is passed, the current culture is assumed.</param>
        /// <param name="value">The <see cref="Object" /> to convert.</param>
        /// <param name="destinationType">The <see cref="Type" /> to convert the value parameter to.</param>
        /// <returns>
        /// An <see cref="Object" /> that represents the converted value.
        /// </returns>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (value == null)
            {
                return "";//representation of null
            }

            TableWidthUnit unit = (TableWidthUnit)value;

            if (unit.Type == TableWidthUnitType.Auto)
            {
                // Auto is written without a value, since its value is NaN.
                return unit.Type.ToString();
            }

            // The invariant culture keeps the decimal point from clashing with the comma
            // separator, for example "Fixed,12.5".
            return unit.Type + "," + unit.Value.ToString(CultureInfo.InvariantCulture);

        }
    }
}
