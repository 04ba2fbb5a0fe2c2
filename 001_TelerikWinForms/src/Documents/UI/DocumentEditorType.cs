/*
 * Part of a document an editor works on: main body, header, footer, note or comment.
 */
namespace Telerik.WinForms.Documents.UI
{
    public enum DocumentEditorType
    {
        MainDocument,
        Header,
        Footer,
        Note,
        Comment
    }
}
