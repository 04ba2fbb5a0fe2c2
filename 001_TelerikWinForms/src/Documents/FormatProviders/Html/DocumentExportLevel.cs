/*
 * Selects the scope of HTML export; HtmlExportSettings defaults it to Document.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    public enum DocumentExportLevel
    {
        Document,
        Fragment,
    }
}
