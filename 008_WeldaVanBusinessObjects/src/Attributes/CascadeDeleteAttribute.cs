using System;

namespace WeldaVan.BusinessObjects.Attributes
{
    /// <remarks>
    /// This is a deprecated class.
    /// Can't remove it as it may interfere with downstream code that uses this.
    /// </remarks>
    public class CascadeDeleteAttribute : Attribute
    {
        /// <summary>
        /// Takes no arguments and carries no data. Its presence is all that is recorded.
        /// </summary>
        public CascadeDeleteAttribute()
        {
            
        }
    }
}
