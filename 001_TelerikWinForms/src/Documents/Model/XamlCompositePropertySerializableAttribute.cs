/*
 * Marker attribute with no data, allowed once per property; TableRow puts it on
 * ElementRevisionInfo.
 */
using System;

namespace Telerik.WinForms.Documents.Model
{
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = false)]
    public class XamlCompositePropertySerializableAttribute : Attribute
    {
        public XamlCompositePropertySerializableAttribute()
        {
        }
    }
}
