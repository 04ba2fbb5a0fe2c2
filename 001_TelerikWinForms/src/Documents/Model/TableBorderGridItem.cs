/*
 * Plain data holders for a border grid: each item records a row and column index, a border and
 * whether it belongs to the table. Vertical items add a row span and horizontal items a column
 * span. Cross items carry two sizes and a direction.
 */
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model
{
    class BorderGridItemBase
    {
        public int ColumnIndex { get; set; }
        public int RowIndex { get; set; }
        public Border Border { get; set; }
        public bool IsTableBorder { get; set; }
    }

    class VerticalBorderGridItem : BorderGridItemBase
    {
        public VerticalBorderGridItem()
        {
            // New items start with a zero-thickness, Inherit-style, transparent border and are
            // marked as inside a cell until a caller changes that.
            this.Border = new Border(0, BorderStyle.Inherit, Colors.Transparent);
            this.IsInsideCell = true;
        }

        public bool IsInsideCell { get; set; }
        public int RowSpan { get; set; }
    }

    class HorizontalBorderGridItem : BorderGridItemBase
    {
        public HorizontalBorderGridItem()
        {
            this.Border = new Border(0, BorderStyle.Inherit, Colors.Transparent);
            this.IsInsideCell = true;
        }

        public bool IsInsideCell { get; set; }
        public int ColumnSpan { get; set; }
    }

    class CrossBorderGridItem : BorderGridItemBase
    {
        public float HorizontalSize { get; set; }
        public float VerticalSize { get; set; }
        public CrossBorderDirection CrossBorderDirection { get; set; }
    }
}
