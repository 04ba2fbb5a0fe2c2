namespace Telerik.WinForms.Documents.Model.Revisions
{
    /// <summary>
    ///     Represents the ending document range end of a tracked change in the document.
    /// </summary>
    public abstract class RevisionRangeEnd : AnnotationRangeEnd
    {
        /// <summary>
        ///     Determines whether the current document element will be skipped if <see cref="DocumentPosition.MoveToNext()" /> is called at position before it.
        /// </summary>
        public override bool SkipPositionBefore
        {
            // This always returns true, while RevisionRangeStart returns false. Moving forward
            // from just before an end marker therefore steps over it, and the marker takes no
            // caret stop of its own.
            get
            {
                return true;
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
        ///     Gets the revision info to be applied to the current revision range.
        /// </summary>
        public RevisionInfo RevisionInfo
        {
            get
            {
                // The revision info lives only on the paired start, so the end has no info of its
                // own. The result is null when the end is unpaired or its start is not a
                // RevisionRangeStart.
                RevisionRangeStart start = this.Start as RevisionRangeStart;
                if (start != null)
                {
                    return start.RevisionInfo;
                }
                return null;
            }
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="RevisionRangeEnd" /> class.
        /// </summary>
        public RevisionRangeEnd()
        {
        }
    }
}
