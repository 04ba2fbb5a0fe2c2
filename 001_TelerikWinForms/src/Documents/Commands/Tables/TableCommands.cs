/*
 * Editing commands for tables: inserting and deleting rows, columns, cells and whole tables. The
 * row and column inserts recompute the table's grid indexes first. They then compare each cell's
 * grid start and span with a boundary index to decide which cells stretch over the new place and
 * which rows need a cell of their own. Inserting a row records the new row and the widened cells
 * as hierarchical indexes in its context, and its undo works from those. The other commands derive
 * from the snapshot command base and make their change in ChangeDocument, reading the elements
 * they act on from their context.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands.Tables
{
    /// <summary>
    /// Inserts a row next to the caret's row. Cells spanning across the place of the new row span it
    /// too (they get one more row), so the new row has no cell of its own under them. Undo removes
    /// the new row and takes the extra row back from those cells.
    /// </summary>
    internal abstract class InsertTableRowCommandBase : UndoableDocumentCommandBase<InsertTableRowCommandContext>
    {
        /// <summary>
        /// Creates the new row, places it on the proper side of currentRow and returns it; the
        /// caller resets its cells' spans and removes cells whose place is spanned.
        /// </summary>
        protected abstract TableRow InsertRow(Table table, TableRow currentRow);

        /// <summary>The row on the far side of the boundary the new row is put on (the caret's row when inserting below).</summary>
        protected abstract TableRow GetIntersectRow(Table table, TableRow currentRow);

        /// <summary>
        /// Only candidates are needed: the caller drops duplicates and keeps just the cells that
        /// cross the boundary, so this may return more cells than that.
        /// </summary>
        protected abstract List<TableCell> GetCellsIntersectingWithRow(Table table, TableRow currentRow);

        /// <summary>
        /// Nothing is stored beforehand; ExecuteOverride writes the new row's and the widened
        /// cells' indexes into the context after the change, and UndoOverride reads them.
        /// </summary>
        protected override void PreserveStateBeforeExecute(InsertTableRowCommandContext context)
        {
        }

        protected override void ExecuteOverride(InsertTableRowCommandContext context)
        {
            // The caret row is resolved from the hierarchical index kept in the context rather
            // than held as an element reference.
            TableRow currentRow = context.CurrentRowIndex.GetElement<TableRow>(context.Document);
            Table table = currentRow.Table;
            // GridRowIndex values must be current before the boundary and the crossing test below
            // compare them.
            table.RecalculateGridIndexes();
            TableRow intersectRow = this.GetIntersectRow(table, currentRow);
            // The boundary is the grid row index the new row takes. Inserting below (intersect row
            // is the caret row) gives one past it, e.g. caret row at grid row 3 gives 4. Inserting
            // above gives the caret row's own index, 3, and so does a null intersect row at the
            // top of the table.
            int boundary = intersectRow == currentRow ? currentRow.GridRowIndex + 1 : currentRow.GridRowIndex;
            // A cell crosses when it starts above the boundary and ends below it: start < boundary
            // < start + RowSpan. E.g. a cell at row 2 with RowSpan 3 covers rows 2 to 4; it
            // crosses boundary 4 but not 2 or 5. Distinct keeps a cell from being widened twice.
            List<TableCell> crossing = this.GetCellsIntersectingWithRow(table, currentRow)
                .Distinct()
                .Where(c => c.GridRowIndex < boundary && c.GridRowIndex + c.RowSpan > boundary)
                .ToList();

            context.Document.BeginStructureChange();
            TableRow newRow = this.InsertRow(table, currentRow);
            foreach (TableCell cell in crossing)
            {
                // Each crossing cell grows by one row so it covers the new row's place in its
                // column.
                cell.RowSpan++;
                // A crossing cell of the caret row itself already fills the new row's place in its
                // column, so the cell InsertRow made at the same child index is removed; the two
                // rows are matched by child index here, not by grid column.
                if (cell.Row == currentRow)
                {
                    TableCell extra = newRow.Cells.ElementAtOrDefault(cell.ChildIndex);
                    if (extra != null)
                    {
                        newRow.Cells.Remove(extra);
                    }
                }
            }

            // Whatever span the new row's cells came with, each is reset to one row, so spanning
            // over the new row is carried only by the crossing cells.
            foreach (TableCell cell in newRow.Cells)
            {
                cell.RowSpan = 1;
            }

            context.Document.EndStructureChange(true);
            // Both indexes are built from the elements' first layout boxes and are read after
            // EndStructureChange.
            context.NewRowIndex = HierarchicalIndex.GetHierarchicalIndexByBox(newRow.FirstLayoutBox);
            context.CellsWithChangedRowSpan = crossing.Select(c => HierarchicalIndex.GetHierarchicalIndexByBox(c.FirstLayoutBox)).ToList();
            // When every place in the new row is spanned from above, the row keeps no cells and
            // the caret is not moved.
            TableCell firstCell = newRow.Cells.FirstOrDefault();
            if (firstCell != null)
            {
                context.Document.CaretPosition.MoveToStartOfDocumentElement(firstCell);
            }

            context.Document.UpdateGlobalProperties();
        }

        protected override void UndoOverride(InsertTableRowCommandContext context)
        {
            context.Document.BeginStructureChange();
            TableRow newRow = context.NewRowIndex.GetElement<TableRow>(context.Document);
            foreach (HierarchicalIndex index in context.CellsWithChangedRowSpan)
            {
                TableCell cell = index.GetElement<TableCell>(context.Document);
                // A cell that is not found, or already spans one row, is left as it is, so a span
                // never drops below one.
                if (cell != null && cell.RowSpan > 1)
                {
                    cell.RowSpan--;
                }
            }

            if (newRow != null)
            {
                newRow.Table.Rows.Remove(newRow);
            }

            context.Document.EndStructureChange(true);
            context.Document.UpdateGlobalProperties();
        }
    }

    /// <summary>Inserts a row below the caret's row (the editor's plain "insert row").</summary>
    internal class InsertTableRowCommand : InsertTableRowBelowCommand
    {
    }

    /// <summary>
    /// Inserts above the caret row; GetIntersectRow never returns the caret row, so the boundary is
    /// always the caret row's own grid index.
    /// </summary>
    internal class InsertTableRowAboveCommand : InsertTableRowCommandBase
    {
        protected override TableRow InsertRow(Table table, TableRow currentRow)
        {
            // The row made by AddRowBelow is taken out again and put back before currentRow, so it
            // ends up above.
            TableRow newRow = table.AddRowBelow(currentRow);
            table.Rows.Remove(newRow);
            table.Rows.AddBefore(currentRow, newRow);
            return newRow;
        }

        protected override TableRow GetIntersectRow(Table table, TableRow currentRow)
        {
            // The row above, or null for the first row.
            return currentRow.PreviousSibling as TableRow;
        }

        protected override List<TableCell> GetCellsIntersectingWithRow(Table table, TableRow currentRow)
        {
            return table.GetCellsIntersectingWithRow(currentRow);
        }
    }

    internal class InsertTableCommandContext : SnapshotCommandContext
    {
        public InsertTableCommandContext(Model.RadDocument document, Table table)
            : base(document)
        {
            this.Table = table;
        }

        public Table Table { get; private set; }

        /// <summary>The table goes right before the caret's paragraph instead of splitting it (the caret is at its start).</summary>
        public bool ShouldAddTableBeforeCurrentParagraph { get; set; }
    }

    /// <summary>
    /// Inserts a table at the caret (the paragraph is split there), or before the caret's
    /// paragraph when the context says so; the caret goes to the table's first cell.
    /// </summary>
    internal class InsertTableCommand : SnapshotUndoableCommandBase<InsertTableCommandContext>
    {
        /// <summary>
        /// With the flag set and the caret in a paragraph, the table goes into that paragraph's
        /// parent right before it, and nothing is split. Without a paragraph box the fragment path
        /// below runs even when the flag is set.
        /// </summary>
        protected override void ChangeDocument(InsertTableCommandContext context)
        {
            ParagraphLayoutBox paragraphBox = context.ShouldAddTableBeforeCurrentParagraph ? context.Document.CaretPosition.GetCurrentParagraphBox() : null;
            if (paragraphBox != null)
            {
                Paragraph paragraph = paragraphBox.AssociatedParagraph;
                paragraph.Parent.Children.AddBefore(paragraph, context.Table);
                return;
            }

            // The table is wrapped in a one-section document, followed by an empty paragraph, and
            // inserted at the caret as a fragment.
            Model.RadDocument fragmentDocument = new Model.RadDocument();
            Section section = new Section();
            fragmentDocument.Sections.Add(section);
            section.Blocks.Add(context.Table);
            section.Blocks.Add(new Paragraph());
            context.Document.InsertFragmentPublicSubstitute(new DocumentFragment(fragmentDocument));
        }
    }

    internal class DeleteTableCommandContext : SnapshotCommandContext
    {
        public DeleteTableCommandContext(Model.RadDocument document, Table table)
            : base(document)
        {
            this.Table = table;
        }

        public Table Table { get; private set; }
    }

    /// <summary>Removes a table; the caret goes to the block after it.</summary>
    internal class DeleteTableCommand : SnapshotUndoableCommandBase<DeleteTableCommandContext>
    {
        protected override void ChangeDocument(DeleteTableCommandContext context)
        {
            Table table = context.Table;
            // The following block is preferred as the caret's target, and the previous one is used
            // when the table is last. Both are read while the table still has its siblings.
            DocumentElement next = table.NextSibling ?? table.PreviousSibling;
            context.Document.Selection.Clear();
            table.Parent.Children.Remove(table);
            if (next != null)
            {
                // The structure change holding the removal is ended and a new one begun before the
                // caret moves to the neighbour; with no neighbour, neither happens.
                context.Document.EndStructureChange(true);
                context.Document.BeginStructureChange();
                context.Document.CaretPosition.MoveToStartOfDocumentElement(next);
            }
        }
    }

    internal class DeleteTableRowCommandContext : SnapshotCommandContext
    {
        public DeleteTableRowCommandContext(Model.RadDocument document, TableRow row)
            : base(document)
        {
            this.Row = row;
        }

        public TableRow Row { get; private set; }
    }

    /// <summary>
    /// Removes a row. Cells of rows above that span it lose a row; a cell of the row that spans
    /// rows below leaves its place to a copy in the next row.
    /// </summary>
    internal class DeleteTableRowCommand : SnapshotUndoableCommandBase<DeleteTableRowCommandContext>
    {
        protected override void ChangeDocument(DeleteTableRowCommandContext context)
        {
            TableRow row = context.Row;
            Table table = row.Table;
            table.RecalculateGridIndexes();
            int index = row.GridRowIndex;
            TableRow nextRow = row.NextSibling as TableRow;
            // Cells of other rows that span over the deleted row each lose one row; the deleted
            // row's own cells are excluded here and handled below.
            foreach (TableCell cell in table.GetCellsIntersectingWithRow(row).Where(c => c.Row != row && c.RowSpan > 1))
            {
                cell.RowSpan--;
            }

            // A cell of the deleted row that spans further down is replaced by a deep copy with
            // one row less in the next row. The copy goes before the first next-row cell with a
            // greater grid column, or at the end. E.g. a cell at column 1 with RowSpan 3 gives a
            // copy with RowSpan 2 placed before the next row's cell at column 2. Without a next
            // row, nothing is copied.
            if (nextRow != null)
            {
                foreach (TableCell cell in row.Cells.Where(c => c.RowSpan > 1).Reverse().ToList())
                {
                    TableCell moved = (TableCell)cell.CreateDeepCopy();
                    moved.RowSpan = cell.RowSpan - 1;
                    TableCell before = nextRow.Cells.FirstOrDefault(c => c.GridColumnIndex > cell.GridColumnIndex);
                    if (before != null)
                    {
                        nextRow.Cells.AddBefore(before, moved);
                    }
                    else
                    {
                        nextRow.Cells.Add(moved);
                    }
                }
            }

            context.Document.Selection.Clear();
            table.Rows.Remove(row);
            // A table with no rows left is removed from its parent.
            if (table.Rows.Count == 0)
            {
                table.Parent.Children.Remove(table);
            }
        }
    }

    internal class DeleteTableCellCommandContext : SnapshotCommandContext
    {
        public DeleteTableCellCommandContext(Model.RadDocument document, TableCell cell)
            : base(document)
        {
            this.Cell = cell;
        }

        public TableCell Cell { get; private set; }
    }

    /// <summary>Removes one cell from its row (merging and unmerging cells go through it).</summary>
    internal class DeleteTableCellCommand : SnapshotUndoableCommandBase<DeleteTableCellCommandContext>
    {
        /// <summary>
        /// Only the cell goes; no other cell's span or the table's grid indexes are changed here.
        /// </summary>
        protected override void ChangeDocument(DeleteTableCellCommandContext context)
        {
            context.Document.Selection.Clear();
            context.Cell.Row.Cells.Remove(context.Cell);
        }
    }

    internal class InsertTableCellCommandContext : SnapshotCommandContext
    {
        public InsertTableCellCommandContext(Model.RadDocument document, TableCell cell, TableRow row, int index)
            : base(document)
        {
            this.Cell = cell;
            this.Row = row;
            this.Index = index;
        }

        public TableCell Cell { get; private set; }
        public TableRow Row { get; private set; }
        public int Index { get; private set; }
    }

    /// <summary>Puts a cell into a row at a child index (at the end when the row has fewer cells).</summary>
    internal class InsertTableCellCommand : SnapshotUndoableCommandBase<InsertTableCellCommandContext>
    {
        protected override void ChangeDocument(InsertTableCellCommandContext context)
        {
            // ElementAtOrDefault gives null for an index at or past the row's cell count (or below
            // zero), and the cell is then appended.
            TableCell before = context.Row.Cells.ElementAtOrDefault(context.Index);
            if (before != null)
            {
                context.Row.Cells.AddBefore(before, context.Cell);
            }
            else
            {
                context.Row.Cells.Add(context.Cell);
            }
        }
    }

    internal class DeleteTableColumnCommandContext : SnapshotCommandContext
    {
        public DeleteTableColumnCommandContext(Model.RadDocument document, TableCell cell)
            : base(document)
        {
            this.Cell = cell;
        }

        public TableCell Cell { get; private set; }
    }

    /// <summary>
    /// Removes the grid column of a cell: cells in it go, cells spanning it lose a column; a table
    /// left without cells goes too.
    /// </summary>
    internal class DeleteTableColumnCommand : SnapshotUndoableCommandBase<DeleteTableColumnCommandContext>
    {
        protected override void ChangeDocument(DeleteTableColumnCommandContext context)
        {
            Table table = context.Cell.Row.Table;
            table.RecalculateGridIndexes();
            // Only the grid column where the caret cell starts is removed, even when that cell
            // spans several.
            int column = context.Cell.GridColumnIndex;
            context.Document.Selection.Clear();
            // Rows and cells are copied to lists first because both collections change inside the
            // loops.
            foreach (TableRow row in table.Rows.ToList())
            {
                foreach (TableCell cell in row.Cells.ToList())
                {
                    // A cell covers the column when start <= column < start + ColumnSpan. E.g.
                    // deleting column 2: a cell at 1 with span 2 shrinks to span 1, and a cell at
                    // 2 with span 1 is removed.
                    if (cell.GridColumnIndex <= column && cell.GridColumnIndex + cell.ColumnSpan > column)
                    {
                        if (cell.ColumnSpan > 1)
                        {
                            cell.ColumnSpan--;
                        }
                        else
                        {
                            row.Cells.Remove(cell);
                        }
                    }
                }

                // A row that lost its last cell is removed, and a table left with no rows goes
                // after the loop.
                if (row.Cells.Count == 0)
                {
                    table.Rows.Remove(row);
                }
            }

            if (table.Rows.Count == 0)
            {
                table.Parent.Children.Remove(table);
            }
        }
    }

    internal class InsertTableColumnCommandContext : SnapshotCommandContext
    {
        public InsertTableColumnCommandContext(Model.RadDocument document)
            : base(document)
        {
        }

        public TableCell CurrentCell { get; private set; }

        /// <summary>
        /// The caret's cell is captured once, before the first execution; outside a table this
        /// throws.
        /// </summary>
        protected override void InitializeContextBeforeFirstExecute()
        {
            TableCellLayoutBox cellBox = this.Document.CaretPosition.GetCurrentTableCellBox();
            if (cellBox == null)
            {
                throw new InvalidOperationException("Cannot insert column if not in table");
            }

            this.CurrentCell = cellBox.AssociatedTableCell;
        }
    }

    /// <summary>
    /// Inserts a grid column beside the caret's cell: each row gets an empty cell there, except where
    /// a cell spans across that place (it gets one more column).
    /// </summary>
    internal abstract class InsertTableColumnCommandBase : SnapshotUndoableCommandBase<InsertTableColumnCommandContext>
    {
        protected abstract bool InsertToTheRight { get; }

        protected override void ChangeDocument(InsertTableColumnCommandContext context)
        {
            TableCell current = context.CurrentCell;
            Table table = current.Row.Table;
            table.RecalculateGridIndexes();
            // The boundary is the grid column the new column takes. To the right it is the caret
            // cell's start plus its span, e.g. a cell at column 1 spanning 2 gives 3; to the left
            // it is the start, 1.
            int boundary = this.InsertToTheRight ? current.GridColumnIndex + current.ColumnSpan : current.GridColumnIndex;
            foreach (TableRow row in table.Rows)
            {
                // A cell of this row that straddles the boundary (start < boundary < start + span)
                // widens by one instead of the row getting a new cell.
                TableCell spanning = row.Cells.FirstOrDefault(c => c.GridColumnIndex < boundary && c.GridColumnIndex + c.ColumnSpan > boundary);
                if (spanning != null)
                {
                    spanning.ColumnSpan++;
                    continue;
                }

                // A cell from another row that spans into this row and straddles the boundary
                // already covers the place, so this row gets nothing.
                if (table.GetCellsIntersectingWithRow(row).Any(c => c.Row != row && c.GridColumnIndex < boundary && c.GridColumnIndex + c.ColumnSpan > boundary))
                {
                    continue;
                }

                // Each new cell gets one empty paragraph.
                TableCell newCell = new TableCell();
                newCell.Blocks.Add(new Paragraph());
                // The new cell goes before the first cell starting at or after the boundary, or at
                // the end. E.g. boundary 3 with cells at 0, 1 and 3 puts it before the cell at 3.
                TableCell before = row.Cells.FirstOrDefault(c => c.GridColumnIndex >= boundary);
                if (before != null)
                {
                    row.Cells.AddBefore(before, newCell);
                }
                else
                {
                    row.Cells.Add(newCell);
                }
            }
        }
    }

    /// <summary>
    /// Inserts to the right, like InsertTableColumnToTheRightCommand.
    /// </summary>
    internal class InsertTableColumnCommand : InsertTableColumnCommandBase
    {
        protected override bool InsertToTheRight
        {
            get { return true; }
        }
    }

    internal class InsertTableColumnToTheRightCommand : InsertTableColumnCommandBase
    {
        protected override bool InsertToTheRight
        {
            get { return true; }
        }
    }

    internal class InsertTableColumnToTheLeftCommand : InsertTableColumnCommandBase
    {
        protected override bool InsertToTheRight
        {
            get { return false; }
        }
    }
}
