/*
 * Ten border choices by name: none, all, outside, inside, each single side, and the inner
 * horizontal or vertical lines.
 */
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public enum BorderTypes
    {
        NoBorders,
        AllBorders,
        OutsideBorders,
        InsideBorders,
        TopBorder,
        BottomBorder,
        LeftBorder,
        RightBorder,
        InnerHorizontalBorder,
        InnerVerticalBorder,
    }
}
