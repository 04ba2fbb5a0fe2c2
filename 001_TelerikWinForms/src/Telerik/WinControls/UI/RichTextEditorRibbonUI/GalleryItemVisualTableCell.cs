/*
 * Describes one cell of the gallery preview table. It is immutable: it holds the position and
 * borders given at construction and always reports a span of one row and one column, so each cell
 * fills exactly one grid slot.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    class GalleryItemVisualTableCell : IVisualTableCell
    { 
        readonly int rowIndex;
        readonly int columnIndex;
        /// <summary>
        /// Stored as given; the table always passes a non-null instance because it substitutes
        /// empty borders when the lookup returns null.
        /// </summary>
        readonly TableCellBorders borders;

        public GalleryItemVisualTableCell(int rowIndex, int columnIndex, TableCellBorders borders)
        {
            this.rowIndex = rowIndex;
            this.columnIndex = columnIndex;
            this.borders = borders;
        }

        public int RowIndex
        {
            get
            {
                return this.rowIndex;
            }
        }

        public int RowSpan
        {
            get
            {
                return 1;
            }
        }

        public int ColumnIndex
        {
            get
            {
                return this.columnIndex;
            }
        }

        public int ColumnSpan
        {
            get
            {
                return 1;
            }
        }

        public TableCellBorders Borders
        {
            get
            {
                return this.borders;
            }
        }
    }
}
