/*
 * Works out the border of every segment of a table grid and stores it in three arrays: vertical
 * lines by row and column edge, horizontal lines by row edge and column, and crossings at every
 * corner point. Build first fills segments from the table's outer and inside borders. It then lays
 * each cell's own borders over those, merging two cells that share an edge with Border.Max and
 * marking lines inside merged cells. Crossings come last, from the visible segments meeting at
 * each point. The grid reads the table's rows, grid column count and cell grid indexes when it is
 * constructed, so these must already be current. The cell-spacing methods build separate items and
 * do not store them.
 */
using System;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The effective border of every line segment of a table: each cell edge takes the cell's own border, or the
    /// table's (outer or inside) border where the cell inherits, and two cells sharing an edge show the stronger of
    /// their borders. Segments inside merged cells are marked as such. Crossings hold the widest line meeting there.
    /// </summary>
    public class TableBorderGrid
    {
        private readonly Table table;
        /// <summary>
        /// Row and column counts are taken once, so the array sizes do not follow later changes to
        /// the table.
        /// </summary>
        private readonly int rows;
        private readonly int columns;
        /// <summary>
        /// vertical[r, c] is the line to the left of column c in row r; index columns is the right
        /// outer edge.
        /// </summary>
        private readonly VerticalBorderGridItem[,] vertical;
        /// <summary>
        /// horizontal[r, c] is the line above row r in column c; index rows is the bottom outer
        /// edge.
        /// </summary>
        private readonly HorizontalBorderGridItem[,] horizontal;
        /// <summary>
        /// cross[r, c] is the point at the top-left corner of grid cell (r, c), with one extra row
        /// and column for the bottom and right edges.
        /// </summary>
        private readonly CrossBorderGridItem[,] cross;

        public TableBorderGrid(Table table)
        {
            this.table = table;
            this.rows = table.Rows.Count;
            this.columns = table.Grid.Columns.Count;
            this.vertical = new VerticalBorderGridItem[this.rows, this.columns + 1];
            this.horizontal = new HorizontalBorderGridItem[this.rows + 1, this.columns];
            this.cross = new CrossBorderGridItem[this.rows + 1, this.columns + 1];
            this.Build();
        }

        internal event EventHandler TableBordersGridChanged;

        internal void OnTableBordersGridChanged()
        {
            if (this.TableBordersGridChanged != null)
            {
                this.TableBordersGridChanged(this, EventArgs.Empty);
            }
        }

        private TableBorders TableBorders
        {
            // When the table has no borders set, a new TableBorders is used in their place.
            get { return this.table.Borders ?? new TableBorders(); }
        }

        private static Border Resolve(Border cellBorder, Border tableBorder)
        {
            // A null or Inherit cell border falls back to the border passed in, which in Build is
            // the segment's current border, possibly one a neighbouring cell already set.
            return cellBorder == null || cellBorder.Style == BorderStyle.Inherit ? tableBorder : cellBorder;
        }

        private void Build()
        {
            TableBorders tableBorders = this.TableBorders;
            for (int r = 0; r < this.rows; r++)
            {
                for (int c = 0; c <= this.columns; c++)
                {
                    bool outer = c == 0 || c == this.columns;
                    // The first and last columns take the table's left and right borders; every
                    // line between them starts as the inside vertical border.
                    this.vertical[r, c] = new VerticalBorderGridItem
                    {
                        RowIndex = r,
                        ColumnIndex = c,
                        RowSpan = 1,
                        IsTableBorder = outer,
                        Border = c == 0 ? tableBorders.Left : (c == this.columns ? tableBorders.Right : tableBorders.InsideVertical)
                    };
                }
            }

            for (int r = 0; r <= this.rows; r++)
            {
                for (int c = 0; c < this.columns; c++)
                {
                    bool outer = r == 0 || r == this.rows;
                    // Similarly, the top and bottom rows of segments take the outer borders, and
                    // the rows between them take the inside horizontal border.
                    this.horizontal[r, c] = new HorizontalBorderGridItem
                    {
                        RowIndex = r,
                        ColumnIndex = c,
                        ColumnSpan = 1,
                        IsTableBorder = outer,
                        Border = r == 0 ? tableBorders.Top : (r == this.rows ? tableBorders.Bottom : tableBorders.InsideHorizontal)
                    };
                }
            }

            // These flags record which segments a cell has already set: the first cell replaces
            // the table default, and a second cell on a shared edge is merged with Border.Max.
            bool[,] assigned = new bool[this.rows + 1, this.columns + 1];
            bool[,] assignedH = new bool[this.rows + 1, this.columns + 1];
            foreach (TableRow row in this.table.Rows)
            {
                foreach (TableCell cell in row.Cells)
                {
                    int top = cell.GridRowIndex, left = cell.GridColumnIndex;
                    // The edges are clamped so that spans reaching past the grid stay inside the
                    // arrays.
                    int bottom = Math.Min(top + cell.RowSpan, this.rows), right = Math.Min(left + cell.ColumnSpan, this.columns);
                    TableCellBorders borders = cell.Borders;
                    for (int r = top; r < bottom; r++)
                    {
                        this.SetVertical(assigned, r, left, Resolve(borders.Left, this.vertical[r, left].Border));
                        this.SetVertical(assigned, r, right, Resolve(borders.Right, this.vertical[r, right].Border));
                        for (int c = left + 1; c < right; c++)
                        {
                            // Lines between the columns a cell spans are marked as inside the
                            // cell. A later SetVertical on the same segment clears the mark again.
                            this.vertical[r, c].IsInsideCell = true;
                        }
                    }

                    for (int c = left; c < right; c++)
                    {
                        this.SetHorizontal(assignedH, top, c, Resolve(borders.Top, this.horizontal[top, c].Border));
                        this.SetHorizontal(assignedH, bottom, c, Resolve(borders.Bottom, this.horizontal[bottom, c].Border));
                        for (int r = top + 1; r < bottom; r++)
                        {
                            this.horizontal[r, c].IsInsideCell = true;
                        }
                    }
                }
            }

            // Crossings are built only after every segment has its final border.
            for (int r = 0; r <= this.rows; r++)
            {
                for (int c = 0; c <= this.columns; c++)
                {
                    // The four arguments are the horizontal segments to the left and right of the
                    // point and the vertical segments above and below it; each is null where the
                    // point lies on the table edge.
                    this.cross[r, c] = this.CreateCross(r, c,
                        c > 0 ? this.horizontal[r, c - 1] : null,
                        r > 0 ? this.vertical[r - 1, c] : null,
                        c < this.columns ? this.horizontal[r, c] : null,
                        r < this.rows ? this.vertical[r, c] : null);
                }
            }
        }

        private void SetVertical(bool[,] assigned, int r, int c, Border border)
        {
            VerticalBorderGridItem item = this.vertical[r, c];
            // Example: for an edge shared by two cells, the first call stores its border and the
            // second stores Border.Max of both.
            item.Border = assigned[r, c] ? Border.Max(item.Border, border) : border;
            item.IsInsideCell = false;
            assigned[r, c] = true;
        }

        private void SetHorizontal(bool[,] assigned, int r, int c, Border border)
        {
            HorizontalBorderGridItem item = this.horizontal[r, c];
            item.Border = assigned[r, c] ? Border.Max(item.Border, border) : border;
            item.IsInsideCell = false;
            assigned[r, c] = true;
        }

        private static bool IsVisible(BorderGridItemBase item)
        {
            // A segment counts as invisible when it is missing, has no border, has style None or
            // Inherit, or lies inside a merged cell.
            if (item == null || item.Border == null || item.Border.Style == BorderStyle.None || item.Border.Style == BorderStyle.Inherit)
            {
                return false;
            }

            VerticalBorderGridItem v = item as VerticalBorderGridItem;
            HorizontalBorderGridItem h = item as HorizontalBorderGridItem;
            return !(v != null && v.IsInsideCell) && !(h != null && h.IsInsideCell);
        }

        private CrossBorderGridItem CreateCross(int r, int c, HorizontalBorderGridItem left, VerticalBorderGridItem top, HorizontalBorderGridItem right, VerticalBorderGridItem bottom)
        {
            CrossBorderGridItem item = new CrossBorderGridItem { RowIndex = r, ColumnIndex = c };
            // A crossing is a table border when it lies on any outer edge of the grid.
            item.IsTableBorder = r == 0 || c == 0 || r == this.rows || c == this.columns;
            CrossBorderDirection direction = CrossBorderDirection.None;
            Border strongest = null;
            // The thickness of visible horizontal segments sets VerticalSize and that of vertical
            // segments sets HorizontalSize, while all of them feed the strongest border.
            if (IsVisible(left)) { direction |= CrossBorderDirection.Left; strongest = Border.Max(strongest, left.Border); item.VerticalSize = Math.Max(item.VerticalSize, left.Border.Thickness); }
            if (IsVisible(right)) { direction |= CrossBorderDirection.Right; strongest = Border.Max(strongest, right.Border); item.VerticalSize = Math.Max(item.VerticalSize, right.Border.Thickness); }
            if (IsVisible(top)) { direction |= CrossBorderDirection.Top; strongest = Border.Max(strongest, top.Border); item.HorizontalSize = Math.Max(item.HorizontalSize, top.Border.Thickness); }
            if (IsVisible(bottom)) { direction |= CrossBorderDirection.Bottom; strongest = Border.Max(strongest, bottom.Border); item.HorizontalSize = Math.Max(item.HorizontalSize, bottom.Border.Thickness); }
            item.CrossBorderDirection = direction;
            // When no visible line meets the point, a zero-thickness None border is used, so
            // Border is never null.
            item.Border = strongest ?? new Border(0, BorderStyle.None, Telerik.WinControls.RichTextEditor.UI.Colors.Transparent);
            return item;
        }

        #region Grid lines

        internal VerticalBorderGridItem GetLeftVerticalBorder(int row, int column)
        {
            // These getters index the arrays directly, so an index outside the grid throws
            // IndexOutOfRangeException.
            return this.vertical[row, column];
        }

        internal HorizontalBorderGridItem GetTopHorizontalBorder(int row, int column)
        {
            return this.horizontal[row, column];
        }

        internal CrossBorderGridItem GetTopLeftCrossBorder(int row, int column)
        {
            return this.cross[row, column];
        }

        #endregion

        #region Cells without spacing

        internal VerticalBorderGridItem GetLeftBorderItemForCell(TableCell cell)
        {
            return this.vertical[cell.GridRowIndex, cell.GridColumnIndex];
        }

        internal VerticalBorderGridItem GetRightBorderItemForCell(TableCell cell)
        {
            // The right edge is clamped to the last vertical line for a cell whose span reaches
            // past the grid.
            return this.vertical[cell.GridRowIndex, Math.Min(cell.GridColumnIndex + cell.ColumnSpan, this.columns)];
        }

        internal HorizontalBorderGridItem GetTopBorderItemForCell(TableCell cell)
        {
            return this.horizontal[cell.GridRowIndex, cell.GridColumnIndex];
        }

        internal HorizontalBorderGridItem GetBottomBorderItemForCell(TableCell cell)
        {
            // The bottom edge is clamped to the last horizontal line in the same way.
            return this.horizontal[Math.Min(cell.GridRowIndex + cell.RowSpan, this.rows), cell.GridColumnIndex];
        }

        /// <summary>
        /// Every grid item on the edges of the cell and the crossings at its corners.
        /// </summary>
        internal IEnumerable<BorderGridItemBase> GetBorderItemsForCell(TableCell cell)
        {
            int top = cell.GridRowIndex, left = cell.GridColumnIndex;
            // Example: a 2×2 merged cell at (0,0) yields 4 vertical segments, 4 horizontal ones
            // and 8 crossings, which is the 3×3 points minus the centre (1,1).
            int bottom = Math.Min(top + cell.RowSpan, this.rows), right = Math.Min(left + cell.ColumnSpan, this.columns);
            for (int r = top; r < bottom; r++)
            {
                yield return this.vertical[r, left];
                yield return this.vertical[r, right];
            }

            for (int c = left; c < right; c++)
            {
                yield return this.horizontal[top, c];
                yield return this.horizontal[bottom, c];
            }

            for (int r = top; r <= bottom; r++)
            {
                for (int c = left; c <= right; c++)
                {
                    if (r == top || r == bottom || c == left || c == right)
                    {
                        yield return this.cross[r, c];
                    }
                }
            }
        }

        /// <summary>
        /// Every grid item of the table.
        /// </summary>
        internal IEnumerable<BorderGridItemBase> GetBorderItemsForTable()
        {
            // Items come out all vertical first, then horizontal, then crossings; each
            // two-dimensional array is walked row by row.
            foreach (BorderGridItemBase item in this.vertical)
            {
                yield return item;
            }

            foreach (BorderGridItemBase item in this.horizontal)
            {
                yield return item;
            }

            foreach (BorderGridItemBase item in this.cross)
            {
                yield return item;
            }
        }

        #endregion

        #region Table and cells with spacing

        internal VerticalBorderGridItem GetLeftBorderItemForTable()
        {
            // The table-level items are created fresh on each call rather than taken from the
            // arrays, and each one spans the whole table side.
            return new VerticalBorderGridItem { RowSpan = this.rows, IsTableBorder = true, IsInsideCell = false, Border = this.TableBorders.Left };
        }

        internal VerticalBorderGridItem GetRightBorderItemForTable()
        {
            return new VerticalBorderGridItem { ColumnIndex = this.columns, RowSpan = this.rows, IsTableBorder = true, IsInsideCell = false, Border = this.TableBorders.Right };
        }

        internal HorizontalBorderGridItem GetTopBorderItemForTable()
        {
            return new HorizontalBorderGridItem { ColumnSpan = this.columns, IsTableBorder = true, IsInsideCell = false, Border = this.TableBorders.Top };
        }

        internal HorizontalBorderGridItem GetBottomBorderItemForTable()
        {
            return new HorizontalBorderGridItem { RowIndex = this.rows, ColumnSpan = this.columns, IsTableBorder = true, IsInsideCell = false, Border = this.TableBorders.Bottom };
        }

        internal CrossBorderGridItem GetTopLeftBorderItemForTable(HorizontalBorderGridItem top, VerticalBorderGridItem left)
        {
            // The corner crossings are built from only the two segments given, so their direction
            // holds at most those two arms.
            return this.CreateCross(0, 0, null, null, top, left);
        }

        internal CrossBorderGridItem GetTopRightBorderItemForTable(HorizontalBorderGridItem top, VerticalBorderGridItem right)
        {
            return this.CreateCross(0, this.columns, top, null, null, right);
        }

        internal CrossBorderGridItem GetBottomLeftBorderItemForTable(HorizontalBorderGridItem bottom, VerticalBorderGridItem left)
        {
            return this.CreateCross(this.rows, 0, null, left, bottom, null);
        }

        internal CrossBorderGridItem GetBottomRightBorderItemForTable(HorizontalBorderGridItem bottom, VerticalBorderGridItem right)
        {
            return this.CreateCross(this.rows, this.columns, bottom, right, null, null);
        }

        private Border CellBorderWithSpacing(Border cellBorder, Border insideBorder)
        {
            // With cell spacing, each cell edge stands alone: it falls back to the inside border,
            // not the outer one, and it is not merged with a neighbour.
            return Resolve(cellBorder, insideBorder);
        }

        internal VerticalBorderGridItem GetLeftBorderItemForCellWithCellSpacing(TableCell cell)
        {
            return new VerticalBorderGridItem { RowIndex = cell.GridRowIndex, ColumnIndex = cell.GridColumnIndex, RowSpan = cell.RowSpan, IsInsideCell = false, Border = this.CellBorderWithSpacing(cell.Borders.Left, this.TableBorders.InsideVertical) };
        }

        internal VerticalBorderGridItem GetRightBorderItemForCellWithCellSpacing(TableCell cell)
        {
            // The column index here is not clamped to the grid, unlike GetRightBorderItemForCell.
            return new VerticalBorderGridItem { RowIndex = cell.GridRowIndex, ColumnIndex = cell.GridColumnIndex + cell.ColumnSpan, RowSpan = cell.RowSpan, IsInsideCell = false, Border = this.CellBorderWithSpacing(cell.Borders.Right, this.TableBorders.InsideVertical) };
        }

        internal HorizontalBorderGridItem GetTopBorderItemForCellWithCellSpacing(TableCell cell)
        {
            return new HorizontalBorderGridItem { RowIndex = cell.GridRowIndex, ColumnIndex = cell.GridColumnIndex, ColumnSpan = cell.ColumnSpan, IsInsideCell = false, Border = this.CellBorderWithSpacing(cell.Borders.Top, this.TableBorders.InsideHorizontal) };
        }

        internal HorizontalBorderGridItem GetBottomBorderItemForCellWithCellSpacing(TableCell cell)
        {
            return new HorizontalBorderGridItem { RowIndex = cell.GridRowIndex + cell.RowSpan, ColumnIndex = cell.GridColumnIndex, ColumnSpan = cell.ColumnSpan, IsInsideCell = false, Border = this.CellBorderWithSpacing(cell.Borders.Bottom, this.TableBorders.InsideHorizontal) };
        }

        internal CrossBorderGridItem GetTopLeftBorderItemForCellWithCellSpacing(TableCell cell, HorizontalBorderGridItem top, VerticalBorderGridItem left)
        {
            // Like the table corners, each cell corner crossing only considers the two edges of
            // this one cell.
            return this.CreateCross(cell.GridRowIndex, cell.GridColumnIndex, null, null, top, left);
        }

        internal CrossBorderGridItem GetTopRightBorderItemForCellWithCellSpacing(TableCell cell, HorizontalBorderGridItem top, VerticalBorderGridItem right)
        {
            return this.CreateCross(cell.GridRowIndex, cell.GridColumnIndex + cell.ColumnSpan, top, null, null, right);
        }

        internal CrossBorderGridItem GetBottomLeftBorderItemForCellWithCellSpacing(TableCell cell, HorizontalBorderGridItem bottom, VerticalBorderGridItem left)
        {
            return this.CreateCross(cell.GridRowIndex + cell.RowSpan, cell.GridColumnIndex, null, left, bottom, null);
        }

        internal CrossBorderGridItem GetBottomRightBorderItemForCellWithCellSpacing(TableCell cell, HorizontalBorderGridItem bottom, VerticalBorderGridItem right)
        {
            return this.CreateCross(cell.GridRowIndex + cell.RowSpan, cell.GridColumnIndex + cell.ColumnSpan, bottom, right, null, null);
        }

        #endregion
    }
}
