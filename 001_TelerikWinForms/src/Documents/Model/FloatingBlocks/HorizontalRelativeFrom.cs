/*
 * Horizontal anchor from which a floating block's position is measured.
 */
namespace Telerik.WinForms.Documents.Model.FloatingBlocks
{
    public enum HorizontalRelativeFrom
    {
        Paragraph,
        Page,
        Margin,
        LeftMargin,
        RightMargin,
    }
}
