/*
 * Holds a table's grid: column and row collections that the constructor creates empty, plus
 * internal min/max widths for the whole table that stay at their default until assigned.
 */
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model
{
    public class TableGrid
    {
        public TableGridColumnCollection Columns
        {
            get;
            set;
        }

        internal TableGridRowCollection Rows
        {
            get;
            set;
        }

        internal MinMaxWidths TableMinMaxWidths
        {
            get;
            set;
        }

        public TableGrid()
        {
            this.Columns = new TableGridColumnCollection();
            this.Rows = new TableGridRowCollection();
        }
    }
}
