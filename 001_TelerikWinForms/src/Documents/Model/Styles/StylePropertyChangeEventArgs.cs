/*
 * Event data for a change to a style property, carrying its definition together with the old and
 * new values. When the change concerns a conditional table style, it also records which
 * conditional type it applies to.
 */
using System;

namespace Telerik.WinForms.Documents.Model.Styles
{
    public class StylePropertyChangeEventArgs : EventArgs
    {
        public IStylePropertyDefinition PropertyDefinition
        {
            get;
            private set;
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

        /// <summary>
        /// Nullable: stays null when the three-argument constructor is used, because only the
        /// four-argument constructor assigns it.
        /// </summary>
        internal ConditionalTableStyleTypes? ConditionalTableStyleType
        {
            get;
            private set;
        }

        public StylePropertyChangeEventArgs(IStylePropertyDefinition propertyDefinition, object oldValue, object newValue)
        {
            this.PropertyDefinition = propertyDefinition;
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }

        public StylePropertyChangeEventArgs(
            IStylePropertyDefinition propertyDefinition,
            object oldValue,
            object newValue,
            ConditionalTableStyleTypes conditionalTableStyleType)
            : this(propertyDefinition, oldValue, newValue)
        {
            this.ConditionalTableStyleType = conditionalTableStyleType;
        }
    }
}
