/*
 * Marker with no data for methods and properties, allowed once per member and inherited.
 */
using System;

namespace WeldaVan.BusinessObjects.Attributes
{
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property, AllowMultiple = false, Inherited = true)]
    public class ExportAttribute : Attribute
    {
        public ExportAttribute()
        {
            
        }
    }
}
