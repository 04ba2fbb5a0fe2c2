/*
 * Gives a paragraph's text alignment the enclosing table cell's alignment as its parent value and
 * keeps that link current. When the owner element is a paragraph, it caches the parent cell and
 * listens for the cell's property changes. On every parent move it unsubscribes from the old cell,
 * looks up the new one and rechecks its value with a Parent source.
 */
using System;

namespace Telerik.WinForms.Documents.Model.Styles
{
	using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model.Styles;

    internal class ParagraphTextAlignmentProperty : StyleProperty<RadTextAlignment?, ParagraphProperties>
    {
        readonly Paragraph paragraph;

        TableCell parentCell;

        public ParagraphTextAlignmentProperty(ParagraphProperties propertyContainer, StylePropertyDefinition<RadTextAlignment?, ParagraphProperties> propertyDefinition)
            : base(propertyContainer, propertyDefinition)
        {
            // Without an owning element nothing is cached or subscribed, so the parent override
            // always returns null.
            if (this.PropertyContainer.OwnerDocumentElement != null)
            {
                this.paragraph = (Paragraph)this.PropertyContainer.OwnerDocumentElement;
                this.parentCell = this.paragraph.Parent as TableCell;
                this.AttachToParentCellEvents();

                this.paragraph.ParentChanging += this.Paragraph_ParentChanging;
                this.paragraph.ParentChanged += this.Paragraph_ParentChanged;
            }
        }

        void Paragraph_ParentChanging(object sender, EventArgs e)
        {
            if (this.parentCell != null)
            {
                this.parentCell.PropertyValueChanged -= this.ParentCell_PropertyValueChanged;
            }
        }

        void Paragraph_ParentChanged(object sender, EventArgs e)
        {
            this.parentCell = this.paragraph.Parent as TableCell;
            this.AttachToParentCellEvents();
            this.CheckForValueChange(RadValueSource.Parent);
        }

        void AttachToParentCellEvents()
        {
            if (this.parentCell != null)
            {
                this.parentCell.PropertyValueChanged += this.ParentCell_PropertyValueChanged;
            }
        }

        void ParentCell_PropertyValueChanged(object sender, StylePropertyChangeEventArgs args)
        {
            // Only changes to the cell's TextAlignment trigger a recheck; other cell properties
            // are ignored.
            if (args.PropertyDefinition == TableCell.TextAlignmentProperty)
            {
                this.CheckForValueChange(RadValueSource.Parent);
            }
        }

        protected override RadTextAlignment? GetLocalParentValueOverride()
        {
            if (this.parentCell != null)
            {
                return this.parentCell.TextAlignment;
            }
            // A paragraph that is not inside a table cell yields null.
            return null;
        }
    }
}
