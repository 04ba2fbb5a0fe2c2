/*
 * Lays out a table as a vertical stack of row boxes and splits it across page fragments.
 * MeasureOverride reinserts row slices carried over on the table's TableRowSlicesFromPreviousPage
 * list and measures rows in order. When a row does not fit or must move, it hands that row and
 * everything after it to a new fragment through CreateNewFragment and stops. RecalculateBoxSizes
 * then sets row and cell heights from the table grid and cuts row-spanning cells that overflow,
 * storing their remainder in a slice row on the same table list for the next box. ArrangeOverride
 * stacks the rows, and the two caches are cleared after arrange and on measure invalidation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Cache;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model;


namespace Telerik.WinForms.Documents.Layout
{
    public class TableLayoutBox : LayoutBox
    {
        /// <summary>
        /// Grid coordinates derived from row positions; cleared at the end of every ArrangeOverride
        /// so it never outlives a re-arrange.
        /// </summary>
        private readonly TableGridCoordinatesCache gridCoordinatesCache;
        /// <summary>
        /// Cache over this box's children, cleared in OnInvalidateMeasure and used by
        /// GetChildNoteBoxes to return note marker boxes.
        /// </summary>
        private readonly TableBoxChildrenCache cache;

        public override bool HasVisualRepresentation
        {
            // Only a background whose alpha is non-zero gives the table something to draw; a fully
            // transparent colour means no visual.
            get { return this.AssociatedTable.Background.A != 0; }
        }


        protected override bool CanCreateLayoutBoxesFromContent
        {
            get
            {
                return true;
            }
        }

        public Table AssociatedTable
        {
            get
            {
                // The cast assumes the associated element is a Table; any other element type
                // throws InvalidCastException here.
                return (Table)this.AssociatedDocumentElement;
            }
        }

        /// <summary>
        /// Written at the end of every MeasureOverride, including a pass in which the box was
        /// removed.
        /// </summary>
        internal SizeF LastMeasuredSize
        {
            get;
            private set;
        }

        internal TableGridCoordinatesCache GridCoordinatesCache
        {
            get
            {
                return this.gridCoordinatesCache;
            }
        }


        public TableLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection, bool isFragment)
            : base(associatedDocumentElement, collection, isFragment)
        {
            this.TreeLevel = 2;
            // Both caches are given this box so they work over its own children.
            this.cache = new TableBoxChildrenCache(this);
            this.gridCoordinatesCache = new TableGridCoordinatesCache(this);
        }

        public TableLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection)
            : this(associatedDocumentElement, collection, false)
        {
        }


        public override LayoutElement CreateLayoutElement()
        {
            // Builds a fragment (isFragment true) for the same table and collection, so the table
            // can continue in another box.
            return new TableLayoutBox(this.AssociatedDocumentElement, this.DocumentCollection, true);
        }

        /// <summary>
        /// Merges the first row with its next sibling when they are consecutive boxes of the same
        /// row chain, i.e. the first row's NextAssociatedBox is that sibling. Both parents are set
        /// to this box before the merge, and the first row is re-measured because its content
        /// changed. MeasureOverride calls this before and after inserting slices, since slices put
        /// at the front can create a new adjacent pair.
        /// </summary>
        private void EnsureFirstRowIsProperlyMerged()
        {
            TableRowLayoutBox firstRow = (TableRowLayoutBox)this.ChildLayoutBoxes.First;
            if(firstRow == null)
            {
                return;
            }

            TableRowLayoutBox row = (TableRowLayoutBox)DocumentStructureCollection.GetNextSibling(firstRow);
            if(row != null && firstRow.NextAssociatedBox == row)
            {

                firstRow.SetParent(this);
                row.SetParent(this);

                this.DocumentCollection.MergeTableRowBoxes(firstRow, row);
                firstRow.InvalidateMeasure();
            }
        }

        private void ValidateTableContainsNotOnlySlices()
        {
        }

        private void ValidateSlicesAreFromPreviousTableLayoutBox()
        {
        }

        /// <summary>
        /// Removes a regular row box whose cells hold no content, but only if every carried slice
        /// is empty too. Slices of the same table row are unlinked as well. Null input and slices
        /// are left alone.
        /// </summary>
        private void CheckTableRowBoxIsNotEmpty(TableRowLayoutBox row)
        {
            if(row == null || row.IsSlice)
            {
                return;
            }

            foreach (TableCellLayoutBox cell in row.ChildLayoutBoxes)
            {
                if(cell.ChildLayoutBoxes.HasChildren)
                {
                    return;
                }
            }

            foreach (TableRowLayoutBox tableRowSlice in this.AssociatedTable.TableRowSlicesFromPreviousPage)
            {
                foreach (TableCellLayoutBox cell in tableRowSlice.ChildLayoutBoxes)
                {
                    if (cell.ChildLayoutBoxes.HasChildren)
                    {
                        return;
                    }
                }
            }

            List<TableRowLayoutBox> tableRowSlices = this.AssociatedTable.TableRowSlicesFromPreviousPage;
            // Walks backwards so removing an entry does not shift the ones still to visit.
            for (int i = tableRowSlices.Count - 1; i >= 0; i--)
            {
                TableRowLayoutBox slice = tableRowSlices[i];
                if (slice.AssociatedDocumentElement == row.AssociatedDocumentElement)
                {
                    this.AssociatedTable.TableRowSlicesFromPreviousPage.Remove(slice);
                    slice.Unlink();
                }
            }

            this.ChildLayoutBoxes.Remove(row);
        }

        internal void ValidatePreviousNextLinks()
        {
        }

        /// <summary>
        /// Counts only the leading slice rows, because slices are inserted at the front. For
        /// example, [slice, slice, row, slice] gives 2.
        /// </summary>
        private int GetSlicesCount()
        {
            int result = 0;
            foreach (TableRowLayoutBox box in ChildLayoutBoxes)
            {
                if (!box.IsSlice)
                {
                    break;
                }
                result++;
            }
            return result;
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            DocumentStructureCollection collection = this.DocumentCollection;

            // The matching Pop runs after the row loop, so nested boxes measured inside see this
            // table on the enumeration stack.
            collection.EnumerationStack.Push(this);
            this.currentY = 0;

            SizeF desiredSize = new SizeF();
            // Only a table held in a single box recalculates its grid from the available width and
            // relinks rows and cells; split fragments keep what the first measure produced.
            if (this.IsFirstBox && this.IsLastBox)
            {
                this.AssociatedTable.RecalculateTableGrid(availableSize.Width);
                this.LinkPreviousNextRowsAndCells();
            }

            // Rows are measured with the document's maximum width, so their widths come from the
            // grid, and with the real height, which decides what fits on the page.
            SizeF innerAvailableSize = new SizeF(RadDocument.MAX_DOCUMENT_SIZE.Width, availableSize.Height);

            this.EnsureFirstRowIsProperlyMerged();
            this.InsertTableRowSlices();

            this.EnsureFirstRowIsProperlyMerged();
            int slicesCount = this.GetSlicesCount();

            this.ValidateTableContainsNotOnlySlices();
            this.InvalidateAffectedByRowSpanRows();

            SectionLayoutBox sectionBox = this.GetCurrentSectionBox();
            // Footnote registration stays suspended for the duration of the row height
            // recalculation and is resumed right after.
            sectionBox.SuspendFootnoteRegistration();
            this.AssociatedTable.RecalculateRowHeights(this, (this.IsFirstBox && this.IsLastBox));

            sectionBox.ResumeFootnoteRegistration();

            int index = 0;
            foreach (TableRowLayoutBox row in this.ChildLayoutBoxes)
            {
                // ChildIndex is refreshed every pass because inserted or removed slices shift
                // positions; the split test below compares it with slicesCount.
                row.ChildIndex = index++;
                row.SetParent(this);

                // Forces every row to measure again on each pass, even if its previous measure is
                // still valid.
                if (row.IsMeasureValid)
                {
                    row.InvalidateMeasure();
                }

                row.Measure(innerAvailableSize);
                if (!row.ShouldMoveToNextPage)
                {
                    // When the row stays in this box, its continuation box is checked and dropped
                    // if it and all slices are empty.
                    this.CheckTableRowBoxIsNotEmpty((TableRowLayoutBox)row.NextAssociatedBox);
                }

                SizeF rowDesiredSize = row.DesiredSize;
                bool? canGrowVertically = this.CanGrowVertically(rowDesiredSize.Height);
                // A nested table that is not its parent's first child treats an undecided growth
                // answer as a definite no.
                if (!canGrowVertically.HasValue && this.AssociatedTable.IsNestedTable && this.ChildIndex > 0)
                {
                    canGrowVertically = false;
                }

                if (!row.IsSlice)
                {
                    if (!canGrowVertically.HasValue || canGrowVertically.Value == false ||
                        row.ShouldMoveToNextPage)
                    {
                        // Splits here when the growth answer is definite, or when at least one
                        // regular row precedes this one. Example: with 2 leading slices, a row at
                        // ChildIndex 3 gives 3 - 2 = 1 > 0, so it splits. The first regular row
                        // with an undecided answer goes to the else branch instead.
                        if (canGrowVertically.HasValue || (row.ChildIndex - slicesCount) > 0)
                        {
                            // Before the row moves, its continuation is merged back so the whole
                            // row goes together. A continuation that is a slice is first taken off
                            // the carried list and placed before the row.
                            if (row.NextAssociatedBox != null)
                            {
                                TableRowLayoutBox nextRowBox = (TableRowLayoutBox)row.NextAssociatedBox;
                                if (nextRowBox.IsSlice)
                                {
                                    this.AssociatedTable.TableRowSlicesFromPreviousPage.Remove(nextRowBox);
                                    this.DocumentCollection.AddSiblingBefore(row, nextRowBox);
                                }
                                this.DocumentCollection.MergeTableRowBoxes(row, nextRowBox);
                            }

                            // The row and all rows after it move to a new fragment, so the loop
                            // ends.
                            this.CreateNewFragment(row);
                            this.ValidateTableContainsNotOnlySlices();
                            break;
                        }
                        else
                        {
                            // The first regular row stays even if it does not fit; only the rows
                            // after it move on.
                            LayoutBox nextRow = DocumentStructureCollection.GetNextSibling(row);
                            if(nextRow != null)
                            {
                                //we need at least one regular table row
                                //if we do not have any row, move the first slice to the next page
                                this.CreateNewFragment(nextRow);
                            }
                            else if(this.AssociatedTable.TableRowSlicesFromPreviousPage.Count > 0)
                            {
                                //if slice has empty first page dont go another round - the table would be the same
                                if(this.AllSlicesAreEmpty())
                                {
                                    // Empty carried slices are dropped, because moving them would
                                    // lay out the same table again.
                                    this.AssociatedTable.TableRowSlicesFromPreviousPage.Clear();
                                }
                                else
                                {
                                    // With no following row, a row of empty cells carries the
                                    // non-empty slices into the next fragment.
                                    TableRowLayoutBox emptyCellsRow = row.CreateFragmentWithEmptyCells();
                                    this.CreateNewFragment(emptyCellsRow);
                                }
                            }
                        }
                    }
                }

                // Width is the widest row. Height is a running sum over all measured rows, and
                // currentY follows it.
                desiredSize.Width = Math.Max(row.DesiredSize.Width, desiredSize.Width);
                desiredSize.Height += row.DesiredSize.Height;
                this.currentY = desiredSize.Height;

                // If the next sibling is another piece of the same table row, that piece starts
                // the next fragment.
                TableRowLayoutBox sliceFromNextBox = (TableRowLayoutBox)DocumentStructureCollection.GetNextSibling(row);
                if(sliceFromNextBox != null && row.AssociatedDocumentElement == sliceFromNextBox.AssociatedDocumentElement)
                {
                    this.ValidateTableContainsNotOnlySlices();
                    this.CreateNewFragment(sliceFromNextBox);
                    this.ValidateTableContainsNotOnlySlices();
                    break;
                }

                if (row.ShouldMoveToNextPage)
                {
                    // Invalidated so the row is measured again in the fragment it moves to.
                    row.InvalidateMeasure();
                    this.CreateNewFragment(row);

                    break;
                }
            }

            //NOTE: Here we must pass the new desired width as a parameter
            //this is cause from this point on we can consider the DesiredWidth property of the
            //table as null and we fail to calculate it correctly.
            if (!this.IsRemoved)
            {
                // Replaces the summed height with the height from RecalculateBoxSizes, which
                // counts regular rows only; this is skipped when the box was removed during the
                // loop.
                desiredSize.Height = this.RecalculateBoxSizes(desiredSize.Width);
            }

            collection.EnumerationStack.Pop();

            this.LastMeasuredSize = desiredSize;

            return desiredSize;
        }

        /// <summary>
        /// An empty slice list counts as all empty.
        /// </summary>
        private bool AllSlicesAreEmpty()
        {
            foreach(var slice in this.AssociatedTable.TableRowSlicesFromPreviousPage)
            {
                if(!slice.IsEmpty())
                {
                    return false;
                }

            }

            return true;
        }

        /// <summary>
        /// Runs three passes: cell heights from the grid, then regular row heights with their
        /// total, then cutting of overflowing row-spanning cells and width fixes. Returns the total
        /// height of the regular rows.
        /// </summary>
        private float RecalculateBoxSizes(float tableDesiredWidth)
        {
            this.AssociatedTable.RecalculateRowHeights(this, true);

            foreach (TableRowLayoutBox row in ChildLayoutBoxes)
            {
                foreach (TableCellLayoutBox cell in row.ChildLayoutBoxes)
                {
                    // A cell's height spans its grid rows; for example, GridRowIndex 3 with
                    // RowSpan 2 covers grid rows 3 and 4.
                    int rowIndex = cell.AssociatedTableCell.GridRowIndex;
                    int rowSpan = cell.AssociatedTableCell.RowSpan;
                    cell.SetDesiredSize(new SizeF(cell.DesiredSize.Width, AssociatedTable.CalculateCellHeight(rowIndex, rowSpan)), false);
                }
            }

            float result = 0;
            foreach (TableRowLayoutBox row in ChildLayoutBoxes)
            {
                if (!row.IsSlice)
                {
                    float cellsHeight = 0f;
                    // The flag turns true as soon as one cell without a row span is found, so the
                    // grid row height acts as a floor only for rows whose cells all span rows.
                    bool allCellsHaveRowSpan = false;

                    foreach(TableCellLayoutBox cell in row.ChildLayoutBoxes)
                    {
                        if(!cell.AssociatedTableCell.HasRowSpan)
                        {
                            cellsHeight = Math.Max(cell.DesiredSize.Height, cellsHeight);
                            allCellsHaveRowSpan = true;
                        }
                    }

                    // Row height is the tallest non-spanning cell plus the top and bottom spacing;
                    // for example, 20 + 2 + 3 = 25.
                    float height = cellsHeight + row.CalculateTopCellSpacing() + row.CalculateBottomCellSpacing();
                    if(!allCellsHaveRowSpan)
                    {
                        height = Math.Max(height, this.AssociatedTable.Grid.Rows[row.AssociatedTableRow.GridRowIndex].Height);
                    }

                    if(row.DesiredSize.Height != height)
                    {
                        row.SetDesiredSize(new SizeF(row.DesiredSize.Width, height), false);
                    }

                    // Only regular rows add to the total; slices share space with the rows around
                    // them.
                    result += row.DesiredSize.Height;
                }
            }

            float cellsOffsetFromRowTop = 0f;
            foreach (TableRowLayoutBox row in ChildLayoutBoxes)
            {
                // Space from this row's top to the table bottom. For example, a total of 100 with
                // 60 used by earlier rows leaves 40 for cells spanning down from here.
                float rowBottomBoundary = result - cellsOffsetFromRowTop;
                var rowSize = row.DesiredSize;
                this.DocumentCollection.EnumerationStack.Push(row);

                TableRowLayoutBox sliceBelow = null;
                foreach (TableCellLayoutBox cell in row.ChildLayoutBoxes)
                {
                    if(cell.AssociatedTableCell.HasRowSpan)
                    {
                        float availableCellHeight = rowBottomBoundary;
                        availableCellHeight -= row.CalculateTopCellSpacing();
                        // Uses the last child row's bottom spacing, because a spanning cell
                        // reaches the table's bottom edge.
                        availableCellHeight -= ((TableRowLayoutBox)ChildLayoutBoxes.Last).CalculateBottomCellSpacing();
                        // Both heights are rounded to two decimals so tiny float differences do
                        // not split a cell.
                        if(Math.Round(cell.DesiredSize.Height, 2) > Math.Round(availableCellHeight, 2))
                        {
                            // A cell without a continuation gets a new one linked after it. The
                            // new cell goes into a slice row that is created at most once per row
                            // and placed right after it.
                            if(cell.NextAssociatedBox == null)
                            {
                                TableCellLayoutBox nextCell = (TableCellLayoutBox)cell.CreateLayoutElement();
                                nextCell.LinkAfter(cell);
                                if(sliceBelow == null)
                                {
                                    sliceBelow = row.CreateSliceRow();
                                    this.DocumentCollection.AddSiblingAfter(row, sliceBelow);
                                }

                                // The table cell's FirstLayoutBox is read before the add and
                                // written back after, so it still points to the same box.
                                var contentBox = cell.AssociatedTableCell.FirstLayoutBox;
                                sliceBelow.ChildLayoutBoxes.Add(nextCell);
                                cell.AssociatedTableCell.FirstLayoutBox = contentBox;
                            }

                            // Content is pulled back from the continuation into this cell, then
                            // re-measured within the height limit; whatever does not fit stays for
                            // the continuation.
                            this.DocumentCollection.MoveBoxContent(cell.NextAssociatedBox, cell);
                            cell.NextAssociatedBox.MergedWithBox = null;
                            cell.InvalidateMeasure();

                            //measure only the non movable part
                            float measureHeight = availableCellHeight;
                            // Top-container mode is on only while the cell measures, and the
                            // desired size is then forced to exactly the height limit.
                            cell.SetIsTopContainer(true, measureHeight);

                            SizeF size = new SizeF(cell.DesiredSize.Width, measureHeight);
                            cell.Measure(size);
                            cell.SetIsTopContainer(false);
                            cell.SetDesiredSize(size, false);

                            // If the next sibling cell is another piece of the same table cell,
                            // its content moves into the continuation and the sibling is removed.
                            TableCellLayoutBox next = (TableCellLayoutBox)DocumentStructureCollection.GetNextSibling(cell);
                            if(next != null && cell.AssociatedTableCell == next.AssociatedTableCell)
                            {
                                this.DocumentCollection.MoveBoxContent(next, cell.NextAssociatedBox);
                                this.DocumentCollection.RemoveChild(next);
                            }
                        }
                    }
                }

                // The slice row is linked after its row, stored on the table for the next box and
                // detached from this box's children.
                if(sliceBelow != null)
                {
                    sliceBelow.LinkAfter(row);
                    this.AssociatedTable.TableRowSlicesFromPreviousPage.Add(sliceBelow);
                    this.DocumentCollection.DetachTableRowBox(sliceBelow);
                }
                this.DocumentCollection.EnumerationStack.Pop();

                if (!row.IsSlice)
                {
                    // A regular row narrower than the table is widened to the table width passed
                    // in.
                    if (row.DesiredSize.Width < tableDesiredWidth)
                    {
                        rowSize.Width = tableDesiredWidth;
                        row.InvalidateMeasure();
                    }
                }

                // Rows invalidated above, or by the cell work, get their size set directly.
                if(!row.IsMeasureValid)
                {
                    row.SetDesiredSize(rowSize, true);
                }

                if (!row.IsSlice)
                {
                    // Only regular rows move the offset that later rows use to compute their
                    // bottom boundary.
                    cellsOffsetFromRowTop += row.DesiredSize.Height;
                }
            }

            return result;
        }

        private void InsertTableRowSlices()
        {
            List<TableRowLayoutBox> tableRowSlices = this.AssociatedTable.TableRowSlicesFromPreviousPage;
            if (tableRowSlices.Count == 0)
            {
                return;
            }

            this.ValidateSlicesAreFromPreviousTableLayoutBox();

            // Slices produced by this same box are not put back into it.
            if (this == tableRowSlices[0].SliceFromTableLayoutBox)
            {
                return;
            }

            // Taking from the end and inserting each before the current first child keeps the
            // order. For [A,B,C], C is inserted first, then B, then A, giving A,B,C. The list ends
            // empty.
            while (tableRowSlices.Count > 0)
            {
                int lastSliceIndex = tableRowSlices.Count - 1;
                TableRowLayoutBox slice = tableRowSlices[lastSliceIndex];
                tableRowSlices.RemoveAt(lastSliceIndex);

                DocumentCollection.AddSiblingBefore(this.ChildLayoutBoxes.First, slice);
            }
        }

        private void InvalidateAffectedByRowSpanRows()
        {
            // Gathers the first and last grid row of every row-spanning cell.
            HashSet<int> rowSpanGridRowIndexes = new HashSet<int>();
			
			foreach (TableRowLayoutBox row in this.ChildLayoutBoxes)
            {
                foreach (TableCellLayoutBox cell in row.ChildLayoutBoxes)
                {
                    if (cell.AssociatedTableCell.HasRowSpan)
                    {
                        int gridRowIndex = cell.AssociatedTableCell.GridRowIndex;
                        int rowSpan = cell.AssociatedTableCell.RowSpan;

                        rowSpanGridRowIndexes.Add(gridRowIndex);
                        // For example, GridRowIndex 2 with RowSpan 3 adds 2 and 4; row 3 in
                        // between is not added and is not invalidated.
                        rowSpanGridRowIndexes.Add(gridRowIndex + rowSpan - 1);
                    }
                }
            }

            foreach (TableRowLayoutBox row in this.ChildLayoutBoxes)
            {
                if (rowSpanGridRowIndexes.Contains(row.AssociatedTableRow.GridRowIndex))
                {
                    row.InvalidateMeasure();
                }
            }
        }

        /// <summary>
        /// Chains every cell in reading order across all rows, and every row in order, as
        /// flow-ordered pairs; the first pair in each chain has a null predecessor.
        /// </summary>
        private void LinkPreviousNextRowsAndCells()
        {
            TableRowLayoutBox previousRow = null;
            TableCellLayoutBox previousCell = null;

            foreach (TableRowLayoutBox row in ChildLayoutBoxes)
            {
                foreach (TableCellLayoutBox cell in row.ChildLayoutBoxes)
                {
                    FlowOrderedLayoutBox.Pair(previousCell, cell);
                    previousCell = cell;
                }

                FlowOrderedLayoutBox.Pair(previousRow, row);
                previousRow = row;
            }
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            float yPos = 0;
            foreach (TableRowLayoutBox row in ChildLayoutBoxes)
            {
                row.Arrange(new RectangleF(0, (float)yPos, row.DesiredSize.Width, row.DesiredSize.Height));
                if (!row.IsSlice)
                {
                    // Slices do not advance Y, so a slice is placed at the same top as the regular
                    // row that follows it.
                    yPos += row.DesiredSize.Height;
                }
            }

            // Row positions changed, so cached grid coordinates are dropped.
            this.GridCoordinatesCache.Invalidate();
            return finalSize;
        }

        protected override void OnInvalidateMeasure()
        {
            base.OnInvalidateMeasure();
            // Child-derived data such as note boxes must be rebuilt after the layout changes.
            this.cache.Invalidate();
        }

        internal IEnumerable<NoteStartMarkerLayoutBox> GetChildNoteBoxes()
        {
            return this.cache.GetNoteLayoutBoxes();
        }
    }
}
