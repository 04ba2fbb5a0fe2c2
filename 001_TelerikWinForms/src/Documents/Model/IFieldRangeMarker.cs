namespace Telerik.WinForms.Documents.Model
{
    /// <summary>Marks the start and end markers of fields (the field decoration brackets them).</summary>
    public interface IFieldRangeMarker
    {
    }
}
