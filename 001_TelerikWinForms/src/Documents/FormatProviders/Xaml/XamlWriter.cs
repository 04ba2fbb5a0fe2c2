/*
 * Serializes document objects to an indented XAML string through an XmlWriter backed by a
 * StringBuilder. A caller opens with StartDocument, writes elements, namespace declarations,
 * attributes and text in XML order, and closes with EndDocument, which returns the text and drops
 * the writer, so every other writing call must come between the two. Attribute values come from
 * reflection: WriteProperties reads each property marked with XamlSerializableAttribute, skips
 * defaults and style-driven values, turns the value into text through a cached TypeConverter or a
 * built-in one, and escapes it for XML and for XAML markup extensions. Element prefixes come from
 * a table keyed by NamespaceInfo, which WriteNamespacePrefixes also emits as xmlns declarations.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Globalization;
using System.Reflection;
using System.Xml;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Themes;
using System.ComponentModel;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Utils;
namespace Telerik.WinForms.Documents.FormatProviders.Xaml
{
    class XamlWriter
    {
        internal static string VersionAttribute = "version";
        /// <summary>
        /// Maps each namespace to its XML prefix. The constructor fills it with five fixed entries,
        /// WriteNamespacePrefixes extends it with custom prefixes, and it is kept for the lifetime
        /// of this writer.
        /// </summary>
        private Dictionary<NamespaceInfo, string> prefixes = new Dictionary<NamespaceInfo, string>();
        private StringBuilder stringBuilder;
        private XmlWriter xmlWriter;
        private Dictionary<Type, DefaultValueBag> defaultValuesByType;
        public XamlWriter()
        {
            this.prefixes[new NamespaceInfo(typeof(RadDocument))] = "t";
            this.prefixes[new NamespaceInfo(typeof(StyleDefinition))] = "s";
            this.prefixes[new NamespaceInfo(typeof(RevisionInfo))] = "r";
            this.prefixes[new NamespaceInfo(typeof(Note))] = "n";
            this.prefixes[new NamespaceInfo(typeof(Theme))] = "th";
        }
        internal IDictionary<NamespaceInfo, string> Prefixes
        {
            get
            {
                return this.prefixes;
            }
        }
        public void StartDocument()
        {
            // A fresh buffer is made for each document; EndDocument hands out its text and sets it
            // to null.
            this.stringBuilder = new StringBuilder();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.CheckCharacters = true;
            settings.ConformanceLevel = ConformanceLevel.Document;
            settings.Encoding = Encoding.Unicode;
            settings.Indent = true;
            // Redundant xmlns declarations repeated on nested elements are dropped, so declaring
            // every prefix once on the root is enough.
            settings.NamespaceHandling = NamespaceHandling.OmitDuplicates;
            // Line breaks inside written text are emitted as given; only the indentation between
            // elements uses CRLF.
            settings.NewLineHandling = NewLineHandling.None;
            settings.NewLineChars = "\r\n";
            settings.NewLineOnAttributes = false;
            // No XML declaration is written, so the result begins directly with the root element.
            settings.OmitXmlDeclaration = true;
            this.xmlWriter = XmlWriter.Create(this.stringBuilder, settings);
            this.xmlWriter.WriteStartDocument();
            this.defaultValuesByType = new Dictionary<Type, DefaultValueBag>();
        }
        public void EndDocument(out string resultXaml)
        {
            // Closing writes any pending output and open end tags into the StringBuilder before it
            // is read; reading first could miss text. Afterwards both fields are null, so any
            // further call except StartDocument throws.
            this.xmlWriter.Close();
            resultXaml = this.stringBuilder.ToString();
            this.stringBuilder = null;
            this.xmlWriter = null;
        }
        public void StartElement(object obj)
        {
            // The element is named after the runtime type, not the declared one. Its prefix and
            // namespace come from that type's NamespaceInfo, and a type with no registered prefix
            // falls back to t.
            Type type = obj.GetType();
            string localName = type.Name;
            string prefix = this.GetXamlNamespacePrefix(type);
            string namespaceUri = this.GetXamlNamespace(type);
            this.xmlWriter.WriteStartElement(prefix, localName, namespaceUri);
        }
        public void StartElementForCompositeProperty(object obj, PropertyInfo property)
        {
            Type type = obj.GetType();
            string localName = type.Name;
            string prefix = this.GetXamlNamespacePrefix(type);
            string namespaceUri = this.GetXamlNamespace(type);
            // Uses property element syntax: a RadDocument object and a property named Sections
            // give the element t:RadDocument.Sections, with the prefix and namespace of the owning
            // object's type.
            this.xmlWriter.WriteStartElement(prefix, localName + "." + property.Name, namespaceUri);
        }
        public void EndElement()
        {
            this.xmlWriter.WriteEndElement();
        }
        public void WriteAttribute(string property, string value)
        {
            // The value is escaped by Escape and then written raw, which bypasses the XmlWriter's
            // own escaping, so callers must pass unescaped text or it gets escaped twice;
            // GetValueAsEscapedString only adds the XAML {} prefix.
            this.xmlWriter.WriteStartAttribute(property);
            value = Escape(value);
            this.xmlWriter.WriteRaw(value);
            this.xmlWriter.WriteEndAttribute();
        }
        public void WriteAttribute(string prefix, string localName, string value)
        {
            // With the prefix xmlns and a null namespace, this writes a namespace declaration such
            // as xmlns:t.
            this.xmlWriter.WriteStartAttribute(prefix, localName, null);
            value = Escape(value);
            this.xmlWriter.WriteRaw(value);
            this.xmlWriter.WriteEndAttribute();
        }
        public void WriteString(string content)
        {
            // Unlike WriteAttribute, this goes through the XmlWriter's own escaping, so element
            // text needs no prior Escape.
            this.xmlWriter.WriteString(content);
        }
        public void WriteRaw(string content)
        {
            // Writes content without any escaping; the caller must supply well-formed XML.
            this.xmlWriter.WriteRaw(content);
        }
        static string Escape(string value)
        {
            // SecurityElement.Escape replaces <, >, &, quote and apostrophe with entities. A tab
            // becomes a character reference because an XML parser turns literal tabs in attribute
            // values into spaces: a<TAB>b becomes a&#x9;b.
            value = System.Security.SecurityElement.Escape(value);
            value = value.Replace("\t", "&#x9;");
            return value;
        }
        static string GetValueAsString(Type objectType, object value)
        {
            string valueAsString = null;
            TypeConverter typeConverter;
            // A cached or built-in converter takes priority, and types without one fall back to
            // Convert.ToString. Both use the invariant culture, so output does not depend on the
            // machine's locale.
            if (TryGetTypeConverter(objectType, out typeConverter))
            {
                valueAsString = (string)typeConverter.ConvertTo(null, CultureInfo.InvariantCulture, value, typeof(string));
            }
            else
            {
                valueAsString = Convert.ToString(value, CultureInfo.InvariantCulture);
            }
            return valueAsString;
        }
        static string GetValueAsEscapedString(Type objectType,object value)
        {
            string valueAsString = GetValueAsString(objectType, value);
            valueAsString = EscapeXamlAttributeValue(valueAsString);
            return valueAsString;
        }
        static string EscapeXamlAttributeValue(string valueAsString)
        {
            // In XAML a value opening with { is read as a markup extension; the {} prefix marks it
            // as literal text, so {Red} becomes {}{Red}. Null and empty values pass through
            // unchanged.
            if (!string.IsNullOrEmpty(valueAsString) && valueAsString.StartsWith("{"))
            {
                valueAsString = "{}" + valueAsString;
            }
            return valueAsString;
        }
        public void WriteObject(object obj)
        {
            Type objectType = obj.GetType();
            // Only types with a converter are accepted, so element text uses the same conversion
            // as attribute values.
            if (!HasTypeConverter(objectType))
            {
                throw new InvalidOperationException("This method works only with objects that have type converters.");
            }
            string value = GetValueAsString(objectType, obj);
            this.WriteString(value);
        }
        public void WriteProperties(object obj, Func<PropertyInfo, bool> filter = null)
        {
            Type objectType = obj.GetType();

            PropertyInfo contentProperty = ReflectionCache.ContentPropertyByType[objectType];
            PropertyInfo[] properties = ReflectionCache.PropertiesByType[objectType];

            XamlSerializableAttribute xamlSerializationAttribute;
            for (int i = 0; i < properties.Length; i++)
            {
                PropertyInfo property = properties[i];
                // The optional filter runs first, so it can exclude a property before its getter
                // is invoked.
                if (filter != null && !filter(property))
                {
                    continue;
                }

                // The content property is left out here; it is exposed separately through
                // TryGetContentPropertyValue.
                if (property == contentProperty)
                {
                    continue;
                }
                // Only properties carrying XamlSerializableAttribute are written; all others are
                // ignored whatever their value.
                if (!TryGetXamlSerializableAttribute(property, out xamlSerializationAttribute))
                {
                    continue;
                }
                object value = property.GetValue(obj, null);
                if (!ShouldSerialize(property, xamlSerializationAttribute, value))
                {
                    continue;
                }

                // Conversion happens before the style check, so the converter runs even for values
                // that end up not written.
                string valueAsString = GetValueAsEscapedString(property.PropertyType, value);

                // For document elements, a property with no style property is always written. A
                // property backed by a style property is written only when its value source is
                // Local and it has a local value, so a value coming from a style (ValueSource not
                // Local) is left out.
                if (obj is DocumentElement)
                {
                    bool skipPropertySerialization = true;
                    DocumentElement documentElement = (DocumentElement)obj;
                    StylePropertyBase styleProperty = documentElement.GetStyleProperty(property.Name);
                    if(styleProperty != null)
                    {
                        if (styleProperty.ValueSource != RadValueSource.Local || !styleProperty.HasLocalValue())
                        {
                            skipPropertySerialization = false;
                        }
                    }

                    if (skipPropertySerialization)
                    {
                        this.WriteAttribute(property.Name, valueAsString);
                    }
                }
                else if (obj is DocumentElementPropertiesBase)
                {
                    // For property bags only the value source is checked, so a Local source is
                    // written even without HasLocalValue.
                    bool skipPropertySerialization = true;
                    DocumentElementPropertiesBase documentElement = obj as DocumentElementPropertiesBase;
                    StylePropertyBase styleProperty = documentElement.GetStyleProperty(property.Name);
                    if (styleProperty != null)
                    {
                        if (styleProperty.ValueSource != RadValueSource.Local)
                        {
                            skipPropertySerialization = false;
                        }
                    }

                    if (skipPropertySerialization)
                    {
                        this.WriteAttribute(property.Name, valueAsString);
                    }
                }
                else
                {
                    // Objects of any other type write every property that passed the checks above.
                    this.WriteAttribute(property.Name, valueAsString); 
                }
            }
        }
        /// <summary>
        /// Returns false only when the type has no content property. A content property whose value
        /// is null still returns true, with a null value.
        /// </summary>
        public bool TryGetContentPropertyValue(Object obj, out object contentPropertyValue)
        {
            Type objectType = obj.GetType();
            PropertyInfo contentProperty = ReflectionCache.ContentPropertyByType[objectType];
            if (contentProperty == null)
            {
                contentPropertyValue = null;
                return false;
            }
            contentPropertyValue = contentProperty.GetValue(obj, null);
            return true;
        }
        static bool TryGetXamlSerializableAttribute(PropertyInfo property, out XamlSerializableAttribute xamlSerializationAttribute)
        {
            // The first XamlSerializableAttribute in the cached attribute list wins; later ones on
            // the same property are ignored.
            object[] customAttributes = ReflectionCache.CustomAttributesByMemberInfo[property];
            for (int i = 0; i < customAttributes.Length; i++)
            {
                xamlSerializationAttribute = customAttributes[i] as XamlSerializableAttribute;
                if (xamlSerializationAttribute != null)
                {
                    return true;
                }
            }
            xamlSerializationAttribute = null;
            return false;
        }
        static bool ShouldSerialize(PropertyInfo property, XamlSerializableAttribute xamlSerializationAttribute, object value)
        {
            // A value that implements ISupportShouldSerialize decides for itself first. After
            // that, null is never written, and a declared default suppresses equal values. Equals
            // on boxed values also compares type, so the default must be given in the property's
            // own type: an int 0 does not equal a double 0.0.
            if (value is ISupportShouldSerialize)
            {
                return ((ISupportShouldSerialize)value).ShouldSerialize();
            }
            if (value == null)
            {
                return false;
            }
            if (xamlSerializationAttribute.DefaultValue != null)
            {
                return !value.Equals(xamlSerializationAttribute.DefaultValue);
            }
            return true;
        }
        protected static readonly TypeConverter BuiltIn = new BuiltInTypeConverter();
        /// <summary>
        /// Shared by all writers, this maps each type to the converter chosen for it. Types with no
        /// usable converter are not stored, so for them the attribute lookup repeats on every call.
        /// </summary>
        static readonly Dictionary<Type, TypeConverter> TypeConverterCache = new Dictionary<Type, TypeConverter>();
        static bool TryGetTypeConverter(Type type, out TypeConverter typeConverter)
        {
            if (TypeConverterCache.TryGetValue(type, out typeConverter))
            {
                return true;
            }

            // Only a TypeConverterAttribute declared directly on the type is read, not one
            // inherited from a base type.
            var customTypeConverterAttributes = type.GetCustomAttributes(typeof(TypeConverterAttribute), false).Cast<TypeConverterAttribute>();
            if (customTypeConverterAttributes.Count() > 0)
            {
                try
                {
                    // The converter is created from its type name through a parameterless
                    // constructor. Any failure to resolve or construct it is swallowed, and a
                    // converter that cannot produce strings is not cached, so both cases fall
                    // through to the built-in check.
                    typeConverter = Activator.CreateInstance(Type.GetType(customTypeConverterAttributes.First().ConverterTypeName)) as TypeConverter;
                    if (typeConverter != null && typeConverter.CanConvertTo(typeof(string)))
                    {
                        TypeConverterCache[type] = typeConverter;
                    }
                }
                catch
                {
                }
            }

            // Built-in support is checked after the attribute and overwrites its result, so enums
            // and the listed primitive types always get the built-in converter, even when the type
            // declares its own.
            if (BuiltInTypeConverter.IsSupportedType(type))
            {
                TypeConverterCache[type] = BuiltIn;
            }

            // The answer is read from the cache, whichever branch filled it.
            return TypeConverterCache.TryGetValue(type, out typeConverter);
        }
        /// <summary>
        /// Fallback converter for the listed primitive types and for every enum; it only converts
        /// to string.
        /// </summary>
        private class BuiltInTypeConverter : TypeConverter
        {
            private static readonly Type SIZE_TYPE = typeof(Size);
            private static readonly Type DATETIME_TYPE = typeof(DateTime);
            private static readonly Type[] SupportedTypes = new Type[]
            {
                typeof(int), 
                typeof(double), 
                typeof(bool), 
                typeof(string),
                typeof(Uri),
                typeof(Size),
                typeof(DateTime)
            };
            public static bool IsSupportedType(Type t)
            {
                return t.IsEnum || SupportedTypes.Contains(t);
            }
            public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
            {
                return destinationType == typeof(string);
            }
            public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            {
                // A Size is written as width,height: 10.5 by 20 in the invariant culture gives
                // 10.5,20. A DateTime uses the fixed UniversalDateTimeConverter.DATETIME_FORMAT
                // and ignores culture. Other listed types and enums use culture-formatted text,
                // and a value of any other type is returned unconverted.
                Type valueType = value.GetType();
                if (SupportedTypes.Contains(valueType))
                {
                    if (valueType == SIZE_TYPE)
                    {
                        Size size = (Size)value;
                        return string.Format(culture, "{0},{1}", size.Width, size.Height);
                    }
                    if (valueType == DATETIME_TYPE)
                    {
                        DateTime dt = (DateTime)value;
                        return dt.ToString(UniversalDateTimeConverter.DATETIME_FORMAT);
                    }
                    return string.Format(culture, "{0}", value);
                }
                if (valueType.IsEnum)
                {
                    string valueAsString = string.Format(culture, "{0}", value);
                    valueAsString.Replace("|", ",");
                    return valueAsString;
                }
                return value;
            }
        }
        public static bool HasTypeConverter(Type type)
        {
            TypeConverter dummy;
            return TryGetTypeConverter(type, out dummy);
        }
        string GetXamlNamespacePrefix(Type type)
        {
            string prefix;
            // A namespace with no entry gets the default t prefix, the same one used for
            // RadDocument's namespace.
            if (this.prefixes.TryGetValue(new NamespaceInfo(type), out prefix))
            {
                return prefix;
            }
            return "t";
        }
        string GetXamlNamespace(Type type)
        {
            string ns = new NamespaceInfo(type).XamlNamespaceName;
            return ns;
        }
        public void WriteNamespacePrefixes(RadDocument documentElement)
        {
            // Each annotation marker namespace not yet in the table gets the next customN prefix.
            // Two unknown marker namespaces become custom1 and custom2, while a marker from an
            // already registered namespace adds nothing.
            int prefixCounter = 1;
            if (documentElement != null)
            {
                foreach (AnnotationMarkerBase marker in documentElement.GetAnnotationMarkersOfType<AnnotationMarkerBase>())
                {
                    NamespaceInfo info = new NamespaceInfo(marker);
                    if (!this.prefixes.ContainsKey(info))
                    {
                        this.prefixes[info] = string.Format("custom{0}", prefixCounter);
                        prefixCounter++;
                    }
                }
            }
            // Every prefix in the table, fixed or custom, is declared as an xmlns attribute on the
            // element currently open. This must therefore run after the root StartElement and
            // before any of its content.
            foreach (KeyValuePair<NamespaceInfo, string> prefixNsPair in this.prefixes)
            {
                this.WriteAttribute("xmlns", prefixNsPair.Value, prefixNsPair.Key.XamlNamespaceName);
            }
        }
    }
}
