/*
 * Provides two small ribbon UI helpers: a flow layout panel that is double buffered and hidden
 * from the toolbox, and event data that carries a selected column and row index.
 */
using System;
using System.Windows.Forms;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    [System.ComponentModel.ToolboxItem(false)]
    public class CustomFlowLayoutPanel : FlowLayoutPanel
    {
        public CustomFlowLayoutPanel()
        {
            this.DoubleBuffered = true;
        }
    }

    public class TableSelectionChangedEventArgs : EventArgs
    {
        private int rowIndex;
        private int columnIndex;

        /// <summary>
        /// Takes the column first, then the row.
        /// </summary>
        public TableSelectionChangedEventArgs(int columnIndex, int rowIndex)
        {
            this.rowIndex = rowIndex;
            this.columnIndex = columnIndex;
        }

        public int RowIndex
        {
            get
            {
                return rowIndex;
            }
        }

        public int ColumnIndex
        {
            get
            {
                return columnIndex;
            }
        }
    }
}
