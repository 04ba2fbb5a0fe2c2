/*
 * Draws the table borders of one laid-out section into a PDF content stream. ExportBorders takes
 * each TableLayoutBox that TelerikHelper.LayoutBoxIterator yields for the section and picks one of
 * two paths. For a table without cell spacing, borders come from the table's TableBorderGrid and
 * are placed on arrays of column and row edge positions measured from the section's origin. For a
 * table with cell spacing, the table outline and then every cell outline are drawn on their own
 * through DrawBorders. Both paths end in DrawBorderItem, which gets a UI element from
 * TableBorderFactory using the shared pool, centres the rectangle on the border line and hands
 * drawing to the ContentsWriter by element type.
 */
using System;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;
using Telerik.WinForms.Documents.UI;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
    /// <summary>
    /// Holds the section, settings and writer for one export; SectionBox and ContentsWriter must be
    /// set before ExportBorders runs, since every coordinate and every drawing call goes through
    /// them.
    /// </summary>
    class PdfTableBorderExporter
    {
        public PdfExportSettings ExportSettings { get; private set; }
        public SectionLayoutBox SectionBox { get; set; }

        /// <summary>
        /// Object pool passed to TableBorderFactory.CreateElement on every DrawBorderItem call; one
        /// pool lives as long as the exporter.
        /// </summary>
        ObjectPool pool;

        public PdfContentsWriter ContentsWriter { get; set; }

        /// <summary>
        /// Only stores the arguments and makes a fresh pool; nothing is drawn until ExportBorders
        /// is called.
        /// </summary>
        public PdfTableBorderExporter(PdfExportSettings exportSettings, SectionLayoutBox sectionBox, PdfContentsWriter contentsWriter)
        {
            this.ExportSettings = exportSettings;
            this.SectionBox = sectionBox;
            this.ContentsWriter = contentsWriter;
            this.pool = new ObjectPool();
        }

        /// <summary>
        /// Entry point: each table box is handled in the order the iterator returns it, and its
        /// borders are written straight to ContentsWriter.
        /// </summary>
        public void ExportBorders()
        {
            foreach (TableLayoutBox tableBox in TelerikHelper.LayoutBoxIterator<TableLayoutBox>(this.SectionBox))
            {
                ExportBordersForTable(tableBox);
            }
        }

        /// <summary>
        /// Places grid borders on two edge arrays, tableColumnsCount + 1 column edges and
        /// tableRowsCount + 1 row edges, both relative to the section's ControlBoundingRectangle.
        /// Vertical lines come first, then horizontal lines, then the cross pieces at their meeting
        /// points, so the crossings are painted last.
        /// </summary>
        void ExportBordersForTableWithoutCellSpacing(TableLayoutBox tableBox)
        {
            TableBorderGrid grid = tableBox.AssociatedTable.GetTableBorderGrid(true);

            Table table = tableBox.AssociatedTable;
            int tableRowsCount = tableBox.AssociatedTable.Rows.Count;
            int tableColumnsCount = tableBox.AssociatedTable.Grid.Columns.Count;

            // firstRowIndex is the grid row of the first row box not flagged IsSlice; it stays 0
            // if every row box is a slice.
            int firstRowIndex = 0;
            foreach (TableRowLayoutBox rowBox in tableBox.ChildLayoutBoxes)
            {
                if (!rowBox.IsSlice)
                {
                    firstRowIndex = rowBox.AssociatedTableRow.GridRowIndex;
                    break;
                }
            }
            // lastRowIndex is read from the last child box without any IsSlice check.
            int lastRowIndex = ((TableRowLayoutBox)tableBox.ChildLayoutBoxes.Last).AssociatedTableRow.GridRowIndex;

            // Both arrays have one more slot than cells because n columns or rows are bounded by n
            // + 1 lines.
            float[] columnPositions = new float[tableColumnsCount + 1];
            float[] rowPositions = new float[tableRowsCount + 1];

            // Column edges accumulate grid column widths from the table's left side. Example:
            // table X 110, section X 10, widths 50 and 70 give {100, 150, 220}.
            columnPositions[0] = tableBox.ControlBoundingRectangle.X - this.SectionBox.ControlBoundingRectangle.X;
            for (int i = 1; i < tableColumnsCount + 1; i++)
            {
                columnPositions[i] = columnPositions[i - 1] + table.Grid.Columns[i - 1].Width;
            }
            // Grid rows before firstRowIndex get zero height so they collapse onto the table's top
            // edge. Example: firstRowIndex 2 sets rowPositions[1] and [2] equal to
            // rowPositions[0], and the first laid-out row then fills rowPositions[3].
            rowPositions[0] = tableBox.ControlBoundingRectangle.Y - this.SectionBox.ControlBoundingRectangle.Y;
            int rowIndex = 1;
            for (; rowIndex <= firstRowIndex; rowIndex++)
            {
                rowPositions[rowIndex] = rowPositions[rowIndex - 1];
            }
            // Each non-slice row box adds its height to the next edge, in child order, so the
            // boxes are taken to match consecutive grid rows from firstRowIndex on.
            foreach (TableRowLayoutBox rowBox in tableBox.ChildLayoutBoxes)
            {
                if (!rowBox.IsSlice)
                {
                    rowPositions[rowIndex] = rowPositions[rowIndex - 1] + rowBox.ControlBoundingRectangle.Height;
                    rowIndex++;
                }
            }
            // Rows after the laid-out ones also get zero height, which keeps every index up to
            // tableRowsCount valid when a border's RowIndex + RowSpan is looked up.
            for (; rowIndex < tableRowsCount + 1; rowIndex++)
            {
                rowPositions[rowIndex] = rowPositions[rowIndex - 1];
            }

            // For each column edge, walks down the rows and jumps to border.RowIndex +
            // border.RowSpan, so a border spanning merged rows is drawn once. Example: an item at
            // row 1 with RowSpan 2 covers rowPositions[1] to rowPositions[3] and the loop
            // continues at row 3.
            for (int column = 0; column < tableColumnsCount + 1; column++)
            {
                for (int row = firstRowIndex; row <= lastRowIndex; )
                {
                    VerticalBorderGridItem border = grid.GetLeftVerticalBorder(row, column);
                    RectangleF rect = new RectangleF(columnPositions[border.ColumnIndex], rowPositions[border.RowIndex],
                        border.Border.Thickness, rowPositions[border.RowIndex + border.RowSpan] - rowPositions[border.RowIndex]);
                    DrawBorderItem(border, rect);
                    row = border.RowIndex + border.RowSpan;
                }
            }

            // Horizontal lines run through lastRowIndex + 1 to include the bottom edge; within a
            // row the loop jumps by ColumnSpan so merged cells give one segment.
            for (int row = firstRowIndex; row <= lastRowIndex + 1; row++)
            {
                for (int column = 0; column < tableColumnsCount; )
                {
                    HorizontalBorderGridItem border = grid.GetTopHorizontalBorder(row, column);
                    RectangleF rect = new RectangleF(columnPositions[border.ColumnIndex], rowPositions[border.RowIndex],
                        columnPositions[border.ColumnIndex + border.ColumnSpan] - columnPositions[border.ColumnIndex], border.Border.Thickness);
                    DrawBorderItem(border, rect);
                    column = border.ColumnIndex + border.ColumnSpan;
                }
            }

            // A cross piece is drawn at every row and column intersection, sized by the item's
            // HorizontalSize and VerticalSize rather than a single thickness.
            for (int row = firstRowIndex; row <= lastRowIndex + 1; row++)
            {
                for (int column = 0; column < tableColumnsCount + 1; column++)
                {
                    CrossBorderGridItem border = grid.GetTopLeftCrossBorder(row, column);
                    RectangleF rect = new RectangleF(columnPositions[border.ColumnIndex], rowPositions[border.RowIndex],
                        border.HorizontalSize, border.VerticalSize);
                    DrawBorderItem(border, rect);
                }
            }
        }

        /// <summary>
        /// Moves a rectangle from layout coordinates to section-relative ones using the section's
        /// BoundingRectangle. Example: a cell at (120, 300) in a section at (20, 50) becomes (100,
        /// 250) with its size unchanged.
        /// </summary>
        private RectangleF GetRectWithoutOffsets(RectangleF rect)
        {
            return new RectangleF(rect.X - this.SectionBox.BoundingRectangle.X, rect.Y - this.SectionBox.BoundingRectangle.Y,
                rect.Width, rect.Height);
        }

        /// <summary>
        /// With cell spacing each cell has its own frame, so the table outline is drawn first from
        /// the table-level items, then every cell's four sides and four corners from the cell-level
        /// items. Later cells paint over earlier ones where they overlap.
        /// </summary>
        void ExportBordersForTableWithCellSpacing(TableLayoutBox tableBox)
        {
            TableBorderGrid grid = tableBox.AssociatedTable.GetTableBorderGrid(true);

            VerticalBorderGridItem leftBorder = grid.GetLeftBorderItemForTable();
            VerticalBorderGridItem rightBorder = grid.GetRightBorderItemForTable();
            HorizontalBorderGridItem topBorder = grid.GetTopBorderItemForTable();
            HorizontalBorderGridItem bottomBorder = grid.GetBottomBorderItemForTable();
            CrossBorderGridItem topLeftBorder = grid.GetTopLeftBorderItemForTable(topBorder, leftBorder);
            CrossBorderGridItem topRightBorder = grid.GetTopRightBorderItemForTable(topBorder, rightBorder);
            CrossBorderGridItem bottomLeftBorder = grid.GetBottomLeftBorderItemForTable(bottomBorder, leftBorder);
            CrossBorderGridItem bottomRightBorder = grid.GetBottomRightBorderItemForTable(bottomBorder, rightBorder);

            DrawBorders(GetRectWithoutOffsets(tableBox.BoundingRectangle), leftBorder, rightBorder, topBorder, bottomBorder,
                topLeftBorder, topRightBorder, bottomLeftBorder, bottomRightBorder);

            // Unlike the path without spacing, row boxes are not filtered by IsSlice here; every
            // cell box in every row box gets a frame.
            foreach (TableRowLayoutBox rowBox in tableBox.ChildLayoutBoxes)
            {
                foreach (TableCellLayoutBox cellBox in rowBox.ChildLayoutBoxes)
                {
                    leftBorder = grid.GetLeftBorderItemForCellWithCellSpacing(cellBox.AssociatedTableCell);
                    rightBorder = grid.GetRightBorderItemForCellWithCellSpacing(cellBox.AssociatedTableCell);
                    topBorder = grid.GetTopBorderItemForCellWithCellSpacing(cellBox.AssociatedTableCell);
                    bottomBorder = grid.GetBottomBorderItemForCellWithCellSpacing(cellBox.AssociatedTableCell);
                    topLeftBorder = grid.GetTopLeftBorderItemForCellWithCellSpacing(cellBox.AssociatedTableCell, topBorder, leftBorder);
                    topRightBorder = grid.GetTopRightBorderItemForCellWithCellSpacing(cellBox.AssociatedTableCell, topBorder, rightBorder);
                    bottomLeftBorder = grid.GetBottomLeftBorderItemForCellWithCellSpacing(cellBox.AssociatedTableCell, bottomBorder, leftBorder);
                    bottomRightBorder = grid.GetBottomRightBorderItemForCellWithCellSpacing(cellBox.AssociatedTableCell, bottomBorder, rightBorder);

                    DrawBorders(GetRectWithoutOffsets(cellBox.BoundingRectangle), leftBorder, rightBorder, topBorder, bottomBorder,
                        topLeftBorder, topRightBorder, bottomLeftBorder, bottomRightBorder);
                }
            }
        }

        /// <summary>
        /// Left and top sides start at the rectangle's top-left; right and bottom sides start on
        /// rect.Right and rect.Bottom, so all four sit on the outline and DrawBorderItem later
        /// shifts each back by half its thickness. Corner pieces are anchored at the four corner
        /// points with their own sizes.
        /// </summary>
        void DrawBorders(RectangleF rect, VerticalBorderGridItem left, VerticalBorderGridItem right,
            HorizontalBorderGridItem top, HorizontalBorderGridItem bottom,
            CrossBorderGridItem topLeft, CrossBorderGridItem topRight,
            CrossBorderGridItem bottomLeft, CrossBorderGridItem bottomRight)
        {
            DrawBorderItem(left, new RectangleF(rect.Left, rect.Top, left.Border.Thickness, rect.Height));
            DrawBorderItem(right, new RectangleF(rect.Right, rect.Top, right.Border.Thickness, rect.Height));
            DrawBorderItem(top, new RectangleF(rect.Left, rect.Top, rect.Width, top.Border.Thickness));
            DrawBorderItem(bottom, new RectangleF(rect.Left, rect.Bottom, rect.Width, bottom.Border.Thickness));

            DrawBorderItem(topLeft, new RectangleF(rect.Left, rect.Top, topLeft.HorizontalSize, topLeft.VerticalSize));
            DrawBorderItem(topRight, new RectangleF(rect.Right, rect.Top, topRight.HorizontalSize, topRight.VerticalSize));
            DrawBorderItem(bottomLeft, new RectangleF(rect.Left, rect.Bottom, bottomLeft.HorizontalSize, bottomLeft.VerticalSize));
            DrawBorderItem(bottomRight, new RectangleF(rect.Right, rect.Bottom, bottomRight.HorizontalSize, bottomRight.VerticalSize));
        }

        /// <summary>
        /// HasCellSpacing alone chooses between the shared-grid layout and the per-cell frame
        /// layout.
        /// </summary>
        void ExportBordersForTable(TableLayoutBox tableBox)
        {
            if (!tableBox.AssociatedTable.HasCellSpacing)
            {
                ExportBordersForTableWithoutCellSpacing(tableBox);
                return;
            }

            this.ExportBordersForTableWithCellSpacing(tableBox);
        }

        /// <summary>
        /// Does nothing when the factory returns no element or the border thickness is 0. Otherwise
        /// it first centres the rectangle on the border's line, then picks a drawing routine from
        /// the element's runtime type.
        /// </summary>
        private void DrawBorderItem(BorderGridItemBase borderItem, RectangleF rect)
        {
            TableBorderUIElement element = TableBorderFactory.CreateElement(borderItem, this.pool);
            if (element == null || borderItem.Border.Thickness == 0f)
            {
                return;
            }

            // Vertical items shift left by half the thickness. Example: thickness 2 at x 100 gives
            // a rectangle from 99 to 101 whose centre line stays at 100.
            if (borderItem is VerticalBorderGridItem)
            {
                rect = new RectangleF(rect.X - borderItem.Border.Thickness / 2, rect.Y, rect.Width, rect.Height);
            }
            else if (borderItem is HorizontalBorderGridItem)
            {
                // Horizontal items shift up by half the thickness; single and line styles also
                // shift left by half the thickness, so the stroke begins that much earlier.
                float xOffset = 0;
                if (element is SingleHorizontalBorder || element is LineHorizontalBorder)
                {
                    xOffset = -borderItem.Border.Thickness / 2;
                }
                rect = new RectangleF(rect.X + xOffset, rect.Y - borderItem.Border.Thickness / 2, rect.Width, rect.Height);
            }
            else if (borderItem is CrossBorderGridItem)
            {
                // Cross pieces are centred on their intersection point in both directions using
                // half their horizontal and vertical sizes.
                CrossBorderGridItem item = (CrossBorderGridItem)borderItem;
                rect = new RectangleF(rect.X - item.HorizontalSize / 2, rect.Y - item.VerticalSize / 2, rect.Width, rect.Height);
            }
            else
            {
                // Any other border item type throws, so a new item kind needs a branch here.
                throw new NotImplementedException();
            }

            // Single sides are stroked along the rectangle's centre line at the border thickness,
            // while a single cross piece is filled as a solid rectangle.
            if (element is SingleVerticalBorder)
            {
                ContentsWriter.DrawLines(borderItem.Border.Color, borderItem.Border.Thickness,
                    new Point((rect.Left + rect.Right) / 2, rect.Top), new Point((rect.Left + rect.Right) / 2, rect.Bottom));
            }
            else if (element is SingleHorizontalBorder)
            {
                ContentsWriter.DrawLines(borderItem.Border.Color, borderItem.Border.Thickness, new Point(rect.Left, (rect.Top + rect.Bottom) / 2),
                    new Point(rect.Right, (rect.Top + rect.Bottom) / 2));
            }
            else if (element is SingleCrossBorder)
            {
                ContentsWriter.FillRectangle(borderItem.Border.Color, rect);
            }
            else if (element is LineHorizontalBorder)
            {
                // Line styles convert the element's dash array to double[] for the writer, passing
                // null when the element has none; the dash phase is always 0.
                LineHorizontalBorder border = (LineHorizontalBorder)element;
                double[] dashArray = border.DashArray == null ? null : border.DashArray.ToArray();
                ContentsWriter.DrawLines(borderItem.Border.Color, borderItem.Border.Thickness, dashArray, 0d, new Point(rect.Left, (rect.Top + rect.Bottom) / 2),
                    new Point(rect.Right, (rect.Top + rect.Bottom) / 2));
            }
            else if (element is LineVerticalBorder)
            {
                LineVerticalBorder border = (LineVerticalBorder)element;
                double[] dashArray = border.DashArray == null ? null : border.DashArray.ToArray();
                ContentsWriter.DrawLines(borderItem.Border.Color, borderItem.Border.Thickness, dashArray, 0d, new Point((rect.Left + rect.Right) / 2, rect.Top),
                    new Point((rect.Left + rect.Right) / 2, rect.Bottom));
            }
            else if (element is ThreeDCrossBorder)
            {
                // 3D and double styles are drawn as layered filled rectangles in the helper
                // methods below rather than as stroked lines.
                DrawThreeDCrossBorder((CrossBorderGridItem)borderItem, (ThreeDCrossBorder)element, rect);
            }
            else if (element is ThreeDVerticalBorder)
            {
                DrawThreeDVerticalBorder((VerticalBorderGridItem)borderItem, (ThreeDVerticalBorder)element, rect);
            }
            else if (element is ThreeDHorizontalBorder)
            {
                DrawThreeDHorizontalBorder((HorizontalBorderGridItem)borderItem, (ThreeDHorizontalBorder)element, rect);
            }
            else if (element is DoubleCrossBorder)
            {
                DrawDoubleCrossBorder((CrossBorderGridItem)borderItem, (DoubleCrossBorder)element, rect);
            }
            else if (element is DoubleVerticalBorder)
            {
                DrawDoubleVerticalBorder((VerticalBorderGridItem)borderItem, rect);
            }
            else if (element is DoubleHorizontalBorder)
            {
                DrawDoubleHorizontalBorder((HorizontalBorderGridItem)borderItem, rect);
            }
            else
            {
                // Element types without a branch throw NotImplementedException, even after
                // centring has been done.
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Fills the whole strip with the base colour, then the left quarter with the shade for
        /// !IsEngraved and the right quarter with the shade for IsEngraved, leaving the middle half
        /// plain. Example: width 4 paints x to x+1 and x+3 to x+4.
        /// </summary>
        private void DrawThreeDVerticalBorder(VerticalBorderGridItem borderItem, ThreeDVerticalBorder verticalBorder, RectangleF rect)
        {
            Color c1Color = ThreeDColorHelper.GetColor(borderItem.Border.Color, !verticalBorder.IsEngraved);
            Color c2Color = ThreeDColorHelper.GetColor(borderItem.Border.Color, verticalBorder.IsEngraved);

            ContentsWriter.FillRectangle(borderItem.Border.Color, rect);
            ContentsWriter.FillRectangle(c1Color, new RectangleF(rect.X, rect.Y, rect.Width / 4, rect.Height));
            ContentsWriter.FillRectangle(c2Color, new RectangleF(rect.X + rect.Width * 3 / 4, rect.Y,
                rect.Width / 4, rect.Height));
        }

        /// <summary>
        /// Same layering as the vertical case, applied to the top and bottom quarters of the
        /// height.
        /// </summary>
        private void DrawThreeDHorizontalBorder(HorizontalBorderGridItem borderItem, ThreeDHorizontalBorder horizontalBorder, RectangleF rect)
        {
            Color c1Color = ThreeDColorHelper.GetColor(borderItem.Border.Color, !horizontalBorder.IsEngraved);
            Color c2Color = ThreeDColorHelper.GetColor(borderItem.Border.Color, horizontalBorder.IsEngraved);

            ContentsWriter.FillRectangle(borderItem.Border.Color, rect);
            ContentsWriter.FillRectangle(c1Color, new RectangleF(rect.X, rect.Y, rect.Width, rect.Height / 4));
            ContentsWriter.FillRectangle(c2Color, new RectangleF(rect.X, rect.Y + rect.Height * 3 / 4,
                rect.Width, rect.Height / 4));
        }

        /// <summary>
        /// The base colour fills the joint, then an edge strip is painted on each side where the
        /// joint does not continue. Top counts as not continuing on the first row box and bottom on
        /// the last one. Example: a joint with only Left and Right gets a first-shade top strip and
        /// a second-shade bottom strip, and no corner squares.
        /// </summary>
        private void DrawThreeDCrossBorder(CrossBorderGridItem borderItem, ThreeDCrossBorder crossBorder, RectangleF rect)
        {
            Color color1 = ThreeDColorHelper.GetColor(borderItem.Border.Color, !crossBorder.IsEngraved);
            Color color2 = ThreeDColorHelper.GetColor(borderItem.Border.Color, crossBorder.IsEngraved);

            bool left = borderItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Left);
            bool top = borderItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Top) && !crossBorder.IsOnFirstRowBox;
            bool right = borderItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Right);
            bool bottom = borderItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Bottom) && !crossBorder.IsOnLastRowBox;

            ContentsWriter.FillRectangle(borderItem.Border.Color, rect);
            if (!left)
            {
                ContentsWriter.FillRectangle(color1, new RectangleF(rect.X, rect.Y, rect.Width / 4, rect.Height));
            }
            if (!top)
            {
                ContentsWriter.FillRectangle(color1, new RectangleF(rect.X, rect.Y, rect.Width, rect.Height / 4));
            }
            if (!right)
            {
                ContentsWriter.FillRectangle(color2, new RectangleF(rect.X + rect.Width * 3 / 4, rect.Y,
                    rect.Width / 4, rect.Height));
            }
            if (!bottom)
            {
                ContentsWriter.FillRectangle(color2, new RectangleF(rect.X, rect.Y + rect.Height * 3 / 4,
                    rect.Width, rect.Height / 4));
            }

            // Where two continuing sides meet, the quarter-by-quarter corner square is repainted;
            // top-left, top-right and bottom-left use the first shade, bottom-right the second.
            if (top && left)
            {
                ContentsWriter.FillRectangle(color1, new RectangleF(rect.X, rect.Y, rect.Width / 4, rect.Height / 4));
            }
            if (top && right)
            {
                ContentsWriter.FillRectangle(color1, new RectangleF(rect.X + rect.Width * 3 / 4, rect.Y,
                    rect.Width / 4, rect.Height / 4));
            }
            if (bottom && right)
            {
                ContentsWriter.FillRectangle(color2, new RectangleF(rect.X + rect.Width * 3 / 4, rect.Y + rect.Height * 3 / 4,
                    rect.Width / 4, rect.Height / 4));
            }
            if (bottom && left)
            {
                ContentsWriter.FillRectangle(color1, new RectangleF(rect.X, rect.Y + rect.Height * 3 / 4,
                    rect.Width / 4, rect.Height / 4));
            }
        }

        /// <summary>
        /// Each positive dimension is scaled by DoubleBorderHelper's coefficient for that size but
        /// never drops below DefaultBorderSize; a zero dimension stays zero. X and Y are kept, so
        /// any growth goes right and down.
        /// </summary>
        private void DrawDoubleCrossBorder(CrossBorderGridItem borderItem, DoubleCrossBorder crossBorder, RectangleF rect)
        {
            if (rect.Width > 0)
            {
                rect.Width = Math.Max(rect.Width * DoubleBorderHelper.GetBorderThicknessCoefficient(rect.Width), DoubleBorderHelper.DefaultBorderSize);
            }
            if (rect.Height > 0)
            {
                rect.Height = Math.Max(rect.Height * DoubleBorderHelper.GetBorderThicknessCoefficient(rect.Height), DoubleBorderHelper.DefaultBorderSize);
            }
            bool left = borderItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Left);
            bool top = borderItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Top) && !crossBorder.IsOnFirstRowBox;
            bool right = borderItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Right);
            bool bottom = borderItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Bottom) && !crossBorder.IsOnLastRowBox;

            // A white fill makes the gap between the two lines, and the border colour then goes on
            // the outer quarter of each side where the joint does not continue. Top and bottom
            // follow the same first and last row rules as the 3D joint.
            ContentsWriter.FillRectangle(Colors.White, rect);
            if (!left)
            {
                ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X, rect.Y, rect.Width / 4, rect.Height));
            }
            if (!top)
            {
                ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X, rect.Y, rect.Width, rect.Height / 4));
            }
            if (!right)
            {
                ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X + rect.Width * 3 / 4, rect.Y,
                    rect.Width / 4, rect.Height));
            }
            if (!bottom)
            {
                ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X, rect.Y + rect.Height * 3 / 4,
                    rect.Width, rect.Height / 4));
            }

            // Corner squares where two continuing sides meet are painted in the border colour, so
            // the lines of neighbouring double borders join at the corner.
            if (top && left)
            {
                ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X, rect.Y, rect.Width / 4, rect.Height / 4));
            }
            if (top && right)
            {
                ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X + rect.Width * 3 / 4, rect.Y,
                    rect.Width / 4, rect.Height / 4));
            }
            if (bottom && right)
            {
                ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X + rect.Width * 3 / 4, rect.Y + rect.Height * 3 / 4,
                    rect.Width / 4, rect.Height / 4));
            }
            if (bottom && left)
            {
                ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X, rect.Y + rect.Height * 3 / 4,
                    rect.Width / 4, rect.Height / 4));
            }
        }

        /// <summary>
        /// Adjusts the width as for the cross piece, fills it white, then paints the left and right
        /// quarters in the border colour. Example: an adjusted width of 8 gives two 2-wide lines at
        /// x and x+6 with 4 of white between.
        /// </summary>
        private void DrawDoubleVerticalBorder(VerticalBorderGridItem borderItem, RectangleF rect)
        {
            if (rect.Width > 0)
            {
                rect.Width = Math.Max(rect.Width * DoubleBorderHelper.GetBorderThicknessCoefficient(rect.Width), DoubleBorderHelper.DefaultBorderSize);
            }
            ContentsWriter.FillRectangle(Colors.White, rect);
            ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X, rect.Y, rect.Width / 4, rect.Height));
            ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X + rect.Width * 3 / 4, rect.Y,
                rect.Width / 4, rect.Height));
        }

        /// <summary>
        /// Horizontal counterpart: only the height is adjusted, and the top and bottom quarters
        /// become the two lines over a white fill.
        /// </summary>
        private void DrawDoubleHorizontalBorder(HorizontalBorderGridItem borderItem, RectangleF rect)
        {
            if (rect.Height > 0)
            {
                rect.Height = Math.Max(rect.Height * DoubleBorderHelper.GetBorderThicknessCoefficient(rect.Height), DoubleBorderHelper.DefaultBorderSize);
            }
            ContentsWriter.FillRectangle(Colors.White, rect);
            ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X, rect.Y, rect.Width, rect.Height / 4));
            ContentsWriter.FillRectangle(borderItem.Border.Color, new RectangleF(rect.X, rect.Y + rect.Height * 3 / 4,
                rect.Width, rect.Height / 4));
        }
    }
}
