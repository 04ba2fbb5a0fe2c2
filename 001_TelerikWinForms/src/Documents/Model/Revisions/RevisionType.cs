/*
 * Kinds of revision: none, structure, formatting, table or paragraph.
 */
namespace Telerik.WinForms.Documents.Model.Revisions
{
    public enum RevisionType
    {
        None,
        Structure,
        Formatting,
        Table,
        Paragraph
    }
}
