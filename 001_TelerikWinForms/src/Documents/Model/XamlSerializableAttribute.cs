using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Marks properties (and classes whose instances are written as one composite value) for markup serialization.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Class)]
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
