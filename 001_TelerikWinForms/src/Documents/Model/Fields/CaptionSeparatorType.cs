/*
 * Punctuation choices for a caption separator: hyphen, period or colon.
 */
namespace Telerik.WinForms.Documents.Model.Fields
{
    public enum CaptionSeparatorType
    {
        Hyphen,
        Period,
        Colon
    }
}
