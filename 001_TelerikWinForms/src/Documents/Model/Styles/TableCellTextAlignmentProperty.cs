using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Represents the TextAlignment property of a <see cref="TableCell" />.
    /// </summary>
    public class TableCellTextAlignmentProperty : StyleProperty<Nullable<RadTextAlignment>, TableCellProperties>
    {
        private TableCell cell;
        private Table parentTable;

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellTextAlignmentProperty"/> class.
        /// </summary>
        public TableCellTextAlignmentProperty(TableCellProperties propertyContainer, StylePropertyDefinition<Nullable<RadTextAlignment>, TableCellProperties> propertyDefinition)
            : base(propertyContainer, propertyDefinition)
        {
            // When the container belongs to a StyleDefinition there is no element, so cell and
            // parentTable stay null and no events are attached.
            if (this.PropertyContainer.OwnerDocumentElement != null)
            {
                // The cast assumes the owner element is a TableCell; any other element type throws
                // InvalidCastException here.
                this.cell = (TableCell)this.PropertyContainer.OwnerDocumentElement;
                this.parentTable = GetParentTable();

                this.AttachToParentTableEvents();
                // The Changing and Changed handlers detach the style listener and then attach it
                // again, so it is never subscribed twice while the cell moves between rows or
                // tables.
                this.cell.RowOrTableChanging += this.Cell_RowOrTableChanging;
                this.cell.RowOrTableChanged += this.Cell_RowOrTableChanged;
            }
        }

        private void AttachToParentTableEvents()
        {
            if (this.cell != null)
            {
                this.cell.StylePropertyChanged += this.cell_StylePropertyChanged;
            }
        }

        private void cell_StylePropertyChanged(object sender, StylePropertyChangeEventArgs args)
        {
            // Listen to the TextAlignment of Paragraph and not of Cell in order to detect TableStyle.ParagraphProperties.TextAlignment direct change
            // because Cell.TextAlignment listens to Table.TextAlignment -> Table.TextAlignmentProperty(ReferenceToTableTextAlignmentProperty) sets value to TableStyle.ParagraphProperties.TextAlignment
            // When that is changed the Cell.TextAlignment must be recalculated even when its value doesn't change.
            if (args.PropertyDefinition == Paragraph.TextAlignmentProperty)
            {
                this.CheckForValueChange(RadValueSource.Parent);
            }
        }

        private void Cell_RowOrTableChanging(object sender, EventArgs e)
        {
            if (this.cell != null)
            {
                this.cell.StylePropertyChanged -= this.cell_StylePropertyChanged;
            }
        }

        private void Cell_RowOrTableChanged(object sender, EventArgs e)
        {
            this.parentTable = GetParentTable();

            this.AttachToParentTableEvents();
            // The cell is re-evaluated after it moves, because the new table can have a different
            // style and so a different inherited alignment.
            this.CheckForValueChange(RadValueSource.Parent);
        }

        private Table GetParentTable()
        {
            // Returns null for a cell that is not yet in a row.
            return this.cell.Row != null ? this.cell.Row.Table : null;
        }


        /// <summary>
        /// Gets the value of the corresponding table style property.
        /// </summary>
        /// <returns>value</returns>
        protected override Nullable<RadTextAlignment> GetLocalParentValueOverride()
        {
            // A null result means "no parent value", which lets the normal fallback of the style
            // chain apply.
            if (this.parentTable != null && this.parentTable.Style != null)
            {
                return this.parentTable.Style.ParagraphProperties.TextAlignment;
            }

            return default(Nullable<RadTextAlignment>);
        }
    }
}
