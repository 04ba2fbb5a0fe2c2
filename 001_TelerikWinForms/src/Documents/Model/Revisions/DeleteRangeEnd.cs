namespace Telerik.WinForms.Documents.Model.Revisions
{
    /// <summary>
    ///     Represents the paired ending range of a deletion track change.
    /// </summary>
    public class DeleteRangeEnd : RevisionRangeEnd
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="DeleteRangeEnd" /> class.
        /// </summary>
        public DeleteRangeEnd()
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
        ///     Creates an empty instance of the paired <see cref="AnnotationRangeStart" />.
        /// </summary>
        /// <returns>An empty <see cref="AnnotationRangeStart" />.</returns>
        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            // This must return the start type matching this end, so that a delete end rebuilt on
            // copy pairs with a DeleteRangeStart and never with an insert start.
            return new DeleteRangeStart();
        }

        /// <summary>
        ///     Creates a new empty <see cref="DocumentElement" /> instance.
        /// </summary>
        /// <returns>An empty element.</returns>
        protected override DocumentElement CreateNewElementInstance()
        {
            // Copying relies on this to produce the same concrete type. A base type here would
            // turn copied deletions into a different kind of revision.
            return new DeleteRangeEnd();
        }
    }
}
