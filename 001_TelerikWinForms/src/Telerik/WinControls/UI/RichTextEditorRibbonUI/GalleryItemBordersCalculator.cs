/*
 * Lays out the border grid of a table gallery item over a visual table: vertical edges sit in a
 * rows by columns-plus-one array and horizontal edges in a rows-plus-one by columns array.
 * RecalculateBorders first resets every grid entry, then runs the base horizontal/vertical and
 * inherited border passes in that order.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    internal class GalleryItemBordersCalculator : TableBordersCalculator
    {
        public GalleryItemBordersCalculator(IVisualTable table)
            : base(table)
        {
            // A row of n cells has n+1 vertical edges, so 2 columns give 3 entries per row.
            this.VerticalBorders = new VerticalBorderGridItem[this.Table.RowsCount, this.Table.ColumnsCount + 1];
            // Likewise, 3 rows give 4 horizontal edge lines per column.
            this.HorisontalBorders = new HorizontalBorderGridItem[this.Table.RowsCount + 1, this.Table.ColumnsCount];
        }

        internal override void RecalculateBorders()
        {
            this.InitializeNoCellCpacing();
            this.CalculateHorizontalAndVerticalBorders();
            this.CalculateHorizontalAndVerticalInheritedBorders();
        }

        /// <summary>
        /// Initializes the no cell cpacing.
        /// </summary>
        protected override void InitializeNoCellCpacing()
        {
            for (int i = 0; i < this.Table.RowsCount; i++)
            {
                for (int j = 0; j < this.Table.ColumnsCount + 1; j++)
                {
                    // Entries are created on the first call; later calls reuse them and put the
                    // border back to the default.
                    if (this.VerticalBorders[i, j] == null)
                    {
                        this.VerticalBorders[i, j] = new VerticalBorderGridItem();
                    }
                    else
                    {
                        this.VerticalBorders[i, j].Border = TableCellBorders.DefaultBorder;
                    }

                    // The index is the edge position, from 0 to ColumnsCount inclusive.
                    this.VerticalBorders[i, j].ColumnIndex = j;
                }
            }

            for (int i = 0; i < this.Table.RowsCount + 1; i++)
            {
                for (int j = 0; j < this.Table.ColumnsCount; j++)
                {
                    if (this.HorisontalBorders[i, j] == null)
                    {
                        this.HorisontalBorders[i, j] = new HorizontalBorderGridItem();
                    }
                    else
                    {
                        this.HorisontalBorders[i, j].Border = TableCellBorders.DefaultBorder;
                    }

                    this.HorisontalBorders[i, j].RowIndex = i;
                }
            }
        }
    }
}
