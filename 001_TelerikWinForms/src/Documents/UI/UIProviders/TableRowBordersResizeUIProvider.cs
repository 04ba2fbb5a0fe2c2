/*
 * Draws a horizontal resize thumb under each row of a table layout box, plus a mark line, and
 * turns a vertical drag of a thumb into a new row height. GetUIElementsOverride builds the thumbs
 * on its first call and returns the cached ones afterwards. ArrangeThumb places each thumb on its
 * row's bottom edge in view coordinates. The drag handlers move the thumb and mark line while
 * keeping a minimum row height. DragStarted must run before DragDelta and DragCompleted, because
 * it records the start position and resets the accumulated delta that they read. On completion the
 * drag distance and cell spacing are subtracted from the row's current height, and the result goes
 * to the document editor.
 */
namespace Telerik.WinForms.Documents.UI.UIProviders
{
    using System;
    using System.Collections.Generic;
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.UI.Layers;

    internal class TableRowBordersResizeUIProvider : TableBordersResizeUIProviderBase
    {
        public TableRowBordersResizeUIProvider(TableLayoutBox layoutBox)
            : base(layoutBox)
        {
        }

        /// <summary>
        /// Canvas top of the thumb when the current drag began. DragDelta uses it to stop the mark
        /// line rising more than the row's height minus RowMinHeight above that start.
        /// </summary>
        private double marklineTopOffset;

        /// <summary>
        /// Smallest allowed gap between a row's top and the dragged thumb, so a row can't be
        /// dragged shorter than this.
        /// </summary>
        private const double RowMinHeight = 20.0;

        /// <summary>
        /// Takes a pooled thumb and sizes it 2 high and as wide as the row. It ties the thumb to
        /// the row's first cell and to the row layout box, wires the drag handlers, and adds it to
        /// ResizeThumbs so later calls reuse it.
        /// </summary>
        private UIElement CreateRowResizeThumb(TableRowLayoutBox layoutBox)
        {
            var resizeThumb = CurrentUpdateContext.ObjectPool.CreateObject<ResizeThumb>(ObjectPool.PoolId.GeneralPool);
            resizeThumb.CellBox = this.GetFirstTableCellLayoutBox(layoutBox);
            resizeThumb.Height = 2;
            resizeThumb.Width = layoutBox.ControlBoundingRectangle.Width;
            resizeThumb.CursorType = System.Windows.Forms.Cursors.SizeNS;
            resizeThumb.IsLeftBorder = false;
            resizeThumb.Clip = null;

            this.AttachToThumbEvents(resizeThumb);
            resizeThumb.SetAssociatedLayoutBox(layoutBox);
            this.ResizeThumbs.Add(resizeThumb);

            return resizeThumb;
        }

        /// <summary>
        /// Returns the row's cell box flagged IsFirstChild, or null when the row is null or has no
        /// such cell. The drag handlers reach the table row through this cell's
        /// AssociatedTableCell.Row.
        /// </summary>
        private TableCellLayoutBox GetFirstTableCellLayoutBox(TableRowLayoutBox rowLayoutBox)
        {
            if (rowLayoutBox == null)
            {
                return null;
            }

            foreach (var lb in rowLayoutBox.ChildLayoutBoxes)
            {
                var tableCelLayoutBox = lb as TableCellLayoutBox;
                if (tableCelLayoutBox != null && tableCelLayoutBox.IsFirstChild)
                {
                    return tableCelLayoutBox;
                }
            }
            return null;
        }

        protected override IEnumerable<UIElement> GetUIElementsOverride(UILayerUpdateContext context)
        {
            // When no thumbs exist yet, one is created for each child of the table layout box;
            // otherwise the cached thumbs are yielded as they are.
            if (this.ResizeThumbs == null || this.ResizeThumbs.Count == 0)
            {
                foreach (var cellBox in this.TableLayoutBox.ChildLayoutBoxes)
                {
                    // Every child is cast to TableRowLayoutBox, so a child of any other type
                    // throws InvalidCastException.
                    TableRowLayoutBox rowLayoutBox = (TableRowLayoutBox)cellBox;

                    yield return CreateRowResizeThumb(rowLayoutBox);
                }
            }
            else
            {
                foreach (var resizeThumb in this.ResizeThumbs)
                {
                    yield return resizeThumb;
                }
            }

            // When no mark line exists yet, one is created from the current section box's bounds;
            // otherwise the existing one is yielded.
            if (this.MarkLine == null)
            {
                var markLine = CreateMarkLine(context.CurrentSectionBox.BoundingRectangle);
                yield return markLine;
            }
            else
            {
                yield return this.MarkLine;
            }
        }

        /// <summary>
        /// Puts the thumb at the row's bottom edge (top plus height) and subtracts the vertical
        /// scroll offset. Example: row top 100, height 30, ViewOffset.Y 40 gives canvas top 90.
        /// </summary>
        protected override void ArrangeThumb(ResizeThumb resizeThumb)
        {
            TableRowLayoutBox rowLayoutBox = resizeThumb.GetAssociatedLayoutBox() as TableRowLayoutBox;
            RectangleF rowLayoutBoxBoundingRectangle = rowLayoutBox.BoundingRectangle;
            resizeThumb.Width = rowLayoutBoxBoundingRectangle.Width;

            double thumbLeft = rowLayoutBoxBoundingRectangle.Left;
            double thumbTop = rowLayoutBoxBoundingRectangle.Top + rowLayoutBoxBoundingRectangle.Height;
            // For the last row the thumb is raised by half the table's cell spacing, so spacing 4
            // lifts it by 2, and its clip is removed.
            if (rowLayoutBox.IsLastChild)
            {
                double spacingOffset = this.TableLayoutBox.AssociatedTable.CellSpacing / 2;
                UIHelper.SetCanvasPosition(resizeThumb, thumbLeft, thumbTop - CurrentUpdateContext.ViewOffset.Y - spacingOffset);
                resizeThumb.Clip = null;
            }
            else
            {
                UIHelper.SetCanvasPosition(resizeThumb, thumbLeft, thumbTop - CurrentUpdateContext.ViewOffset.Y);
            }
        }

        /// <summary>
        /// Shifts each merged-cell rectangle left by this provider's BoundingRectangle X; Y, width
        /// and height are kept.
        /// </summary>
        protected override List<RectangleF> TransformOffsetRelativeToParentLayoutBox(List<RectangleF> mergedCellsBoundingRectangles)
        {
            var boundedRectangles = new List<RectangleF>();
            foreach (var rectangle in mergedCellsBoundingRectangles)
            {
                var newRectangle = rectangle;
                newRectangle.X -= this.BoundingRectangle.X;
                boundedRectangles.Add(newRectangle);
            }
            return boundedRectangles;
        }

        /// <summary>
        /// True only when the thumb's bottom lies inside the merged cell vertically: the thumb's
        /// bottom rounded up must be below the cell's bottom rounded down, and it must be past the
        /// cell's top. Example: thumb bottom 50.2 in a cell from 20 to 80 gives 51 &lt; 80 and 50.2
        /// &gt; 20, so true; a thumb bottom at 80 gives false.
        /// </summary>
        protected override bool IsResizeThumbInteresectsWith(RectangleF resizeThumbBoundingRectangle, RectangleF mergedCellBoundingRectangle)
        {
            if (Math.Ceiling(resizeThumbBoundingRectangle.Bottom) < Math.Floor(mergedCellBoundingRectangle.Bottom))
            {
                return resizeThumbBoundingRectangle.Bottom > mergedCellBoundingRectangle.Y;
            }
            return false;
        }

        protected override RectangleGeometry BuildClippingRectangle(RectangleF rect, double cellSpacingOffset, ResizeThumb thumb)
        {
            var clip = new RectangleGeometry();
            // Widens the clip by the spacing offset on each side and starts it 3 above the thumb,
            // ending at the thumb's bottom edge.
            clip.Rect = new Rect(rect.X - cellSpacingOffset, -3, rect.Width + cellSpacingOffset * 2, thumb.Height + 3);
            return clip;
        }

        protected override void ReleaseThumb(ResizeThumb resizeThumb)
        {
            // Handlers are detached before the base release, so a released thumb no longer drives
            // this provider.
            this.DetachFromThumbEvents(resizeThumb);

            base.ReleaseThumb(resizeThumb);
        }

        protected override void AttachToThumbEvents(ResizeThumb thumb)
        {
            thumb.DragStarted += this.RowResizeThumb_DragStarted;
            thumb.DragDelta += this.RowResizeThumb_DragDelta;
            thumb.DragCompleted += this.RowResizeThumb_DragCompleted;
            thumb.CursorType = System.Windows.Forms.Cursors.SizeNS;
        }

        protected override void DetachFromThumbEvents(ResizeThumb thumb)
        {
            thumb.DragStarted -= this.RowResizeThumb_DragStarted;
            thumb.DragDelta -= this.RowResizeThumb_DragDelta;
            thumb.DragCompleted -= this.RowResizeThumb_DragCompleted;
            thumb.CursorType = System.Windows.Forms.Cursors.Arrow;
        }

        /// <summary>
        /// Spans the mark line between VerticalResizeX1 and VerticalResizeX2 at the thumb's current
        /// top and shows it. It then sets MinCanvasTop to the row's control top, which DragDelta
        /// uses as its floor.
        /// </summary>
        private void RowResizeThumb_DragStarted(object sender, DragStartedEventArgs e)
        {
            ResizeThumb resizeThumb = (ResizeThumb)sender;
            var rowLayoutBox = resizeThumb.CellBox.AssociatedTableCell.Row.FirstLayoutBox;

            this.MarkLine.X1 = VerticalResizeX1;
            this.MarkLine.X2 = VerticalResizeX2;
            double topY = (double)resizeThumb.GetValue(Canvas.TopProperty);
            this.marklineTopOffset = topY;
            this.MarkLine.Y1 = this.MarkLine.Y2 = topY;

            this.MarkLine.Visibility = Telerik.WinControls.ElementVisibility.Visible;

            RectangleF tableBoundingRectangle = rowLayoutBox.ControlBoundingRectangle;
            resizeThumb.MinCanvasTop = tableBoundingRectangle.Top;
            resizeThumb.StartDragValue = Canvas.GetTop(resizeThumb);
            resizeThumb.ResizeThumbDrag = Canvas.GetTop(resizeThumb);
            // Reset so each drag measures only its own movement.
            resizeThumb.AccumulatedDelta = 0;
        }

        /// <summary>
        /// Example with ViewOffset.Y 0: StartDragValue 130, AccumulatedDelta -120 and MinCanvasTop
        /// 100 give 10, which is clamped up to 120.
        /// </summary>
        private void RowResizeThumb_DragDelta(object sender, DragDeltaEventArgs e)
        {
            ResizeThumb resizeThumb = (ResizeThumb)sender;
            resizeThumb.AccumulatedDelta += (float)e.VerticalChange;
            // The scroll offset is added once to the position here and then subtracted once
            // after clamping.
            double topY = resizeThumb.StartDragValue + resizeThumb.AccumulatedDelta + CurrentUpdateContext.ViewOffset.Y;
            topY = Math.Max(resizeThumb.MinCanvasTop + RowMinHeight, topY);
            topY = topY - CurrentUpdateContext.ViewOffset.Y;

            resizeThumb.SetValue(Canvas.TopProperty, topY);

            resizeThumb.ResizeThumbDrag = topY;
            // The mark line follows the thumb, but never rises above the start minus the row
            // height plus RowMinHeight. Example: start 130 and row height 30 give a floor of 120.
            this.MarkLine.Y1 = this.MarkLine.Y2 = Math.Max(this.marklineTopOffset - resizeThumb.CellBox.AssociatedTableCell.Row.FirstLayoutBox.ControlBoundingRectangle.Height + RowMinHeight, topY);
        }

        private void RowResizeThumb_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            ResizeThumb resizeThumb = (ResizeThumb)sender;
            this.MarkLine.Visibility = Telerik.WinControls.ElementVisibility.Collapsed;

            // Positive when the thumb moved up and negative when it moved down.
            double accumulatedDelta = resizeThumb.StartDragValue - resizeThumb.ResizeThumbDrag;

            var row = resizeThumb.CellBox.AssociatedTableCell.Row;
            var cellSpacingMultiplier = row.Table.CellSpacing;
            // The first and last grid rows use 1.5 times the cell spacing.
            if (row.GridRowIndex == 0 || row.GridRowIndex == row.Table.Rows.Count - 1)
            {
                cellSpacingMultiplier *= 1.5;
            }
            // Example: a middle row of height 30 with spacing 2, dragged down by 15, gives 30 - (2
            // - 15) = 43.
            float rowHeightOffset = row.FirstLayoutBox.ControlBoundingRectangle.Height;
            rowHeightOffset -= float.Parse((cellSpacingMultiplier + accumulatedDelta).ToString());

            this.ResizeRow(row, rowHeightOffset);
        }

        /// <summary>
        /// Sends the row and its new height to the document editor's ChangeTableRowHeight.
        /// </summary>
        private void ResizeRow(TableRow row, float newHeight)
        {
            this.CurrentUpdateContext.Presenter.Owner.DocumentEditor.ChangeTableRowHeight(row, newHeight);
        }
    }
}
