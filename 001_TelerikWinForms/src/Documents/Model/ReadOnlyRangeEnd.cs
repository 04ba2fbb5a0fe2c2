using Telerik.WinForms.Documents.Model.Fields;


namespace Telerik.WinForms.Documents.Model
{
	/// <summary>
    /// Represents the end of a read-only range.
    /// </summary>
	public class ReadOnlyRangeEnd : FieldRangeEndBase, IReadOnlyRangeMarker
    {
        /// <summary>
		/// Gets a value which indicates whether this Inline instance should be treated as an element which should be skipped while changing the <see cref="DocumentPosition"/> if the position is before it.
        ///  If SkipPositionBefore is true and current position is before some element then its value will be moved after the element.
		/// </summary>
		
		public override bool SkipPositionBefore { get { return true; } }
        /// <summary>
		/// Gets a value which indicates whether this element instance will be ignored by Copy, CopyTo and CopyFrom methods.
        /// If true the Copy, CopyTo and CopyFrom will return null as a result.
		/// </summary>
		
		public override bool IsCopyable { get { return false; } }

		/// <summary>
		/// Initializes a new instance of the ReadOnlyRangeEnd class.
		/// </summary>
		public ReadOnlyRangeEnd()
            : base()
        {
        }

        /// <summary>
        /// There is no content to copy, because the marker carries no state of its own.
        /// </summary>
        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }

        /// <summary>
        /// Paired with ReadOnlyRangeStart, so a range end always produces a read-only start.
        /// </summary>
        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            return new ReadOnlyRangeStart();
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new ReadOnlyRangeEnd();
        }
    }
}
