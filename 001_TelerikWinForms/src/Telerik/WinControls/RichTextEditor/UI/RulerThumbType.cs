/*
 * Kinds of ruler thumb: four indent markers and four tab stop alignments.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    public enum RulerThumbType
    {
        LeftIndent,
        RightIndent,
        FirstLineIndent,
        Indent,
        LeftTabStop,
        RightTabStop,
        CenterTabStop,
        DecimalTabStop,
    }
}
