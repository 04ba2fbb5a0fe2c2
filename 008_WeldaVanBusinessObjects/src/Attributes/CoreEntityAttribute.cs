/*
 * Marker with no data, allowed once per class; EntityConfiguration.IsCore reports whether it is
 * present.
 */
using System;

namespace WeldaVan.BusinessObjects.Attributes
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public class CoreEntityAttribute : Attribute
    {
        public CoreEntityAttribute()
        {

        }
    }
}
