/*
 * A separator is one of four margins, or a table column or row.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    public enum SeparatorType
    {
        LeftMargin,
        RightMargin,
        TopMargin,
        BottomMargin,
        TableColumn,
        TableRow,
    }
}
