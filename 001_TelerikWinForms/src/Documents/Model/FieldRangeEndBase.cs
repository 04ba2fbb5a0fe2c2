namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The end of a field-like range.
    /// </summary>
    public abstract class FieldRangeEndBase : AnnotationRangeEnd, IFieldRangeMarker
    {
        public override bool SkipPositionBefore
        {
            get { return true; }
        }
    }
}
