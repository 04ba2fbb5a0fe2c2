/*
 * Presents a table row as IVisualTableRow, lazily wrapping each cell in a new
 * VisualTableCellAdapter every time Cells is enumerated; nothing is cached.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model
{
    class VisualTableRowAdapter : IVisualTableRow
    {
        readonly TableRow row;

        public VisualTableRowAdapter(TableRow row)
        {
            this.row = row;
        }

        public IEnumerable<IVisualTableCell> Cells
        {
            get
            {
                foreach (var cell in row.Cells)
                {
                    yield return new VisualTableCellAdapter(cell);
                }
            }
        }
    }
}
