/*
 * Builds and positions the UI elements that draw a table's borders. CreateUIElements turns a cell
 * or table layout box into border elements taken from the table's border grid. It reuses a cached
 * element for each grid item and always appends one shared sentinel element. Callers then link
 * elements to layout boxes, and UpdateUIElement places each element on the canvas. It picks a
 * routine by whether the grid item is a table border, whether the table has cell spacing, and the
 * item's kind. A border-grid change marks every cached element invalid; ReleaseUIElement returns
 * single elements to the pool, and ReleaseElements detaches from the grid event.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
    internal class TableBordersUIProvider : RadObject, IUIProvider
    {
        /// <summary>
        /// Attached property that links a border element back to the provider that created it; the
        /// two static helpers below read and write it, and release sets it back to null.
        /// </summary>
        internal readonly static RadProperty AssociatedTableBordersUIProviderProperty = RadProperty.RegisterAttached("AssociatedTableBordersUIProvider", typeof(TableBordersUIProvider), typeof(TableBordersUIProvider), new RadPropertyMetadata((PropertyChangedCallback)null));

        internal static TableBordersUIProvider GetAssociatedTableBordersUIProvider(TableBorderUIElement element)
        {
            return (TableBordersUIProvider)element.GetValue(TableBordersUIProvider.AssociatedTableBordersUIProviderProperty);
        }

        internal static void SetAssociatedTableBordersUIProvider(TableBorderUIElement element, TableBordersUIProvider bordersUIProvider)
        {
            element.SetValue(TableBordersUIProvider.AssociatedTableBordersUIProviderProperty, bordersUIProvider);
        }

        /// <summary>
        /// Created once per provider and appended to every list CreateElementsFormGridItems
        /// returns, so all results share this one instance.
        /// </summary>
        private SentinelTableBorderUIElement SentinelBorderElement;
        /// <summary>
        /// Plain grid item used only as the dictionary key under which the sentinel element is
        /// cached.
        /// </summary>
        private BorderGridItemBase SentinelBorderGridItem;

        public Table Table { get; private set; }
        public TableLayoutBox AssociatedTableLayoutBox { get; private set; }
        /// <summary>
        /// Records which layout boxes each element is drawn for; the cell-spacing update routines
        /// read the first box from here, so an element must be associated before it is updated on
        /// that path.
        /// </summary>
        private Dictionary<TableBorderUIElement, HashSet<LayoutBox>> BorderElementsToLayoutBoxes { get; set; }
        /// <summary>
        /// Cache with one element per grid item, so repeated creation calls for the same cell or
        /// table return the same instances; ReleaseUIElement removes entries.
        /// </summary>
        private Dictionary<BorderGridItemBase, TableBorderUIElement> BorderItemToBorderUIElement { get; set; }

        public TableBordersUIProvider(TableLayoutBox tableLayoutBox)
        {
            this.AssociatedTableLayoutBox = tableLayoutBox;
            this.Table = tableLayoutBox.AssociatedTable;
            this.BorderElementsToLayoutBoxes = new Dictionary<TableBorderUIElement, HashSet<LayoutBox>>();
            this.BorderItemToBorderUIElement = new Dictionary<BorderGridItemBase, TableBorderUIElement>();
            this.SentinelBorderElement = new SentinelTableBorderUIElement();
            this.SentinelBorderGridItem = new BorderGridItemBase();
            // Must be paired with ReleaseElements, which unsubscribes from the same grid call;
            // while subscribed, the grid's event keeps this provider reachable.
            this.Table.GetTableBorderGrid(false).TableBordersGridChanged += this.BordersGrid_TableBordersGridChanged;
        }

        /// <summary>
        /// Dispatches on the box's runtime type; any other box type throws ArgumentException, and a
        /// null box reaches box.GetType() and throws NullReferenceException.
        /// </summary>
        public IEnumerable<TableBorderUIElement> CreateUIElements(LayoutBox box, ObjectPool pool)
        {
            if (box is TableCellLayoutBox)
            {
                return this.CreateUIElementsForCell((TableCellLayoutBox)box, pool);
            }
            else if (box is TableLayoutBox)
            {
                return this.CreateUIElementsForTable((TableLayoutBox)box, pool);
            }
            else
            {
                throw new ArgumentException("Unexpected type: " + box.GetType().Name);
            }
        }

        private IEnumerable<TableBorderUIElement> CreateUIElementsForCell(TableCellLayoutBox cellBox, ObjectPool pool)
        {
            TableCell tableCell = cellBox.AssociatedTableCell;
            TableBorderGrid borderGrid = this.Table.GetTableBorderGrid(true);
            // Only the grid items touching this cell are turned into elements.
            IEnumerable<BorderGridItemBase> gridItems = borderGrid.GetBorderItemsForCell(tableCell);

            return this.CreateElementsFormGridItems(pool, gridItems);
        }

        private IEnumerable<TableBorderUIElement> CreateUIElementsForTable(TableLayoutBox tableBox, ObjectPool pool)
        {
            TableBorderGrid borderGrid = this.Table.GetTableBorderGrid(true);
            // Table-level items come from the same grid as the cell items, so both paths share the
            // cache.
            IEnumerable<BorderGridItemBase> gridItems = borderGrid.GetBorderItemsForTable();

            return this.CreateElementsFormGridItems(pool, gridItems);
        }

        /// <summary>
        /// For each grid item, returns the cached element or asks the factory for a new one and
        /// caches it. A null from the factory is neither added nor cached, so that item is tried
        /// again on the next call. Example: one cached item and one new item give a list of three:
        /// the cached element, the new one, then the sentinel.
        /// </summary>
        private IEnumerable<TableBorderUIElement> CreateElementsFormGridItems(ObjectPool pool, IEnumerable<BorderGridItemBase> gridItems)
        {
            List<TableBorderUIElement> result = new List<TableBorderUIElement>();
            foreach (BorderGridItemBase gridItem in gridItems)
            {
                if (this.BorderItemToBorderUIElement.ContainsKey(gridItem))
                {   
                    result.Add(this.BorderItemToBorderUIElement[gridItem]);
                }
                else
                {
                    TableBorderUIElement element = TableBorderFactory.CreateElement(gridItem, pool);
                    if (element != null)
                    {
                        this.BorderItemToBorderUIElement[gridItem] = element;
                        // Setting the grid item, validity and provider link here lets
                        // UpdateUIElement and ReleaseUIElement find them later.
                        element.AssociatedBorderGridItem = gridItem;
                        element.IsValid = true;
                        Model.ExtensionMethods.SetAssociatedTableBordersUIProvider(element, this);
                        result.Add(element);
                    }
                }
            }

            // Re-registered on every call because ReleaseUIElement may have removed the sentinel's
            // cache entry, cleared its grid item and marked it invalid.
            this.SetupSentinelBorderElement();
            result.Add(this.SentinelBorderElement);

            return result;
        }

        /// <summary>
        /// Restores the sentinel's cache entry, grid item, validity and provider link; safe to
        /// repeat since each step overwrites.
        /// </summary>
        private void SetupSentinelBorderElement()
        {
            this.BorderItemToBorderUIElement[SentinelBorderGridItem] = this.SentinelBorderElement;
            this.SentinelBorderElement.AssociatedBorderGridItem = SentinelBorderGridItem;
            this.SentinelBorderElement.IsValid = true;
            Model.ExtensionMethods.SetAssociatedTableBordersUIProvider(this.SentinelBorderElement, this);
        }

        /// <summary>
        /// Returns the live HashSet rather than a copy, so later associate or unassociate calls
        /// show through; unknown elements get an empty sequence.
        /// </summary>
        public IEnumerable<LayoutBox> GetAssociatedLayoutBoxesForUIElement(TableBorderUIElement element)
        {
            if (this.BorderElementsToLayoutBoxes.ContainsKey(element))
            {
                return this.BorderElementsToLayoutBoxes[element];
            }

            return Enumerable.Empty<LayoutBox>();
        }

        /// <summary>
        /// False both for elements never associated and for ones whose set was emptied by the
        /// unassociate methods.
        /// </summary>
        public bool HasAssociatedLayoutBoxes(TableBorderUIElement element)
        {
            if (this.BorderElementsToLayoutBoxes.ContainsKey(element))
            {
                return this.BorderElementsToLayoutBoxes[element].Count > 0;
            }

            return false;
        }

        /// <summary>
        /// Creates the set on first use; adding the same box twice leaves one entry because HashSet
        /// ignores duplicates.
        /// </summary>
        public void AssociateUIElementWithBox(TableBorderUIElement element, LayoutBox layoutBox)
        {
            if(!this.BorderElementsToLayoutBoxes.ContainsKey(element))
            {
                this.BorderElementsToLayoutBoxes[element] = new HashSet<LayoutBox>();
            }

            this.BorderElementsToLayoutBoxes[element].Add(layoutBox);
        }

        /// <summary>
        /// The element must have been associated before; otherwise the dictionary indexer throws
        /// KeyNotFoundException.
        /// </summary>
        public void UnassociateUIElementWithBox(TableBorderUIElement element, LayoutBox layoutBox)
        {
            this.BorderElementsToLayoutBoxes[element].Remove(layoutBox);
        }

        /// <summary>
        /// Empties the set but keeps the key, so HasAssociatedLayoutBoxes then returns false; the
        /// same indexer precondition applies.
        /// </summary>
        public void UnassociateUIElementWithAllBoxes(TableBorderUIElement element)
        {
            this.BorderElementsToLayoutBoxes[element].Clear();
        }

        /// <summary>
        /// The cache entry is removed by the element's grid item before that item is nulled. In the
        /// other order, Remove would get null, which Dictionary rejects with ArgumentNullException.
        /// The element loses its box links and provider link and goes back to the general pool.
        /// </summary>
        public void ReleaseUIElement(TableBorderUIElement element, ObjectPool pool)
        {
            this.BorderItemToBorderUIElement.Remove(element.AssociatedBorderGridItem);
            element.AssociatedBorderGridItem = null;
            element.IsValid = false;
            Model.ExtensionMethods.SetAssociatedTableBordersUIProvider(element, null);

            this.BorderElementsToLayoutBoxes.Remove(element);
            pool.ReleaseObject(element, ObjectPool.PoolId.GeneralPool);
        }

        /// <summary>
        /// The sentinel is handled first because its grid item is a plain BorderGridItemBase. The
        /// casts below expect the factory to have built an element kind matching the grid item; a
        /// mismatch throws InvalidCastException. Grid items of any other kind leave the element
        /// untouched.
        /// </summary>
        public void UpdateUIElement(TableBorderUIElement element, PointF ViewOffset)
        {
            if (element is SentinelTableBorderUIElement)
            {
                this.UpdateSentinelUIElement((SentinelTableBorderUIElement)element, ViewOffset);
                return;
            }

            BorderGridItemBase gridItem = element.AssociatedBorderGridItem;
            if (gridItem.IsTableBorder)
            {
                if (gridItem is HorizontalBorderGridItem)
                {
                    this.UpdateTableHorizontalUIElement((HorizontalBorderGridItem)gridItem, (HorizontalTableBorderUIElement)element, ViewOffset);
                }
                else if (gridItem is VerticalBorderGridItem)
                {
                    this.UpdateTableVerticalUIElement((VerticalBorderGridItem)gridItem, (VerticalTableBorderUIElement)element, ViewOffset);
                }
                else if (gridItem is CrossBorderGridItem)
                {
                    this.UpdateTableCrossUIElement((CrossBorderGridItem)gridItem, (CrossTableBorderUIElement)element, ViewOffset);
                }
            }
            else
            {
                // Cell borders with cell spacing are placed against the rounded edges of their own
                // cell box. Without spacing they are placed from the shared grid coordinates.
                if (this.Table.HasCellSpacing)
                {
                    if (gridItem is HorizontalBorderGridItem)
                    {
                        this.UpdateCellHorizontalUIElementWithCellSpacing((HorizontalBorderGridItem)gridItem, (HorizontalTableBorderUIElement)element, ViewOffset);
                    }
                    else if (gridItem is VerticalBorderGridItem)
                    {
                        this.UpdateCellVerticalUIElementWithCellSpacing((VerticalBorderGridItem)gridItem, (VerticalTableBorderUIElement)element, ViewOffset);
                    }
                    else if (gridItem is CrossBorderGridItem)
                    {
                        this.UpdateCellCrossUIElementWithCellSpacing((CrossBorderGridItem)gridItem, (CrossTableBorderUIElement)element, ViewOffset);
                    }
                }
                else
                {
                    if (gridItem is HorizontalBorderGridItem)
                    {
                        this.UpdateCellHorizontalUIElement((HorizontalBorderGridItem)gridItem, (HorizontalTableBorderUIElement)element, ViewOffset);
                    }
                    else if (gridItem is VerticalBorderGridItem)
                    {
                        this.UpdateCellVerticalUIElement((VerticalBorderGridItem)gridItem, (VerticalTableBorderUIElement)element, ViewOffset);
                    }
                    else if (gridItem is CrossBorderGridItem)
                    {
                        this.UpdateCellCrossUIElement((CrossBorderGridItem)gridItem, (CrossTableBorderUIElement)element, ViewOffset);
                    }
                }
            }
        }

        /// <summary>
        /// Only moves the sentinel to the centre of the table's bounding rectangle; its size is
        /// never updated.
        /// </summary>
        private void UpdateSentinelUIElement(SentinelTableBorderUIElement element, PointF ViewOffset)
        {
            var view = element;

            Canvas.SetTop(view, this.AssociatedTableLayoutBox.ControlBoundingRectangle.Center.Y - ViewOffset.Y);
            Canvas.SetLeft(view, this.AssociatedTableLayoutBox.ControlBoundingRectangle.Center.X - ViewOffset.X);
        }

        /// <summary>
        /// Places a cross piece at a corner of the first associated cell box; First() throws
        /// InvalidOperationException if no box is associated. Example: a cell at grid row 2 uses
        /// its top edge for a cross item in row 2, and its bottom edge for one in row 3; columns
        /// pick left or right the same way.
        /// </summary>
        private void UpdateCellCrossUIElementWithCellSpacing(CrossBorderGridItem crossItem, CrossTableBorderUIElement element, PointF ViewOffset)
        {
            TableCellLayoutBox layoutBox = (TableCellLayoutBox)this.GetAssociatedLayoutBoxesForUIElement(element).First();

            RectangleF cellBoundingRectangle = layoutBox.ControlBoundingRectangle;
            RectangleF roundedCellBoundingRectangle = cellBoundingRectangle.GetRoundedCopy();

            float top = layoutBox.AssociatedTableCell.GridRowIndex == crossItem.RowIndex ?
                roundedCellBoundingRectangle.Top :
                roundedCellBoundingRectangle.Bottom;

            float left = layoutBox.AssociatedTableCell.GridColumnIndex == crossItem.ColumnIndex ?
                roundedCellBoundingRectangle.Left :
                roundedCellBoundingRectangle.Right;

            element.UpdateSize(crossItem.HorizontalSize, crossItem.VerticalSize);
            // Both flags are reset here, whereas the no-spacing path derives them from the cached
            // row range.
            element.IsOnFirstRowBox = false; element.IsOnLastRowBox = false;

            Canvas.SetTop(element, top - ViewOffset.Y);
            Canvas.SetLeft(element, left - ViewOffset.X);
        }

        /// <summary>
        /// The border is as thick as the grid item's border and as tall as the rounded cell. It
        /// sits on the cell's left edge when the column indexes match, and on the right edge
        /// otherwise.
        /// </summary>
        private void UpdateCellVerticalUIElementWithCellSpacing(VerticalBorderGridItem verticalItem, VerticalTableBorderUIElement element, PointF ViewOffset)
        {
            TableCellLayoutBox layoutBox = (TableCellLayoutBox)this.GetAssociatedLayoutBoxesForUIElement(element).First();
            RectangleF cellRectangle = layoutBox.ControlBoundingRectangle.GetRoundedCopy();

            float left = layoutBox.AssociatedTableCell.GridColumnIndex == verticalItem.ColumnIndex ?
                cellRectangle.Left :
                cellRectangle.Right;

            element.UpdateSize(verticalItem.Border.Thickness, cellRectangle.Height);
            Canvas.SetTop(element, cellRectangle.Top - ViewOffset.Y);
            Canvas.SetLeft(element, left - ViewOffset.X);
        }

        /// <summary>
        /// Mirror of the vertical case: as wide as the rounded cell, at its top edge when the row
        /// indexes match, or at its bottom edge otherwise.
        /// </summary>
        private void UpdateCellHorizontalUIElementWithCellSpacing(HorizontalBorderGridItem horizontalItem, HorizontalTableBorderUIElement element, PointF ViewOffset)
        {
            TableCellLayoutBox layoutBox = (TableCellLayoutBox)this.GetAssociatedLayoutBoxesForUIElement(element).First();
            RectangleF cellRectangle = layoutBox.ControlBoundingRectangle.GetRoundedCopy();

            float top = layoutBox.AssociatedTableCell.GridRowIndex == horizontalItem.RowIndex ?
                cellRectangle.Top :
                cellRectangle.Bottom;

            element.UpdateSize(cellRectangle.Width, horizontalItem.Border.Thickness);
            Canvas.SetTop(element, top - ViewOffset.Y);
            Canvas.SetLeft(element, cellRectangle.Left - ViewOffset.X);
        }

        /// <summary>
        /// Position comes from the table's cached grid coordinates plus the table box's origin.
        /// Example: with FirstRowIndex 3 and LastRowIndex 5, a cross item in row 3 is flagged
        /// first, row 5 last, and row 4 neither.
        /// </summary>
        private void UpdateCellCrossUIElement(CrossBorderGridItem crossBorderGridItem, CrossTableBorderUIElement element, PointF ViewOffset)
        {
            TableGridCoordinatesCache gridCoordinates = this.AssociatedTableLayoutBox.GridCoordinatesCache;

            element.IsOnFirstRowBox = crossBorderGridItem.RowIndex <= gridCoordinates.FirstRowIndex;
            element.IsOnLastRowBox = crossBorderGridItem.RowIndex >= gridCoordinates.LastRowIndex;

            element.UpdateSize(crossBorderGridItem.HorizontalSize, crossBorderGridItem.VerticalSize);

            float rowTop = gridCoordinates.RowCoordinates[crossBorderGridItem.RowIndex] + this.AssociatedTableLayoutBox.ControlBoundingRectangle.Y;
            float columnLeft = gridCoordinates.ColumnCoordinates[crossBorderGridItem.ColumnIndex] + this.AssociatedTableLayoutBox.ControlBoundingRectangle.X;

            Canvas.SetTop(element, rowTop - ViewOffset.Y);
            Canvas.SetLeft(element, columnLeft - ViewOffset.X);
        }

        private void UpdateCellHorizontalUIElement(HorizontalBorderGridItem horizontalItem, HorizontalTableBorderUIElement element, PointF ViewOffset)
        {
            TableGridCoordinatesCache gridCoordinates = this.AssociatedTableLayoutBox.GridCoordinatesCache;
            // Spans ColumnSpan columns, so the coordinate array needs an entry at ColumnIndex +
            // ColumnSpan. Example: column coordinates 0, 50, 120 with ColumnIndex 0 and ColumnSpan
            // 2 give width 120. Math.Abs keeps the width positive if coordinates decrease along
            // the column index.
            float width = Math.Abs(gridCoordinates.ColumnCoordinates[horizontalItem.ColumnIndex + horizontalItem.ColumnSpan] - gridCoordinates.ColumnCoordinates[horizontalItem.ColumnIndex]);

            element.UpdateSize(width, horizontalItem.Border.Thickness);

            float top = gridCoordinates.RowCoordinates[horizontalItem.RowIndex] + this.AssociatedTableLayoutBox.ControlBoundingRectangle.Y;
            float left = gridCoordinates.ColumnCoordinates[horizontalItem.ColumnIndex] + this.AssociatedTableLayoutBox.ControlBoundingRectangle.X;

            // In right-to-left tables the coordinate at ColumnIndex marks the border's right end,
            // so the width is subtracted to get its left edge.
            if (this.Table.FlowDirection == FlowDirection.RightToLeft)
            {
                left -= width;
            }

            Canvas.SetTop(element, top - ViewOffset.Y);
            Canvas.SetLeft(element, left - ViewOffset.X);
        }

        private void UpdateCellVerticalUIElement(VerticalBorderGridItem verticalItem, VerticalTableBorderUIElement element, PointF ViewOffset)
        {
            TableGridCoordinatesCache gridCoordinates = this.AssociatedTableLayoutBox.GridCoordinatesCache;
            // Example: row coordinates 0, 30, 75 with RowIndex 1 and RowSpan 1 give height 45 and
            // a top of 30 plus the table box's Y.
            float height = gridCoordinates.RowCoordinates[verticalItem.RowIndex + verticalItem.RowSpan] - gridCoordinates.RowCoordinates[verticalItem.RowIndex];

            element.UpdateSize(verticalItem.Border.Thickness, height);

            float top = gridCoordinates.RowCoordinates[verticalItem.RowIndex] + this.AssociatedTableLayoutBox.ControlBoundingRectangle.Y;
            float left = gridCoordinates.ColumnCoordinates[verticalItem.ColumnIndex] + this.AssociatedTableLayoutBox.ControlBoundingRectangle.X;

            Canvas.SetTop(element, top - ViewOffset.Y);
            Canvas.SetLeft(element, left - ViewOffset.X);
        }

        /// <summary>
        /// Table-level cross pieces sit on the rounded table rectangle: row index 0 selects the top
        /// edge and any other row the bottom, and column 0 selects the left edge and any other
        /// column the right.
        /// </summary>
        private void UpdateTableCrossUIElement(CrossBorderGridItem crossItem, CrossTableBorderUIElement element, PointF ViewOffset)
        {
            RectangleF controlBoundingRectangle = this.AssociatedTableLayoutBox.ControlBoundingRectangle;
            RectangleF roundedControlBoundingRectangle = controlBoundingRectangle.GetRoundedCopy();

            float top = crossItem.RowIndex != 0 ?
                roundedControlBoundingRectangle.Bottom :
                roundedControlBoundingRectangle.Top;

            float left = crossItem.ColumnIndex != 0 ?
                roundedControlBoundingRectangle.Right :
                roundedControlBoundingRectangle.Left;

            element.UpdateSize(crossItem.HorizontalSize, crossItem.VerticalSize);
            element.IsOnFirstRowBox = false; element.IsOnLastRowBox = false;

            Canvas.SetTop(element, top - ViewOffset.Y);
            Canvas.SetLeft(element, left - ViewOffset.X);
        }

        /// <summary>
        /// Column 0 places the border on the table's left edge and any other column on the right;
        /// it spans the full rounded table height.
        /// </summary>
        private void UpdateTableVerticalUIElement(VerticalBorderGridItem verticalItem, VerticalTableBorderUIElement element, PointF ViewOffset)
        {                
            RectangleF controlBoundingRectangle = this.AssociatedTableLayoutBox.ControlBoundingRectangle;
            RectangleF roundedBoundingRectangle = controlBoundingRectangle.GetRoundedCopy();

            float left = verticalItem.ColumnIndex != 0 ?
                roundedBoundingRectangle.Right :
                roundedBoundingRectangle.Left;

            element.UpdateSize(verticalItem.Border.Thickness, roundedBoundingRectangle.Height);
            Canvas.SetTop(element, roundedBoundingRectangle.Top - ViewOffset.Y);
            Canvas.SetLeft(element, left - ViewOffset.X);
        }

        /// <summary>
        /// Row 0 places the border on the table's top edge and any other row on the bottom; it
        /// spans the full rounded table width.
        /// </summary>
        private void UpdateTableHorizontalUIElement(HorizontalBorderGridItem horizontalItem, HorizontalTableBorderUIElement element, PointF ViewOffset)
        {
            RectangleF controlBoundingRectangle = this.AssociatedTableLayoutBox.ControlBoundingRectangle;
            RectangleF roundedControlBoundingRectangle = controlBoundingRectangle.GetRoundedCopy();
            
            float top = horizontalItem.RowIndex != 0 ?
                roundedControlBoundingRectangle.Bottom :
                roundedControlBoundingRectangle.Top;

            element.UpdateSize(roundedControlBoundingRectangle.Width, horizontalItem.Border.Thickness);
            Canvas.SetTop(element, top - ViewOffset.Y);
            Canvas.SetLeft(element, roundedControlBoundingRectangle.Left - ViewOffset.X);
        }

        /// <summary>
        /// Only flags elements, the sentinel included while it is cached. Nothing is removed or
        /// repositioned here, so callers must check IsValid to rebuild or refresh.
        /// </summary>
        private void BordersGrid_TableBordersGridChanged(object sender, EventArgs e)
        {
            foreach (TableBorderUIElement element in this.BorderItemToBorderUIElement.Values)
            {
                element.IsValid = false;
            }
        }

        /// <summary>
        /// Uses the table box's unrounded rectangle, unlike the rounded copies used when placing
        /// table-level borders.
        /// </summary>
        public RectangleF BoundingRectangle
        {
            get
            {
                return this.AssociatedTableLayoutBox.ControlBoundingRectangle;
            }
        }

        public IUILayer ContainingLayer
        {
            get;
            set;
        }

        /// <summary>
        /// Constant false: this provider never reports itself removed or invalidated through these
        /// properties.
        /// </summary>
        public bool IsRemoved
        {
            get { return false; }
        }

        public bool IsInvalidated
        {
            get { return false; }
        }

        /// <summary>
        /// Yields no elements, and Arrange and UpdateUI do nothing; this provider produces elements
        /// only through CreateUIElements.
        /// </summary>
        public IEnumerable<Telerik.WinControls.RichTextEditor.UI.UIElement> GetUIElements(UILayerUpdateContext context)
        {
            return Enumerable.Empty<UIElement>();
        }

        public void Arrange(UILayerUpdateContext uILayerUpdateContext)
        {
        }

        public void UpdateUI(UILayerUpdateContext uILayerUpdateContext)
        {
        }

        /// <summary>
        /// Only unsubscribes from the grid event; cached elements stay in the dictionaries and are
        /// not returned to the pool here.
        /// </summary>
        public void ReleaseElements()
        {
            this.Table.GetTableBorderGrid(false).TableBordersGridChanged -= this.BordersGrid_TableBordersGridChanged;
        }
    }
}
