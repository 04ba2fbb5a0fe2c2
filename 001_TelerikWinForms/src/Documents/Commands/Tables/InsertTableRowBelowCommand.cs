/*
 * Supplies the hooks for inserting a table row below the caret's row. The new row is added after
 * the current row, and the current row itself serves as the intersecting row.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Array = System.Array;

namespace Telerik.WinForms.Documents.Commands.Tables
{
    #region InsertTableRowBelowCommand
    internal class InsertTableRowBelowCommand : InsertTableRowCommandBase
    {
        protected override TableRow InsertRow( Table table, TableRow currentRow )
        {
            return table.AddRowBelow(currentRow);
        }

        protected override TableRow GetIntersectRow( Table table, TableRow currentRow )
        {
            return currentRow;
        }

        protected override List<TableCell> GetCellsIntersectingWithRow( Table table, TableRow currentRow )
        {
            List<TableCell> result = table.GetCellsIntersectingWithRow(currentRow);

            // Cells of the current row that span several rows are appended to the cells the table
            // reports as intersecting that row. This way a spanned cell starting in this row is
            // also included.
            foreach (TableCell cell in currentRow.Cells)
            {
                if (cell.HasRowSpan)
                {
                    result.Add(cell);
                }
            }

            return result;
        }
    }
    #endregion
}
