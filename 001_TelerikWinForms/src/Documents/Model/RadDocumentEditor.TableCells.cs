using System;

namespace Telerik.WinForms.Documents.Model
{
    public partial class RadDocumentEditor
    {
        /// <summary>The delegate the "every cell spans rows" check keeps once made.</summary>
        private static Func<TableCell, bool> cellHasRowSpanPredicate;

        /// <summary>Orders cells by their place in the table grid: row, then column.</summary>
        private static int OrderCells(TableCell first, TableCell second)
        {
            int byRow = first.GridRowIndex.CompareTo(second.GridRowIndex);
            return byRow != 0 ? byRow : first.GridColumnIndex.CompareTo(second.GridColumnIndex);
        }
    }
}
