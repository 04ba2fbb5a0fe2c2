using System;

namespace Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders
{
    /// <summary>
    /// Converter for underline type converters
    /// </summary>
    public class DecorationUIConverter : System.ComponentModel.TypeConverter
    {
        /// <summary>
        /// Determines whether this instance [can convert from] the specified source type.
        /// </summary>
        /// <param name="typeDescriptorContext">The type descriptor context.</param>
        /// <param name="sourceType">Type of the source.</param>
        /// <returns>
        /// 	<c>true</c> if this instance can convert from the specified source type; otherwise, <c>false</c>.
        /// </returns>
        public override bool CanConvertFrom(System.ComponentModel.ITypeDescriptorContext typeDescriptorContext, Type sourceType)
        {
            return sourceType == typeof(string);
        }

        /// <summary>
        /// Determines whether this instance [can convert to] the specified destination type.
        /// </summary>
        /// <param name="typeDescriptorContext">The type descriptor context.</param>
        /// <param name="destinationType">Type of the destination.</param>
        /// <returns>
        /// 	<c>true</c> if this instance [can convert to] the specified destination type; otherwise, <c>false</c>.
        /// </returns>
        public override bool CanConvertTo(System.ComponentModel.ITypeDescriptorContext typeDescriptorContext, Type destinationType)
        {
            return destinationType == typeof(string);
        }

        /// <summary>
        /// Converts from string to IUnderlineUIDecorationProvider
        /// </summary>
        /// <param name="typeDescriptorContext">The type descriptor context.</param>
        /// <param name="cultureInfo">The culture info.</param>
        /// <param name="source">The source.</param>
        /// <returns>Underline provider for the current source(underline type).</returns>
        public override object ConvertFrom(System.ComponentModel.ITypeDescriptorContext typeDescriptorContext, System.Globalization.CultureInfo cultureInfo, object source)
        {
            if (source == null)
            {
                throw new System.ArgumentException("Source cannot be null");
            }

            string sourceString = source as string;
            if (sourceString == null)
            {
                throw new System.ArgumentException("Source must be string");
            }

            Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders.IUnderlineUIDecorationProvider result = null;
            UnderlineTypes.RegisteredUnderlineTypes.TryGetValue(sourceString, out result);
            return result;
        }

        /// <summary>
        /// Converts to underline name.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="culture">The culture.</param>
        /// <param name="value">The value.</param>
        /// <param name="destinationType">Type of the destination.</param>
        /// <returns>underline name(string) for the underline provider</returns>
        public override object ConvertTo(System.ComponentModel.ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
        {
            // Matching is by reference, so only the shared instances in the registry map back to a
            // name. An equal but separate instance gives null.
            if (!(value is IUnderlineUIDecorationProvider))
            {
                throw new ArgumentException("Value must be IDecorationUIProvider");
            }

            string destination = null;
            // ImeLine and DottedLine have equal patterns but are separate instances, so each maps
            // to its own key.
            foreach (string propertyName in UnderlineTypes.RegisteredUnderlineTypes.Keys)
            {
                if (UnderlineTypes.RegisteredUnderlineTypes[propertyName] == value)
                {
                    destination = propertyName;
                    break;
                }
            }

            return destination;
        }
    }
}
