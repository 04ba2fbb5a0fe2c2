using Telerik.WinForms.Documents.Model.Fields;


namespace Telerik.WinForms.Documents.Model
{
	/// <summary>
    /// Represents the start of a read-only range.
    /// </summary>
	public class ReadOnlyRangeStart : FieldRangeStartBase, IReadOnlyRangeMarker
	{
		/// <summary>
		/// Gets a value which indicates whether this Inline instance should be treated as an element which should be skipped while changing the <see cref="DocumentPosition"/> if the position is before it.
        ///  If SkipPositionBefore is true and current position is before some element then its value will be moved after the element.
		/// </summary>
		
		public override bool SkipPositionBefore { get { return false; } }
        /// <summary>
		/// Gets a value which indicates whether this element instance will be ignored by Copy, CopyTo and CopyFrom methods.
        /// If true the Copy, CopyTo and CopyFrom will return null as a result.
		/// </summary>
		
		public override bool IsCopyable { get { return false; } }

		/// <summary>
		/// Gets a value indicating whether the content between this range start and the corresponding end is editable.
		/// </summary>
		public override bool IsRangeEditable { get { return false; } }

		/// <summary>
		/// Gets a value indicating whether the content between this range start and the corresponding end can be deleted.
		/// </summary>
		public override bool IsRangeDeletable { get { return false; } }

		/// <summary>
		/// Gets a value indicating the behavior of this marker when selected and issued for deleting.
		/// </summary>
		public override AnnotationMarkerDeleteBehavior DeleteSelectedBehavior { get { return AnnotationMarkerDeleteBehavior.SelectAnnotation; } }

		/// <summary>
		/// Initializes a new instance of the class.
		/// </summary>
		public ReadOnlyRangeStart()
        {
        }

        /// <summary>
        /// A new instance carries the read-only overrides, since they are fixed by the type rather
        /// than stored in fields.
        /// </summary>
        protected override DocumentElement CreateNewElementInstance()
        {
            return new ReadOnlyRangeStart();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }    
    }
}
