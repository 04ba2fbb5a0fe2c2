/*
 * A cell's row and column index, its row and column spans, and its borders.
 */
namespace Telerik.WinForms.Documents.Model
{
    internal interface IVisualTableCell
    {
        int RowIndex { get; }
        int RowSpan { get; }
        int ColumnIndex { get; }
        int ColumnSpan { get; }

        TableCellBorders Borders { get; }
    }
}
