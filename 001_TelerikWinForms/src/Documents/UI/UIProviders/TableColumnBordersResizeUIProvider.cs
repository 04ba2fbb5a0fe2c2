/*
 * Gives a table vertical drag thumbs on its column borders, plus a mark line that follows the
 * drag, and turns each finished drag into new grid column widths. GetUIElementsOverride builds the
 * thumbs on its first enumeration, choosing one cell per grid column from
 * GetTableCellLayoutBoxesToAssociate, and reuses them afterwards through ResizeThumbs.
 * ArrangeThumb places each thumb over its cell's border. The three drag handlers run in order:
 * DragStarted records start values and limits on the thumb, DragDelta clamps and moves it, and
 * DragCompleted works out the widths and passes them to ResizeColumns.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
    class TableColumnBordersResizeUIProvider : TableBordersResizeUIProviderBase
    {
        public TableColumnBordersResizeUIProvider(TableLayoutBox layoutBox)
            : base(layoutBox)
        {
        }

        /// <summary>
        /// Thumbs are built only while ResizeThumbs is empty; because CreateColumnResizeThumb adds
        /// each thumb to that list as the lazy enumeration runs, later layer updates yield the
        /// cached thumbs instead of creating new ones.
        /// </summary>
        protected override IEnumerable<UIElement> GetUIElementsOverride(UILayerUpdateContext context)
        {
            if (this.ResizeThumbs.Count == 0)
            {
                foreach (TableCellLayoutBox cellLayoutBox in this.GetTableCellLayoutBoxes())
                {
                    // Only cells starting in grid column 0 get a left-border thumb, so the table's
                    // outer left edge is draggable as well as every right edge.
                    if (cellLayoutBox.AssociatedTableCell.GridColumnIndex == 0)
                    {
                        yield return this.CreateColumnResizeThumb(cellLayoutBox, true);
                    }

                    yield return this.CreateColumnResizeThumb(cellLayoutBox, false);
                }
            }
            else
            {
                foreach (ResizeThumb thumb in this.ResizeThumbs)
                {
                    yield return thumb;
                }
            }

            if (this.MarkLine == null)
            {
                // A mark line is created from the current section box's bounds only when none
                // exists yet.
                yield return this.CreateMarkLine(context.CurrentSectionBox.BoundingRectangle);
            }
            else
            {
                yield return this.MarkLine;
            }
        }

        private IEnumerable<TableCellLayoutBox> GetTableCellLayoutBoxes()
        {
            foreach (TableCellLayoutBox cellLayoutBox in this.GetTableCellLayoutBoxesToAssociate())
            {
                yield return cellLayoutBox;
            }
        }

        /// <summary>
        /// Buckets cell boxes by the last grid column they cover, so each bucket holds the cells
        /// whose right border lies on that column's right edge; a cell at column 1 spanning 2 goes
        /// to bucket 2. Columns where no cell ends stay empty and yield no box.
        /// </summary>
        private IEnumerable<TableCellLayoutBox> GetTableCellLayoutBoxesToAssociate()
        {
            int tableGridColumnsCount = this.TableLayoutBox.AssociatedTable.Grid.Columns.Count;
            List<List<TableCellLayoutBox>> allTableCellLayoutBoxes = new List<List<TableCellLayoutBox>>();
            for (int i = 0; i < tableGridColumnsCount; i++)
            {
                allTableCellLayoutBoxes.Add(new List<TableCellLayoutBox>());
            }

            foreach (TableRowLayoutBox tableRowLayoutBox in this.TableLayoutBox.ChildLayoutBoxes)
            {
                foreach (TableCellLayoutBox cellLayoutBox in tableRowLayoutBox.ChildLayoutBoxes)
                {
                    TableCell cell = cellLayoutBox.AssociatedTableCell;
                    int columnIndex = cell.GridColumnIndex + cell.ColumnSpan - 1;
                    allTableCellLayoutBoxes[columnIndex].Add(cellLayoutBox);
                }
            }

            foreach (List<TableCellLayoutBox> boxes in allTableCellLayoutBoxes)
            {
                if (boxes.Count == 0)
                {
                    continue;
                }

                // The narrowest cell in each bucket is chosen; OrderBy is stable, so ties go to
                // the cell from the earliest row.
                TableCellLayoutBox firstTableCellLayoutBox = boxes.OrderBy(c => c.AssociatedTableCell.ColumnSpan).First();
                yield return firstTableCellLayoutBox;
            }
        }

        private UIElement CreateColumnResizeThumb(TableCellLayoutBox cellLayoutBox, bool isLeft)
        {
            // Each thumb comes from the update context's general object pool, is 2 units wide and
            // as tall as the provider, and has its clip cleared.
            ResizeThumb thumb = this.CurrentUpdateContext.ObjectPool.CreateObject<ResizeThumb>(ObjectPool.PoolId.GeneralPool);
            thumb.CellBox = cellLayoutBox;
            thumb.Height = this.BoundingRectangle.Height;
            thumb.Width = 2.0;
            thumb.CursorType = Cursors.SizeWE;
            thumb.IsLeftBorder = isLeft;
            thumb.Clip = null;

            this.AttachToThumbEvents(thumb);
            thumb.SetAssociatedLayoutBox(cellLayoutBox);
            // Registering the thumb here is what lets GetUIElementsOverride reuse it on later
            // passes.
            this.ResizeThumbs.Add(thumb);
            return thumb;
        }

        /// <summary>
        /// Places the thumb half the cell spacing outside the cell's left or right edge, centring
        /// it in the gap between cells; with Left 100, Width 50 and spacing 4, a left thumb goes to
        /// 98 and a right thumb to 152. The top is shifted by the view's vertical offset.
        /// </summary>
        protected override void ArrangeThumb(ResizeThumb resizeThumb)
        {
            resizeThumb.Height = this.BoundingRectangle.Height;

            RectangleF cellRectangle = resizeThumb.GetAssociatedLayoutBox().ControlBoundingRectangle;

            double cellSpacingOffset = this.TableLayoutBox.AssociatedTable.CellSpacing / 2;

            double thumbLeft;

            if (resizeThumb.IsLeftBorder)
            {
                thumbLeft = cellRectangle.Left - cellSpacingOffset;
            }
            else
            {
                thumbLeft = cellRectangle.Left + cellRectangle.Width + cellSpacingOffset;
            }

            double thumbTop = this.BoundingRectangle.Top;

            UIHelper.SetCanvasPosition(resizeThumb, thumbLeft, thumbTop - this.CurrentUpdateContext.ViewOffset.Y);
        }

        /// <summary>
        /// Makes each rectangle's Y relative to this provider's top while leaving X untouched, and
        /// returns the results in a new list.
        /// </summary>
        protected override List<RectangleF> TransformOffsetRelativeToParentLayoutBox(List<RectangleF> mergedCellsBoundingRectangles)
        {
            List<RectangleF> transformedObjects = new List<RectangleF>();
            foreach (RectangleF boundingRectangle in mergedCellsBoundingRectangles)
            {
                RectangleF transformedBoundingRectangle = boundingRectangle;
                transformedBoundingRectangle.Y -= this.BoundingRectangle.Y;
                transformedObjects.Add(transformedBoundingRectangle);
            }

            return transformedObjects;
        }

        /// <summary>
        /// True only when the thumb's right edge falls strictly inside the cell's horizontal span;
        /// the Ceiling/Floor pair keeps a thumb that sits within a unit of the cell's own right
        /// edge from counting. Right 100 against a cell spanning 80–121 intersects; right 120.3
        /// gives 121 &lt; 121, which is false.
        /// </summary>
        protected override bool IsResizeThumbInteresectsWith(RectangleF resizeThumbBoundingRectangle, RectangleF mergedCellBoundingRectangle)
        {
            if (Math.Ceiling(resizeThumbBoundingRectangle.Right) < Math.Floor(mergedCellBoundingRectangle.Right))
            {
                return resizeThumbBoundingRectangle.Right > mergedCellBoundingRectangle.Left;
            }

            return false;
        }

        protected override RectangleGeometry BuildClippingRectangle(RectangleF rect, double cellSpacingOffset, ResizeThumb thumb)
        {
            RectangleGeometry clip = new RectangleGeometry();
            // The clip starts 3 units left of the thumb and reaches its right edge, and vertically
            // extends rect by cellSpacingOffset on each side: Y 10, height 20 and offset 2 give Y
            // 8, height 24.
            clip.Rect = (System.Drawing.RectangleF)new Rect(-3.0, rect.Y - cellSpacingOffset, thumb.Width + 3.0, rect.Height + cellSpacingOffset * 2);
            return clip;
        }

        protected override void ReleaseThumb(ResizeThumb resizeThumb)
        {
            // Handlers are removed before the base release, so the released thumb stops driving
            // this provider's drag logic.
            this.DetachFromThumbEvents(resizeThumb);
            base.ReleaseThumb(resizeThumb);
        }

        protected override void AttachToThumbEvents(ResizeThumb thumb)
        {
            thumb.DragStarted += this.ColumnResizeThumb_DragStarted;
            thumb.DragDelta += this.ColumnResizeThumb_DragDelta;
            thumb.DragCompleted += this.ColumnResizeThumb_DragCompleted;
            thumb.CursorType = Cursors.SizeWE;
        }

        protected override void DetachFromThumbEvents(ResizeThumb thumb)
        {
            thumb.DragStarted -= this.ColumnResizeThumb_DragStarted;
            thumb.DragDelta -= this.ColumnResizeThumb_DragDelta;
            thumb.DragCompleted -= this.ColumnResizeThumb_DragCompleted;
            thumb.CursorType = Cursors.Arrow;
        }

        private void ColumnResizeThumb_DragStarted(object sender, DragStartedEventArgs e)
        {
            ResizeThumb thumb = (ResizeThumb)sender;
            // The mark line starts at the thumb's current canvas Left and spans HorizontalResizeY1
            // to HorizontalResizeY2.
            MarkLine.X1 = MarkLine.X2 = (double)(thumb.GetValue(Canvas.LeftProperty));
            MarkLine.Y1 = this.HorizontalResizeY1;
            MarkLine.Y2 = this.HorizontalResizeY2;
            MarkLine.Visibility = ElementVisibility.Visible;
            RectangleF cellRectangle = thumb.CellBox.BoundingRectangle;
            TableCell associatedTableCell = thumb.CellBox.AssociatedTableCell;
            int columnIndex = associatedTableCell.GridColumnIndex;
            // mergedSpan is the last grid column the cell covers; columnIndex is its first.
            int mergedSpan = columnIndex + associatedTableCell.ColumnSpan - 1;

            double cellsWidthSum = 0;

            // Sums the spanned columns except the last; for a cell at column 1 spanning 3, columns
            // 1 and 2 are summed.
            for (int i = columnIndex; i < mergedSpan; i++)
            {
                cellsWidthSum += associatedTableCell.Row.Table.Grid.Columns[i].Width;
            }

            double minCanvasLeft;

            if (thumb.IsLeftBorder)
            {
                minCanvasLeft = double.MinValue;
            }
            else
            {
                // A right thumb can't go left of those earlier spanned columns, so a drag changes
                // only the last one; a left thumb has no lower bound.
                minCanvasLeft = Math.Max(cellRectangle.Left + cellsWidthSum, CalculateMinCanvasLeft(associatedTableCell));
            }

            double maxCanvasLeft;

            // When a column follows the cell, the right limit is the cell's right edge plus that
            // column's width, capped by CalculateMaxCanvasLeft; with no following column the limit
            // is unbounded.
            if (mergedSpan + 1 < associatedTableCell.Row.Table.Grid.Columns.Count)
            {
                maxCanvasLeft = Math.Min(cellRectangle.Left + cellRectangle.Width
                                        + associatedTableCell.Row.Table.Grid.Columns[mergedSpan + 1].Width, CalculateMaxCanvasLeft(associatedTableCell));

                if (thumb.IsLeftBorder)
                {
                    // A left thumb is instead capped at the cell's right edge minus its horizontal
                    // padding, and its resized column becomes column 0.
                    maxCanvasLeft = cellRectangle.Left + cellRectangle.Width - associatedTableCell.Padding.Horizontal;
                    mergedSpan = 0;
                }
            }
            else
            {
                maxCanvasLeft = double.MaxValue;
            }

            thumb.MinCanvasLeft = minCanvasLeft;
            thumb.MaxCanvasLeft = maxCanvasLeft;
            thumb.LeftColumnIndex = mergedSpan;
            thumb.StartDragValue = Canvas.GetLeft(thumb);
            thumb.ResizeThumbDrag = Canvas.GetLeft(thumb);
            thumb.LeftColumnWidth = associatedTableCell.Row.Table.Grid.Columns[mergedSpan].Width;
            // Resetting AccumulatedDelta and both position values makes each drag start from the
            // thumb's present position.
            thumb.AccumulatedDelta = 0;

            if (mergedSpan < associatedTableCell.Row.Table.Grid.Columns.Count - 1)
            {
                // RightColumnWidth is updated only when a next column exists; otherwise the thumb
                // keeps whatever value it already held.
                thumb.RightColumnWidth = associatedTableCell.Row.Table.Grid.Columns[mergedSpan + 1].Width;
            }
        }

        private void ColumnResizeThumb_DragDelta(object sender, DragDeltaEventArgs e)
        {
            ResizeThumb thumb = (ResizeThumb)sender;

            // Deltas are summed and added to the start position each time.
            thumb.AccumulatedDelta += (float)e.HorizontalChange;

            double translatedCanvasLeft = thumb.StartDragValue + thumb.AccumulatedDelta;

            // The position is kept at least MinWidth right of MinCanvasLeft and at least MinWidth
            // left of MaxCanvasLeft.
            translatedCanvasLeft = Math.Max(thumb.MinCanvasLeft + TableGridMeasurer.DefaultCellMinMaxWidths.MinWidth, translatedCanvasLeft);

            translatedCanvasLeft = Math.Min(translatedCanvasLeft, thumb.MaxCanvasLeft - TableGridMeasurer.DefaultCellMinMaxWidths.MinWidth);

            thumb.SetValue(Canvas.LeftProperty, translatedCanvasLeft);

            thumb.ResizeThumbDrag = translatedCanvasLeft;

            MarkLine.X1 = MarkLine.X2 = thumb.ResizeThumbDrag;
        }

        private void ColumnResizeThumb_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            ResizeThumb thumb = (ResizeThumb)sender;
            MarkLine.Visibility = ElementVisibility.Collapsed;

            // A positive changeValue means the thumb moved left; for a right thumb from 300 to 280
            // it is 20, so widths 100 and 60 become 80 and 80.
            double changeValue = thumb.StartDragValue - thumb.ResizeThumbDrag;

            if (thumb.IsLeftBorder)
            {
                // For the outer left border the sign is flipped, so dragging that edge left widens
                // column 0.
                changeValue = -changeValue;
            }

            float leftColumnWidth = thumb.LeftColumnWidth - (float.Parse(changeValue.ToString()));
            float rightColumnWidth = thumb.RightColumnWidth + (float.Parse(changeValue.ToString()));
            Table table = thumb.CellBox.AssociatedTableCell.Row.Table;
            int? secondColIndex = thumb.LeftColumnIndex + 1;

            // The neighbour column is dropped when it doesn't exist or the thumb is a left border,
            // so only one column is resized.
            if (secondColIndex >= table.Grid.Columns.Count || thumb.IsLeftBorder)
            {
                secondColIndex = null;
            }

            this.ResizeColumns(table, thumb.LeftColumnIndex, leftColumnWidth, secondColIndex, rightColumnWidth);
        }

        /// <summary>
        /// A RadRichTextBox editor gets its own single-column or two-column resize call; any other
        /// editor has both ResizeTableColumn calls wrapped in one UndoGroupScope, named with the
        /// localized command string, so they undo as a single step.
        /// </summary>
        private void ResizeColumns(Table table, int firstColIndex, float firstColWidth, int? secondColIndex, float secondColWidth)
        {
            IDocumentEditorPresenterContainer container = this.CurrentUpdateContext.Presenter.Owner;
            RadRichTextBox owner = container.DocumentEditor as RadRichTextBox;
            if (owner != null)
            {
                if (secondColIndex == null)
                {
                    owner.ResizeTableColumn(table, firstColIndex, firstColWidth);
                    return;
                }

                owner.ResizeTableColumns(table, firstColIndex, firstColWidth, secondColIndex.Value, secondColWidth);
                return;
            }

            using (UndoGroupScope cmd = new UndoGroupScope(container.Document, LocalizationManager.GetString("Documents_Commands_ChangeTableGridColumnWidthCommand_Name")))
            {
                container.DocumentEditor.ResizeTableColumn(table, firstColIndex, firstColWidth);
                if (secondColIndex != null)
                {
                    container.DocumentEditor.ResizeTableColumn(table, secondColIndex.Value, secondColWidth);
                }
            }
        }
    }
}
