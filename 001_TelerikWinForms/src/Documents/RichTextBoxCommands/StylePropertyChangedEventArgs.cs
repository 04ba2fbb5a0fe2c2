/*
 * Immutable event data holding a style property's previous and current values, used by the
 * commands that report style changes.
 */
using System;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class StylePropertyChangedEventArgs<T> : EventArgs
    {
        public T OldValue { get; private set; }

        public T NewValue { get; private set; }

        public StylePropertyChangedEventArgs(T oldValue, T newValue)
        {
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }
    }
}
