/*
 * Vertical anchor from which a floating block's position is measured.
 */
namespace Telerik.WinForms.Documents.Model.FloatingBlocks
{
    public enum VerticalRelativeFrom
    {
        Paragraph,
        Page,
        Margin,
        TopMargin,
        BottomMargin,
    }
}
