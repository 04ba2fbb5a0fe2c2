/*
 * Builds a fixed 5-by-5 preview table for a table style and exposes it through IVisualTable so
 * that a gallery item can be drawn from it. The constructor copies the style's table-level borders
 * and then fills the row list once. Each cell gets the borders that the style's conditional
 * definitions give for its row and column under the given TableLook. After construction every
 * member only reads that fixed state, and cell spacing and flow direction are constants.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    class GalleryItemVisualTable : IVisualTable
    {
        /// <summary>
        /// Used as the row count, the column count and the list capacities, and passed as both
        /// table dimensions to the conditional border lookup.
        /// </summary>
        const int TableDimension = 5;
         
        readonly TableBorders borders;
        readonly List<IVisualTableRow> rows; 

        public GalleryItemVisualTable(StyleDefinition style, TableLook tableLook)
        {
            this.borders = style.TableProperties.Borders;
            this.rows = new List<IVisualTableRow>(TableDimension);
            this.InitializeTable(style, tableLook);
        }

        void InitializeTable(StyleDefinition style, TableLook tableLook)
        {
            for (int i = 0; i < TableDimension; ++i)
            {
                GalleryItemVisualTableRow row = new GalleryItemVisualTableRow(TableDimension);
                for (int j = 0; j < TableDimension; ++j)
                {
                    // The lookup receives the cell position together with the table size, so one
                    // style can yield different borders at different positions.
                    var borders = StyleDefinition.GetTableCellBordersFromProperConditionalTableStyleDefinition(style, tableLook, TableCell.BordersProperty, i, j, TableDimension, TableDimension);
                    // A null result is replaced with an empty TableCellBorders, so every cell has
                    // a non-null Borders value.
                    if (borders == null)
                    {
                        borders = new TableCellBorders();
                    }

                    GalleryItemVisualTableCell cell = new GalleryItemVisualTableCell(i, j, borders);
                    row.AddCell(cell);
                }

                this.rows.Add(row);
            }
        }

        public bool HasCellSpacing
        {
            get
            {
                return false;
            }
        }

        public FlowDirection FlowDirection
        {
            get
            {
                return FlowDirection.LeftToRight;
            }
        }

        public TableBorders Borders
        {
            get
            {
                return this.borders;
            }
        }

        public int RowsCount
        {
            get
            {
                // The counts come from the constant rather than from rows.Count; they agree
                // because InitializeTable adds exactly TableDimension rows of TableDimension cells
                // each.
                return TableDimension;
            }
        }

        public int ColumnsCount
        {
            get
            {
                return TableDimension;
            } 
        }

        public IEnumerable<IVisualTableRow> Rows
        {
            get
            {
                return this.rows;
            }
        }
    }
}
