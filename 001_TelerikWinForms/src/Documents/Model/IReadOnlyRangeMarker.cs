namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Marks the start and end markers of a read-only range.
    /// </summary>
    public interface IReadOnlyRangeMarker
    {
    }
}
