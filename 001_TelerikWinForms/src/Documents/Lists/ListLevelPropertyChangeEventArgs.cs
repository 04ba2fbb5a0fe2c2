/*
 * Carries the name, previous value and new value of a changed ListLevelStyle property; only
 * PropertyName can be reassigned after construction.
 */
using System;

namespace Telerik.WinForms.Documents.Lists
{
    public class ListLevelPropertyChangeEventArgs : EventArgs
    {
        public string PropertyName
        {
            get;
            set;
        }

        public object OldValue
        {
            get;
            private set;
        }

        public object NewValue
        {
            get;
            private set;
        }

        public ListLevelPropertyChangeEventArgs(string propertyName, object oldValue, object newValue)
        {
            this.PropertyName = propertyName;
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }
    }
}
