/*
 * Holds the state for a table-row insert command. Before the first run it records the caret's row
 * as a hierarchical index, and it fails when the caret is outside a table. The new-row index and
 * the cells whose row span changed have public setters and are left for other code to fill.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands.Tables
{
    internal class InsertTableRowCommandContext : DocumentCommandContextBase
    {
        public HierarchicalIndex NewRowIndex { get; set; }
        public HierarchicalIndex CurrentRowIndex { get; private set; }
        public List<HierarchicalIndex> CellsWithChangedRowSpan { get; set; }

        public InsertTableRowCommandContext(RadDocument document)
            : base(document)
        {
        }

        protected override void InitializeContextBeforeFirstExecute()
        {
            TableCellLayoutBox currentTableCell = this.Document.CaretPosition.GetCurrentTableCellBox();
            // A null cell box means the caret is not inside a table cell. In that case the
            // exception is thrown before any index is stored.
            if (currentTableCell == null)
            {
                throw new InvalidOperationException("Cannot insert row if not in table");
            }

            TableCell associatedTableCell = currentTableCell.AssociatedTableCell;
            // The index is built from the first layout box of the caret cell's row, so it marks
            // that row and not the cell itself.
            this.CurrentRowIndex = HierarchicalIndex.GetHierarchicalIndexByBox(associatedTableCell.Row.FirstLayoutBox, 0);
        }
    }
}
