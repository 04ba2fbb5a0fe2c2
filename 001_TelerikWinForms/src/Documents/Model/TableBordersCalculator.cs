/*
 * Resolves one border per grid line segment of a visual table. RecalculateBorders fixes the call
 * order: the derived class's InitializeNoCellCpacing must create VerticalBorders and
 * HorisontalBorders first, because both later passes read the grids' dimensions and write into
 * their items. The cell pass also records which segments lie inside spanned cells, and the table
 * pass flags the outer segments. Both passes mirror columns for right-to-left tables so that they
 * agree on which grid line is which.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Works out the border of every line segment of an <see cref="IVisualTable"/>: vertical segments are
    /// indexed [row, column line] and horizontal ones [row line, column]. The first pass applies the borders
    /// the cells set themselves (two cells sharing an edge show the stronger border); the second fills the
    /// segments still marked as inherited from the table's outer and inside borders.
    /// </summary>
    internal abstract class TableBordersCalculator
    {
        protected TableBordersCalculator(IVisualTable table)
        {
            this.Table = table;
        }

        public IVisualTable Table { get; private set; }

        public VerticalBorderGridItem[,] VerticalBorders { get; protected set; }

        public HorizontalBorderGridItem[,] HorisontalBorders { get; protected set; }

        internal virtual void RecalculateBorders()
        {
            this.InitializeNoCellCpacing();
            this.CalculateHorizontalAndVerticalBorders();
            this.CalculateHorizontalAndVerticalInheritedBorders();
        }

        /// <summary>
        /// Must create both grids with every item present: VerticalBorders sized [rows, columns +
        /// 1] and HorisontalBorders [rows + 1, columns], which is what the index ranges of the two
        /// passes assume.
        /// </summary>
        protected abstract void InitializeNoCellCpacing();

        private static bool IsInherited(Border border)
        {
            // A missing border and the Inherit style both mean the segment takes whatever else
            // applies.
            return border == null || border.Style == BorderStyle.Inherit;
        }

        /// <summary>
        /// Merges one cell's border into a segment that another cell may already have set. An
        /// inherited cell border leaves the segment unchanged, an inherited segment takes the
        /// cell's border, and two real borders resolve through Border.Max whichever cell comes
        /// first.
        /// </summary>
        private static Border Combine(Border current, Border cellBorder)
        {
            if (IsInherited(cellBorder))
            {
                return current;
            }

            return IsInherited(current) ? cellBorder : Border.Max(current, cellBorder);
        }

        protected void CalculateHorizontalAndVerticalBorders()
        {
            // Rows come from the vertical grid and columns from the horizontal grid, the
            // dimensions of each that are not one larger.
            int rows = this.VerticalBorders.GetLength(0);
            int columns = this.HorisontalBorders.GetLength(1);
            bool rightToLeft = this.Table.FlowDirection == FlowDirection.RightToLeft;
            foreach (IVisualTableRow row in this.Table.Rows)
            {
                foreach (IVisualTableCell cell in row.Cells)
                {
                    int top = cell.RowIndex;
                    // Spans below 1 count as 1, and the bottom line is clamped to the last row
                    // line, so a cell spanning past the table ends at the table's bottom.
                    int bottom = Math.Min(top + Math.Max(cell.RowSpan, 1), rows);
                    // Right-to-left mirrors the cell: with 4 columns, a cell at ColumnIndex 0 with
                    // span 1 gets left = 4 - 0 - 1 = 3 and right = 4, the rightmost grid column. A
                    // negative result is clamped to 0.
                    int left = rightToLeft ? columns - cell.ColumnIndex - Math.Max(cell.ColumnSpan, 1) : cell.ColumnIndex;
                    left = Math.Max(left, 0);
                    int right = Math.Min(left + Math.Max(cell.ColumnSpan, 1), columns);
                    TableCellBorders borders = cell.Borders ?? new TableCellBorders();
                    // The sides are mirrored too: the visual left edge of a right-to-left cell
                    // shows its Right border.
                    Border leftBorder = rightToLeft ? borders.Right : borders.Left;
                    Border rightBorder = rightToLeft ? borders.Left : borders.Right;

                    for (int r = top; r < bottom; r++)
                    {
                        VerticalBorderGridItem leftItem = this.VerticalBorders[r, left];
                        leftItem.Border = Combine(leftItem.Border, leftBorder);
                        leftItem.IsInsideCell = false;
                        VerticalBorderGridItem rightItem = this.VerticalBorders[r, right];
                        rightItem.Border = Combine(rightItem.Border, rightBorder);
                        rightItem.IsInsideCell = false;
                        for (int c = left + 1; c < right; c++)
                        {
                            this.VerticalBorders[r, c].IsInsideCell = true;
                        }
                    }

                    // Horizontal lines work the same way: the cell's top and bottom lines take its
                    // Top and Bottom borders across every column it covers, and row lines inside a
                    // vertical span are marked inside.
                    for (int c = left; c < right; c++)
                    {
                        HorizontalBorderGridItem topItem = this.HorisontalBorders[top, c];
                        topItem.Border = Combine(topItem.Border, borders.Top);
                        topItem.IsInsideCell = false;
                        HorizontalBorderGridItem bottomItem = this.HorisontalBorders[bottom, c];
                        bottomItem.Border = Combine(bottomItem.Border, borders.Bottom);
                        bottomItem.IsInsideCell = false;
                        for (int r = top + 1; r < bottom; r++)
                        {
                            this.HorisontalBorders[r, c].IsInsideCell = true;
                        }
                    }
                }
            }
        }

        protected void CalculateHorizontalAndVerticalInheritedBorders()
        {
            // Without table borders, a default TableBorders supplies DefaultBorder on every side.
            TableBorders tableBorders = this.Table.Borders ?? new TableBorders();
            int rows = this.VerticalBorders.GetLength(0);
            int columns = this.HorisontalBorders.GetLength(1);
            bool rightToLeft = this.Table.FlowDirection == FlowDirection.RightToLeft;
            Border leftBorder = rightToLeft ? tableBorders.Right : tableBorders.Left;
            Border rightBorder = rightToLeft ? tableBorders.Left : tableBorders.Right;

            for (int r = 0; r < rows; r++)
            {
                for (int c = 0; c <= columns; c++)
                {
                    VerticalBorderGridItem item = this.VerticalBorders[r, c];
                    item.IsTableBorder = c == 0 || c == columns;
                    if (IsInherited(item.Border))
                    {
                        item.Border = c == 0 ? leftBorder : (c == columns ? rightBorder : tableBorders.InsideVertical);
                    }
                }
            }

            for (int r = 0; r <= rows; r++)
            {
                for (int c = 0; c < columns; c++)
                {
                    HorizontalBorderGridItem item = this.HorisontalBorders[r, c];
                    item.IsTableBorder = r == 0 || r == rows;
                    if (IsInherited(item.Border))
                    {
                        item.Border = r == 0 ? tableBorders.Top : (r == rows ? tableBorders.Bottom : tableBorders.InsideHorizontal);
                    }
                }
            }
        }
    }
}
