/*
 * Finds the table at the caret once, on construction, and keeps it for the editor's whole life.
 * Each Set/Clear method only queues a closure in pendingChanges; nothing changes in the document
 * until ExecuteCommands runs the queue in order. The cell-level setters capture their target cells
 * at the time of the call. Their closures reselect those cells before calling the owner, because
 * the owner's cell methods take no cells as arguments. When the caret is in no table, table is
 * null, GridColumnsCount is 0, SelectTableColumn does nothing and ExecuteCommands runs nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.UI.Extensibility
{
    /// <summary>
    /// What the table properties and table borders dialogs read from and change on the table at
    /// the caret. Changes are collected while the dialog is open and made by ExecuteCommands, in
    /// the order they were set, as one undo step.
    /// </summary>
    public class TablePropertiesEditor
    {
        private readonly RadRichTextBox owner;
        /// <summary>
        /// Order matters: a later change to the same property overrides an earlier one when the
        /// queue is run.
        /// </summary>
        private readonly List<Action> pendingChanges = new List<Action>();
        private readonly Table table;

        public TablePropertiesEditor(RadRichTextBox owner)
        {
            this.owner = owner;
            TableCell cell = GetCellAtCaret(owner.Document);
            // A cell that is not attached to a row counts as no table.
            this.table = cell != null && cell.Row != null ? cell.Row.Table : null;
            // Falls back to column 0 when the caret is in no cell.
            this.InitialGridColumnIndex = cell != null ? cell.GridColumnIndex : 0;
        }

        /// <summary>The grid column of the cell at the caret when the dialog opened.</summary>
        public int InitialGridColumnIndex { get; private set; }

        public int GridColumnsCount
        {
            get { return this.table != null ? this.table.Grid.Columns.Count : 0; }
        }

        public Table GetCurrentTable()
        {
            return this.table;
        }

        /// <summary>The selected cells of the table, or the cell at the caret when none is selected.</summary>
        public IEnumerable<TableCell> GetTargetCells()
        {
            RadDocument document = this.owner.Document;
            // Each selected paragraph is mapped to the cell directly containing it. Paragraphs
            // outside cells, and cells of other (for example nested) tables, are dropped. Distinct
            // collapses a cell whose several paragraphs are all selected: three selected
            // paragraphs, two of them in one cell, give two cells.
            List<TableCell> cells = document.Selection.GetSelectedParagraphs()
                .Select(p => p.Parent as TableCell)
                .Where(c => c != null && c.Row != null && c.Row.Table == this.table)
                .Distinct()
                .ToList();
            if (cells.Count == 0)
            {
                TableCell cell = GetCellAtCaret(document);
                if (cell != null)
                {
                    cells.Add(cell);
                }
            }

            return cells;
        }

        public TableWidthUnit GetGridColumnWidth(int gridColumnIndex)
        {
            // Needs a table and an index from 0 to GridColumnsCount - 1.
            return this.table.Grid.Columns[gridColumnIndex].PreferredWidth;
        }

        /// <summary>Selects the cells of the grid column (the column the next column changes apply to).</summary>
        public void SelectTableColumn(int gridColumnIndex)
        {
            if (this.table == null)
            {
                return;
            }

            DocumentSelection selection = this.owner.Document.Selection;
            selection.Clear();
            foreach (TableRow row in this.table.Rows)
            {
                foreach (TableCell cell in row.Cells)
                {
                    // A merged cell is picked for every grid column it spans. A cell at column 1
                    // with ColumnSpan 2 covers columns 1 and 2, so selecting column 2 includes it
                    // (1 <= 2 < 3).
                    if (cell.GridColumnIndex <= gridColumnIndex && gridColumnIndex < cell.GridColumnIndex + cell.ColumnSpan)
                    {
                        selection.AddTableCellToSelection(cell);
                    }
                }
            }
        }

        public void SetTableWidth(TableWidthUnit width)
        {
            // The value is captured in the closure and applied only by ExecuteCommands.
            this.pendingChanges.Add(() => this.owner.ChangeTablePreferredWidth(width));
        }

        public void SetTableDefaultCellPadding(Padding padding)
        {
            this.pendingChanges.Add(() => this.owner.ChangeTableDefaultCellPadding(padding));
        }

        public void SetTableCellSpacing(double cellSpacing)
        {
            this.pendingChanges.Add(() => this.owner.ChangeTableCellSpacing(cellSpacing));
        }

        public void SetTableFlowDirection(Telerik.WinControls.RichTextEditor.UI.FlowDirection flowDirection)
        {
            this.pendingChanges.Add(() => this.owner.ChangeTableFlowDirection(flowDirection));
        }

        public void SetTableIndent(double indent)
        {
            this.pendingChanges.Add(() => this.owner.ChangeTableIndent(indent));
        }

        public void SetTableHorizontalAlignment(RadHorizontalAlignment alignment)
        {
            this.pendingChanges.Add(() => this.owner.ChangeTableHorizontalAlignment(alignment));
        }

        public void SetGridColumnWidth(int gridColumnIndex, TableWidthUnit width)
        {
            // Passes the stored table explicitly, unlike the other table-level setters.
            this.pendingChanges.Add(() => this.owner.ChangeTableGridColumnWidth(this.table, gridColumnIndex, width));
        }

        public void SetTableBorders(TableBorders borders)
        {
            this.pendingChanges.Add(() => this.owner.ChangeTableBorders(borders));
        }

        public void SetTargetCellsBorders(TableCellBorders borders)
        {
            // Cells are taken now, not when the change runs, because the selection can change
            // before then, for example through SelectTableColumn or an earlier queued change that
            // reselects cells.
            List<TableCell> cells = this.GetTargetCells().ToList();
            this.pendingChanges.Add(() =>
            {
                this.SelectCells(cells);
                this.owner.ChangeTableCellBorders(borders);
            });
        }

        public void SetTargetCellsVerticalAlignment(RadVerticalAlignment alignment)
        {
            List<TableCell> cells = this.GetTargetCells().ToList();
            this.pendingChanges.Add(() =>
            {
                this.SelectCells(cells);
                this.owner.ChangeTableCellVerticalContentAlignment(alignment);
            });
        }

        public void SetTargetCellsPadding(Padding padding)
        {
            List<TableCell> cells = this.GetTargetCells().ToList();
            this.pendingChanges.Add(() =>
            {
                this.SelectCells(cells);
                this.owner.ChangeTableCellPadding(padding);
            });
        }

        /// <summary>Resets the borders of every cell of the table to the default borders.</summary>
        public void ClearAllTableCellBorders()
        {
            this.pendingChanges.Add(() => this.owner.DocumentEditor.ClearAllCellBorders(this.table));
        }

        /// <summary>Removes the borders of the target cells (and the neighbouring borders they share).</summary>
        public void ClearSelectedCellBorders()
        {
            List<TableCell> cells = this.GetTargetCells().ToList();
            this.pendingChanges.Add(() => this.owner.DocumentEditor.ClearSelectedCellBorders(this.table, cells));
        }

        /// <summary>Makes the collected changes as one undo step and forgets them.</summary>
        public void ExecuteCommands()
        {
            // With no table or nothing queued, no undo group is opened at all.
            if (this.table == null || this.pendingChanges.Count == 0)
            {
                return;
            }

            // Everything the queued changes do becomes a single undo entry.
            this.owner.BeginUndoGroup();
            try
            {
                foreach (Action change in this.pendingChanges)
                {
                    change();
                }
            }
            finally
            {
                // In finally, so the undo group is closed and the queue emptied even if a change
                // throws; otherwise the editor would stay inside an open undo group.
                this.owner.EndUndoGroup(Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_TablePropertiesEditor_ChangeTableProperties"));
                this.pendingChanges.Clear();
            }
        }

        private void SelectCells(IEnumerable<TableCell> cells)
        {
            DocumentSelection selection = this.owner.Document.Selection;
            // Cleared first so the owner's change applies to exactly these cells and not to
            // whatever was selected before.
            selection.Clear();
            foreach (TableCell cell in cells)
            {
                selection.AddTableCellToSelection(cell);
            }
        }

        private static TableCell GetCellAtCaret(RadDocument document)
        {
            // No layout box means the caret is in no table cell, and the method returns null.
            TableCellLayoutBox box = document.CaretPosition.GetCurrentTableCellBox();
            return box != null ? box.AssociatedTableCell : null;
        }
    }
}
