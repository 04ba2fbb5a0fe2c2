/*
 * Shared base for providers that show drag thumbs on a table's borders and a dashed guide line
 * while resizing. GetUIElements subscribes once to the table border grid's change event, then
 * hands element creation to a subclass. Arrange lets the subclass place each thumb, rewires its
 * events according to read-only mode and clips thumbs that cross merged cells. Redraw is forced
 * when the table is split into several layout boxes, when layout is not paged, when the table is
 * right-to-left or after the border grid has changed. The protected helpers bound how far a column
 * border may be dragged. ReleaseElements returns the thumbs to the pool and unsubscribes from the
 * grid.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.UI.TextBlocks;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
    internal abstract class TableBordersResizeUIProviderBase : IUIProvider
    {
        /// <summary>
        /// Margin by which the base clipping rectangle extends past the thumb's top and left edges.
        /// </summary>
        protected const double ResizeThumbClippingRectangleOffset = 4;
        protected const double ResizeThumbInnerControlMargin = -3;
        /// <summary>
        /// Set by the border grid change handler and cleared only on the first GetUIElements call;
        /// once set, IsInvalidated stays true.
        /// </summary>
        private bool isTableBorderGridInvalidated;
        /// <summary>
        /// Ensures the grid change event is subscribed only once per provider.
        /// </summary>
        private bool isInitialized;

        protected double HorizontalResizeY1 { get; private set; }

        protected double HorizontalResizeY2 { get; private set; }

        protected double VerticalResizeX1 { get; private set; }

        protected double VerticalResizeX2 { get; private set; }

        /// <summary>
        /// Thumbs created by subclasses. The list is set to null by ReleaseElements, so it is only
        /// usable between creation and release.
        /// </summary>
        protected List<ResizeThumb> ResizeThumbs { get; private set; }

        protected Line MarkLine { get; set; }

        protected UILayerUpdateContext CurrentUpdateContext { get; set; }

        public TableLayoutBox TableLayoutBox { get; protected set; }

        public RectangleF BoundingRectangle
        {
            get { return this.TableLayoutBox.BoundingRectangle; }
        }

        public bool IsRemoved
        {
            get
            {
                return this.TableLayoutBox.IsRemoved;
            }
        }

        public virtual IUILayer ContainingLayer { get; set; }

        public virtual bool IsInvalidated
        {
            get { return ShouldInvalidate(); }
        }

        protected TableBordersResizeUIProviderBase(TableLayoutBox layoutBox)
        {
            this.TableLayoutBox = layoutBox;
            this.ResizeThumbs = new List<ResizeThumb>();
        }

        /// <summary>
        /// One row layout box per table row is expected. A different count means the table is
        /// broken across layout boxes, and the provider then always reports itself invalid.
        /// </summary>
        private bool HasMultipleTableLayoutBoxes()
        {
            int rowCount = this.TableLayoutBox.AssociatedTable.Rows.Count;
            return rowCount != this.TableLayoutBox.ChildLayoutBoxes.Count;
        }

        private bool IsFlowLayoutMode()
        {
            return this.CurrentUpdateContext.Presenter.Owner.Document.LayoutMode != DocumentLayoutMode.Paged;
        }

        private bool IsFlowDirectionUnsupported()
        {
            return this.TableLayoutBox.AssociatedTable.FlowDirection == FlowDirection.RightToLeft;
        }

        private bool ShouldInvalidate()
        {
            return HasMultipleTableLayoutBoxes() || IsFlowLayoutMode() || this.isTableBorderGridInvalidated || IsFlowDirectionUnsupported();
        }

        public virtual IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
        {
            this.CurrentUpdateContext = context;
            // The grid is fetched with false both here and in ReleaseElements, so the same event
            // is subscribed and later unsubscribed.
            if (!this.isInitialized)
            {
                TableBorderGrid tableBordersGrid = this.TableLayoutBox.AssociatedTable.GetTableBorderGrid(false);
                tableBordersGrid.TableBordersGridChanged += new EventHandler(TableBordersResizeUIProvider_TableBordersGridChanged);
                this.isTableBorderGridInvalidated = false;
                this.isInitialized = true;
            }

            return GetUIElementsOverride(context);

        }

        /// <summary>
        /// Needs CurrentUpdateContext, so GetUIElements must already have run.
        /// </summary>
        public virtual void Arrange(UILayerUpdateContext uiLayerUpdateContext)
        {
            foreach (var resizeThumb in this.ResizeThumbs)
            {
                this.ArrangeThumb(resizeThumb);

                if (this.CurrentUpdateContext.Presenter.Owner.IsReadOnly)
                {
                    this.DetachFromThumbEvents(resizeThumb);
                }
                else
                {
                    // Detaching first keeps repeated Arrange passes from stacking duplicate
                    // handlers on the same thumb. In read-only mode the thumb is left with none,
                    // so it cannot resize.
                    this.DetachFromThumbEvents(resizeThumb);
                    this.AttachToThumbEvents(resizeThumb);
                }

                this.SetThumbClipping(resizeThumb);
            }
        }

        /// <summary>
        /// Left-border thumbs are never clipped. Other thumbs get a clip only if the table has
        /// merged cells that intersect them; otherwise any old clip is cleared.
        /// </summary>
        private void SetThumbClipping(ResizeThumb resizeThumb)
        {
            if (resizeThumb.IsLeftBorder)
            {
                return;
            }

            var mergedCellsBoundingRectangles = new List<RectangleF>();
            if (this.TryGetMergedCellsBoundingRectangles(out mergedCellsBoundingRectangles))
            {
                var mergedCellsBoundingRectanglesHolderRelativeToLayoutBox = TransformOffsetRelativeToParentLayoutBox(mergedCellsBoundingRectangles);

                this.ClipThumb(resizeThumb, this.GetIntersectedBoundingRectangles(resizeThumb, mergedCellsBoundingRectanglesHolderRelativeToLayoutBox));
            }
            else
            {
                resizeThumb.Clip = null;
            }
        }

        /// <summary>
        /// Collects the bounding rectangles of every cell spanning more than one row or column. It
        /// returns false when there are none, and the list is then empty rather than null.
        /// </summary>
        private bool TryGetMergedCellsBoundingRectangles(out List<RectangleF> mergedCellsBoundingRectangles)
        {
            mergedCellsBoundingRectangles = new List<RectangleF>();
            foreach (TableRowLayoutBox tableRowLayoutBox in this.TableLayoutBox.ChildLayoutBoxes)
            {
                foreach (TableCellLayoutBox cellLayout in tableRowLayoutBox.ChildLayoutBoxes)
                {
                    if (cellLayout.AssociatedTableCell.RowSpan > 1 || cellLayout.AssociatedTableCell.ColumnSpan > 1)
                    {
                        mergedCellsBoundingRectangles.Add(cellLayout.BoundingRectangle);
                    }
                }
            }

            return mergedCellsBoundingRectangles.Count > 0;
        }

        /// <summary>
        /// Deferred enumeration: the intersection test runs only when BuildClippingGeometry
        /// iterates the result.
        /// </summary>
        private IEnumerable<RectangleF> GetIntersectedBoundingRectangles(ResizeThumb thumb, List<RectangleF> mergedCellsBoundingRectangles)
        {
            foreach (var cellBoundingRectangle in mergedCellsBoundingRectangles)
            {
                RectangleF thumbBoundingRectangle = thumb.GetAssociatedLayoutBox().BoundingRectangle;
                if (this.IsResizeThumbInteresectsWith(thumbBoundingRectangle, cellBoundingRectangle))
                {
                    yield return cellBoundingRectangle;
                }
            }
        }

        private void ClipThumb(ResizeThumb thumb, IEnumerable<RectangleF> mergedCellsBoundingRectangles)
        {
            GeometryGroup geometry = BuildClippingGeometry(thumb, mergedCellsBoundingRectangles);
            // Child 0 is always the thumb's own rectangle, so a count of 1 means no merged cell
            // intersected and the clip is dropped.
            thumb.Clip = geometry.Children.Count > 1 ? geometry : null;
        }

        private GeometryGroup BuildClippingGeometry(ResizeThumb thumb, IEnumerable<RectangleF> mergedCellsBoundingRectangles)
        {
            GeometryGroup clippingGeometry = new GeometryGroup();
            var innterGeometry = new RectangleGeometry();
            // For a 10 x 20 thumb this is Rect(-4, -4, 14, 24), covering x from -4 to 10 and y
            // from -4 to 20 in the thumb's coordinates.
            innterGeometry.Rect = new Rect(-TableBordersResizeUIProviderBase.ResizeThumbClippingRectangleOffset, -TableBordersResizeUIProviderBase.ResizeThumbClippingRectangleOffset, thumb.Width + TableBordersResizeUIProviderBase.ResizeThumbClippingRectangleOffset, thumb.Height + TableBordersResizeUIProviderBase.ResizeThumbClippingRectangleOffset);
            clippingGeometry.Children.Add(innterGeometry);
            double cellSpacingOffset = this.TableLayoutBox.AssociatedTable.CellSpacing;
            foreach (var cellBoundingRectangle in mergedCellsBoundingRectangles)
            {
                // The subclass converts each intersecting merged cell into a clipping rectangle,
                // taking the table's cell spacing into account.
                var holderClippingGeometry = this.BuildClippingRectangle(cellBoundingRectangle, cellSpacingOffset, thumb);

                clippingGeometry.Children.Add(holderClippingGeometry);
            }

            return clippingGeometry;
        }

        protected abstract IEnumerable<UIElement> GetUIElementsOverride(UILayerUpdateContext context);

        protected abstract void ArrangeThumb(ResizeThumb resizeThumb);

        protected abstract void AttachToThumbEvents(ResizeThumb resizeThumb);

        protected abstract void DetachFromThumbEvents(ResizeThumb resizeThumb);

        protected abstract List<RectangleF> TransformOffsetRelativeToParentLayoutBox(List<RectangleF> mergedCellsBoundingRectangles);

        protected abstract bool IsResizeThumbInteresectsWith(RectangleF resizeThumbBoundingRectangle, RectangleF mergedCellBoundingRectangle);

        protected abstract RectangleGeometry BuildClippingRectangle(RectangleF rect, double cellSpacingOffset, ResizeThumb thumb);

        public virtual void UpdateUI(UILayerUpdateContext uiLayerUpdateContext)
        {
            
        }

        public virtual void ReleaseElements()
        {
            // Each thumb goes back to the general pool and its links are cleared before the list
            // itself is dropped.
            for (int i = 0; i < ResizeThumbs.Count; i++)
            {
                var thumb = ResizeThumbs[i];
                ReleaseThumb(thumb);                
            }
            ResizeThumbs = null;
            this.MarkLine = null;
            // A new delegate for the same method and instance compares equal, so this removes the
            // handler added in GetUIElements.
            this.TableLayoutBox.AssociatedTable.GetTableBorderGrid(false).TableBordersGridChanged -= new EventHandler(TableBordersResizeUIProvider_TableBordersGridChanged);
        }

        protected virtual void ReleaseThumb(ResizeThumb resizeThumb)
        {
            this.CurrentUpdateContext.ObjectPool.ReleaseObject(resizeThumb, ObjectPool.PoolId.GeneralPool);

            resizeThumb.CellBox = null;
            resizeThumb.SetAssociatedLayoutBox(null);
            resizeThumb.Clip = null;
            resizeThumb = null;
        }

        protected double CalculateMaxCanvasLeft(TableCell cell)
        {
            // A cell whose span reaches the last grid column has no right neighbour, so the drag
            // is unbounded.
            if (cell.GridColumnIndex + cell.ColumnSpan == cell.Row.Table.Grid.Columns.Count)
            {
                return double.MaxValue;
            }

            // For a cell at column 1 spanning 2 in a 5-column grid, the neighbour column is 3.
            // Every cell starting there limits the drag to its right edge minus its horizontal
            // padding, and the smallest such value wins.
            int neighborCellIndex = cell.GridColumnIndex + cell.ColumnSpan;
            double maxLeft = double.MaxValue;
            foreach (TableRow row in cell.Row.Table.Rows)
            {
                foreach (TableCell rowCell in row.Cells)
                {
                    if (rowCell.GridColumnIndex == neighborCellIndex)
                    {
                        maxLeft = Math.Min(maxLeft, rowCell.FirstLayoutBox.BoundingRectangle.Left + rowCell.FirstLayoutBox.BoundingRectangle.Width - rowCell.Padding.Horizontal);
                    }
                }
            }

            return maxLeft;
        }

        /// <summary>
        /// Lower drag bound for a border on the cell's right side. It starts from the cell's own
        /// left edge plus padding, then takes the largest such value among all cells ending at the
        /// same grid column. For a cell at column 0 spanning 2, that is column 1.
        /// </summary>
        protected double CalculateMinCanvasLeft(TableCell cell)
        {
            int cellColumnIndex = cell.GridColumnIndex + cell.ColumnSpan - 1;
            double minLeft = cell.FirstLayoutBox.BoundingRectangle.Left + cell.Padding.Horizontal;
            foreach (TableRow row in cell.Row.Table.Rows)
            {
                foreach (TableCell rowCell in row.Cells)
                {
                    if (rowCell.GridColumnIndex + rowCell.ColumnSpan - 1 == cellColumnIndex)
                    {
                        minLeft = Math.Max(minLeft, rowCell.FirstLayoutBox.BoundingRectangle.Left + rowCell.Padding.Horizontal);
                    }
                }
            }

            return minLeft;
        }

        /// <summary>
        /// Creates a collapsed, 1-pixel black dashed line from the dash pattern 1, 1, 1, 1, 1, 3,
        /// and stores it in MarkLine. It also records the viewport limits used when it is shown.
        /// </summary>
        protected Line CreateMarkLine(RectangleF viewPort)
        {
            this.MarkLine = new Line();
            this.MarkLine.Stroke = new System.Drawing.SolidBrush(Colors.Black);
            this.MarkLine.StrokeThickness = 1;
            this.MarkLine.Visibility = Telerik.WinControls.ElementVisibility.Collapsed;
            this.MarkLine.StrokeDashArray = new DoubleCollection();
            this.MarkLine.StrokeDashArray.Add(1);
            this.MarkLine.StrokeDashArray.Add(1);
            this.MarkLine.StrokeDashArray.Add(1);
            this.MarkLine.StrokeDashArray.Add(1);
            this.MarkLine.StrokeDashArray.Add(1);
            this.MarkLine.StrokeDashArray.Add(3);

            // Only the vertical limits are shifted by the view offset; the horizontal limits keep
            // the viewport's own coordinates.
            this.HorizontalResizeY1 = viewPort.Top - this.CurrentUpdateContext.ViewOffset.Y;
            this.HorizontalResizeY2 = viewPort.Bottom - this.CurrentUpdateContext.ViewOffset.Y;
            this.VerticalResizeX1 = viewPort.Left;
            this.VerticalResizeX2 = viewPort.Right;
            return MarkLine;
        }

        void TableBordersResizeUIProvider_TableBordersGridChanged(object sender, EventArgs e)
        {
            this.isTableBorderGridInvalidated = true;
        }
    }
}
