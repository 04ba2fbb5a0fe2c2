namespace Telerik.WinForms.Documents.Model.Revisions
{
    /// <summary>
    ///     Represents the paired starting range of a deletion track change.
    /// </summary>
    public class DeleteRangeStart : RevisionRangeStart
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="DeleteRangeStart" /> class.
        /// </summary>
        public DeleteRangeStart()
        {
        }

        /// <summary>
        ///     Copies all non-essential properties from the specified element.
        /// </summary>
        /// <param name="fromElement">An instance of the paired <see cref="DocumentElement" /> to copy from.</param>
        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }

        /// <summary>
        ///     Creates a new empty <see cref="DocumentElement" /> instance.
        /// </summary>
        /// <returns>An empty element.</returns>
        protected override DocumentElement CreateNewElementInstance()
        {
            // This must return DeleteRangeStart so that copies stay deletions. The base class
            // rebuilds elements through this factory.
            return new DeleteRangeStart();
        }

        /// <summary>
        /// Creates a element that can be used to pair with the current element.
        /// </summary>
        /// <returns>The newly created end of range marker.</returns>
        public override RevisionRangeEnd CreatePairedEnd()
        {
            // A new DeleteRangeEnd is paired with this start before it is returned. Callers get an
            // end whose RevisionInfo already resolves through this start.
            DeleteRangeEnd end = new DeleteRangeEnd();
            end.PairWithStart(this);
            return end;
        }
    }
}
