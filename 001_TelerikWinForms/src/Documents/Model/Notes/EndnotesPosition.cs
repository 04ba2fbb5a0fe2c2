/*
 * Where endnotes are placed: at the end of the document or of each section.
 */
namespace Telerik.WinForms.Documents.Model.Notes
{
    public enum EndnotesPosition
    {
        DocumentEnd,
        SectionEnd
    }
}
