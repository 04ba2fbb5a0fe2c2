/*
 * How tracked revisions are marked: not at all, by color, underline or strikethrough.
 */
namespace Telerik.WinForms.Documents.Model.Revisions
{
    public enum RevisionDecoration
    {
        None,
        ColorOnly,
        Underline,
        Strikethrough
    }
}
