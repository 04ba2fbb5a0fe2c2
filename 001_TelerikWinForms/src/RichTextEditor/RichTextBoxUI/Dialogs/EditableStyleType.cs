/*
 * Kinds of style; None is the zero value and Numbering is 5.
 */
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public enum EditableStyleType
    {
        None,
        Paragraph,
        Character,
        Linked,
        Table,
        Numbering,
    }
}
