/*
 * Holds the cells of one preview-table row in insertion order; the table fills it through AddCell,
 * and readers enumerate it through Cells.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    class GalleryItemVisualTableRow : IVisualTableRow
    { 
        readonly List<IVisualTableCell> cells;

        public GalleryItemVisualTableRow(int capacity)
        {
            this.cells = new List<IVisualTableCell>(capacity);
        }

        /// <summary>
        /// Starts with zero capacity; the list still grows as cells are added.
        /// </summary>
        public GalleryItemVisualTableRow()
            :this(0)
        {

        }

        public void AddCell(IVisualTableCell cell)
        {
            this.cells.Add(cell);
        }

        public IEnumerable<IVisualTableCell> Cells
        {
            get
            {
                return this.cells;
            }
        }
    }
}
