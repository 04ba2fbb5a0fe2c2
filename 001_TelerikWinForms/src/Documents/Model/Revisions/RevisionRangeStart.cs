namespace Telerik.WinForms.Documents.Model.Revisions
{
    /// <summary>
    ///     Represents the document range beginning of a tracked change in the document.
    /// </summary>
    public abstract class RevisionRangeStart : AnnotationRangeStart
    {
        /// <summary>
        ///     Determines whether the current document element will be skipped if <see cref="DocumentPosition.MoveToNext()" /> is called at position before it.
        /// </summary>
        public override bool SkipPositionBefore
        {
            get
            {
                // This returns false, so a caret position just before a revision start stays
                // reachable. Text typed there lands at the start of the range.
                return false;
            }
        }

        /// <summary>
        /// This element supports copying if it is copied in its entirety
        /// </summary>
        public override bool IsCopyable
        {
            get { return true; }
        }

        /// <summary>
        ///     Gets or sets the revision info to be applied to the current revision range.
        /// </summary>
        [XamlCompositePropertySerializable]
        public RevisionInfo RevisionInfo { get; set; }

        /// <summary>
        ///     Copies all non-essential properties from the specified element.
        /// </summary>
        /// <param name="fromElement">An instance of the paired <see cref="DocumentElement" /> to copy from.</param>
        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            // The base copy runs first, and the revision info is then replaced on top of it.
            base.CopyPropertiesFromOverride(fromElement);

            // The cast assumes the source is always a RevisionRangeStart, and it throws otherwise.
            // When the source has no RevisionInfo, this instance keeps its current value.
            RevisionRangeStart rangeStart = (RevisionRangeStart)fromElement;
            if (rangeStart.RevisionInfo != null)
            {
                // A deep copy keeps the copied range from sharing author and date with the source.
                // Editing one range's info then leaves the other unchanged.
                this.RevisionInfo = rangeStart.RevisionInfo.CreateDeepCopy();
            }
        }

        /// <summary>
        /// Creates a element that can be used to pair with the current element.
        /// </summary>
        /// <returns>The newly created end of range marker.</returns>
        public abstract RevisionRangeEnd CreatePairedEnd();
    }
}
