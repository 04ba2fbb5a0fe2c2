/*
 * Exposes a table cell through IVisualTableCell by reading its grid indexes, spans and borders on
 * each access, so values follow later changes to the wrapped cell.
 */
namespace Telerik.WinForms.Documents.Model
{
    class VisualTableCellAdapter : IVisualTableCell
    {
        readonly TableCell cell;

        public VisualTableCellAdapter(TableCell cell)
        {
            this.cell = cell;
        }

        public int RowIndex
        {
            get { return this.cell.GridRowIndex; }
        }

        public int RowSpan
        {
            get { return this.cell.RowSpan; }
        }

        public int ColumnIndex
        {
            get { return this.cell.GridColumnIndex; }
        }

        public int ColumnSpan
        {
            get { return this.cell.ColumnSpan; }
        }

        public TableCellBorders Borders
        {
            get { return this.cell.Borders; }
        }
    }
}
