/*
 * Carries the property name and the value it now holds, raised by Entity.Set after the field is
 * assigned.
 */
using System;

namespace WeldaVan.BusinessObjects.Data
{
    public class PropertyChangedEventArgs : EventArgs
    {
        public object Value { get; private set; }
        public string PropertyName { get; private set; }

        public PropertyChangedEventArgs(string propertyName, object value)
        {
            PropertyName = propertyName;
            Value = value;
        }
    }
}
