namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The start of a field-like range (a field, a hyperlink, a read-only range, a note mark): its content is
    /// handled as a unit and the caret does not stop before the marker.
    /// </summary>
    public abstract class FieldRangeStartBase : AnnotationRangeStart, IFieldRangeMarker
    {
        public override bool SkipPositionBefore
        {
            get { return false; }
        }
    }
}
