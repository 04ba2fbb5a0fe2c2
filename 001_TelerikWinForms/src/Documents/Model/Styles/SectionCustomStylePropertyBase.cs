/*
 * Tracks which document a section belongs to, so derived section properties can read inherited
 * values from it. When the container's owner element exists, it is cast to Section, its parent
 * document is cached, and that document's PropertyValueChanged events are forwarded to the
 * abstract OnPropertyChanged. When the section moves, the class detaches from the old document,
 * attaches to the new one and rechecks the value.
 */
using System;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.Model.Styles
{
    internal abstract class SectionCustomStylePropertyBase<TValue> : StyleProperty<TValue, SectionProperties>
    {
        Section section;
        RadDocument parentDocument;

        protected RadDocument ParentDocument
        {
            get
            {
                return this.parentDocument;
            }
        }

        protected abstract void OnPropertyChanged(StylePropertyChangeEventArgs args);

        public SectionCustomStylePropertyBase(SectionProperties propertyContainer, StylePropertyDefinition<TValue, SectionProperties> propertyDefinition)
            : base(propertyContainer, propertyDefinition)
        {
            if (this.PropertyContainer.OwnerDocumentElement != null)
            {
                // The owner must be a Section; any other element type makes the cast throw
                // InvalidCastException.
                this.section = (Section)this.PropertyContainer.OwnerDocumentElement;
                this.parentDocument = this.section.Parent as RadDocument;
                this.AttachToParentEvents();

                this.section.ParentChanging += this.Section_ParentChanging;
                this.section.ParentChanged += this.Section_ParentChanged;                
            }
        }

        void Section_ParentChanging(object sender, EventArgs e)
        {
            if (this.parentDocument != null)
            {
                this.parentDocument.PropertyValueChanged -= parentDocument_PropertyValueChanged;
            }
        }

        void Section_ParentChanged(object sender, EventArgs e)
        {
            // A parent that is not a RadDocument leaves ParentDocument null, and no document
            // events are attached.
            this.parentDocument = this.section.Parent as RadDocument;
            this.AttachToParentEvents();
            this.CheckForValueChange(RadValueSource.Parent);
        }

        void AttachToParentEvents()
        {
            if (this.parentDocument != null)
            {
                this.parentDocument.PropertyValueChanged += parentDocument_PropertyValueChanged;
            }
        }

        void parentDocument_PropertyValueChanged(object sender, StylePropertyChangeEventArgs args)
        {
            this.OnPropertyChanged(args);
        }
    }
}
