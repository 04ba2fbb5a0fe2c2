/*
 * Raised by Entity.Set before assignment; a handler may set Cancel to keep the old value, or
 * replace NewValue, which Set then casts back to the property type.
 */
using System;

namespace WeldaVan.BusinessObjects.Data
{
    public class PropertyChangingEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
        public object CurrentValue { get; private set; }
        public object NewValue { get; set; }
        public string PropertyName { get; private set; }

        public PropertyChangingEventArgs(string propertyName, object currentValue, object newValue)
        {
            PropertyName = propertyName;
            CurrentValue = currentValue;
            NewValue = newValue;
        }
    }
}
