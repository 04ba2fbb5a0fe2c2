namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Marks the start and end markers of a hyperlink range.
    /// </summary>
    public interface IHyperlinkRangeMarker
    {
    }
}
