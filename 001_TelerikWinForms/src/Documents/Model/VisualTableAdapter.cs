/*
 * Presents a Table through IVisualTable by forwarding each member to the wrapped table when it is
 * read, so results follow the table's current state.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.Model
{
    internal class VisualTableAdapter : IVisualTable
    {
        private readonly Table table;

        public VisualTableAdapter(Table table)
        {
            this.table = table;
        }

        public bool HasCellSpacing
        {
            get { return this.table.HasCellSpacing; }
        }

        public FlowDirection FlowDirection
        {
            get { return this.table.FlowDirection; }
        }

        public TableBorders Borders
        {
            get { return this.table.Borders; }
        }

        public int RowsCount
        {
            get { return this.table.Rows.Count; }
        }

        public int ColumnsCount
        {
            // The column count comes from the table grid, not from any row's cell count.
            get { return this.table.Grid.Columns.Count; }
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope")]
        public IEnumerable<IVisualTableRow> Rows
        {
            get
            {
                // Evaluation is lazy: each enumeration walks the current rows and wraps each one
                // in a new VisualTableRowAdapter, so adapters are never reused between passes.
                foreach (TableRow row in this.table.Rows)
                {
                    yield return new VisualTableRowAdapter(row);
                }
            }
        }
    }
}
