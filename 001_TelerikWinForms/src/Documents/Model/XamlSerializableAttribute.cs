using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Only properties may carry this attribute; it marks them for markup serialization.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class XamlSerializableAttribute : Attribute
    {
        public XamlSerializableAttribute()
        {
        }

        /// <summary>
        /// Stores the value the property has when it is not set; the parameterless constructor
        /// leaves DefaultValue null.
        /// </summary>
        public XamlSerializableAttribute(object defaultValue)
        {
            this.DefaultValue = defaultValue;
        }

        public object DefaultValue
        {
            get;
            private set;
        }
    }
}
