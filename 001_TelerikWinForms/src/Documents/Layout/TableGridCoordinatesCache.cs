using System;
using Telerik.WinForms.Documents.Model;
using FlowDirection = Telerik.WinControls.RichTextEditor.UI.FlowDirection;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// Caches rounded grid line coordinates of a table layout box, recomputed lazily after
    /// Invalidate.
    /// </summary>
    internal class TableGridCoordinatesCache
    {
        private float[] columnCoordinates;
        private float[] rowCoordinates;
        private int firstRowIndex;
        private int lastRowIndex;
        private bool isValid;

        public TableLayoutBox AssociatedTableLayoutBox
        {
            get;
            private set;
        }

        public Table Table
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets a value that is an array of coordinates representing the boundaries of the columns of the associated table.
        /// </summary>
        public float[] ColumnCoordinates
        {
            get
            {
                this.AssureValid();
                return this.columnCoordinates;
            }
        }

        /// <summary>
        /// Gets a value that is an array of coordinates representing the boundaries of the rows of the associated table.
        /// </summary>
        public float[] RowCoordinates
        {
            get
            {
                this.AssureValid();
                return this.rowCoordinates;
            }
        }

        /// <summary>
        /// Gets a value that is the grid index of the first row of the associated table layout box.
        /// If the table layout box is a slice this index might differ from zero.
        /// </summary>
        public int FirstRowIndex
        {
            get
            {
                this.AssureValid();
                return this.firstRowIndex;
            }
        }

        /// <summary>
        /// Gets a value that is the grid index of the last row of the associated table layout box.
        /// If the table layout box is a slice this index might differ from the table rows count.
        /// </summary>
        public int LastRowIndex
        {
            get
            {
                this.AssureValid();
                return this.lastRowIndex;
            }
        }

        public TableGridCoordinatesCache(TableLayoutBox box)
        {
            this.AssociatedTableLayoutBox = box;
            this.Table = box.AssociatedTable;
        }

        public void Invalidate()
        {
            this.isValid = false;
        }

        private void RecalculateCoordinates()
        {
            // Tables with cell spacing have no shared grid lines, so both arrays are null and
            // callers must handle that.
            if (this.Table.HasCellSpacing)
            {
                this.columnCoordinates = null;
                this.rowCoordinates = null;
                return;
            }

            int rowCount = this.Table.Rows.Count;
            int columnCount = this.Table.Grid.Columns.Count;
            this.columnCoordinates = new float[columnCount + 1];
            this.rowCoordinates = new float[rowCount + 1];

            this.firstRowIndex = 0;
            // The first non-slice row gives the grid index where this layout box starts; slices of
            // rows split from a previous page are skipped.
            foreach (var child in AssociatedTableLayoutBox.ChildLayoutBoxes)
            {
                var rowBox = (TableRowLayoutBox)child;
                if (!rowBox.IsSlice)
                {
                    this.firstRowIndex = rowBox.AssociatedTableRow.GridRowIndex;
                    break;
                }
            }

            if (this.Table.FlowDirection == FlowDirection.LeftToRight)
            {
                this.columnCoordinates[0] = 0;
                for (int i = 1; i <= columnCount; i++)
                {
                    this.columnCoordinates[i] = this.columnCoordinates[i - 1] + this.Table.Grid.Columns[i - 1].Width;
                }
            }
            else
            {
                this.columnCoordinates[columnCount] = 0;
                for (int i = columnCount - 1; i >= 0; i--)
                {
                    this.columnCoordinates[i] = this.columnCoordinates[i + 1] + this.Table.Grid.Columns[i].Width;
                }
            }

            this.rowCoordinates[0] = 0;
            int index;
            // Rows before this box's first row collapse to zero height so indices still match grid
            // row indices.
            for (index = 1; index <= this.firstRowIndex; index++)
            {
                this.rowCoordinates[index] = this.rowCoordinates[index - 1];
            }

            foreach (var child in AssociatedTableLayoutBox.ChildLayoutBoxes)
            {
                var rowBox = (TableRowLayoutBox)child;
                if (!rowBox.IsSlice)
                {
                    this.rowCoordinates[index] = this.rowCoordinates[index - 1] + rowBox.ControlBoundingRectangle.Height;
                    index++;
                }
            }

            this.lastRowIndex = index - 1;
            // Rows after this box collapse onto the last coordinate, keeping the array at rowCount
            // + 1 entries.
            for (; index < rowCount + 1; index++)
            {
                this.rowCoordinates[index] = this.rowCoordinates[index - 1];
            }

            // Rounded to whole units so adjacent cells share identical borders.
            for (int i = 0; i < this.rowCoordinates.Length; i++)
            {
                this.rowCoordinates[i] = (float)Math.Round(this.rowCoordinates[i]);
            }

            for (int i = 0; i < this.columnCoordinates.Length; i++)
            {
                this.columnCoordinates[i] = (float)Math.Round(this.columnCoordinates[i]);
            }
        }

        private void AssureValid()
        {
            if (!this.isValid)
            {
                this.RecalculateCoordinates();
                this.isValid = true;
            }
        }
    }
}
