namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// This is the base class for AnnotationRangeStart and AnnotationRangeEnd inlines.
    /// </summary>
    public abstract class AnnotationRangeMarkerBase : AnnotationMarkerBase
    {
        /// <summary>
        /// Gets a value indicating whether the element is paired - in case of AnnotationRangeStart End is set, 
        /// in case of AnnotationRangeEnd Start is set.
        /// </summary>
        public abstract bool IsPaired
        {
            // A start is paired when End is set and an end when Start is set; the two links are
            // kept in step by PairWithStart.
            get;
        }
    }
}
