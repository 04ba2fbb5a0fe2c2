namespace Telerik.WinForms.Documents.Model.Revisions
{
    /// <summary>
    ///     Represents the ending document range end of an inserted tracked change in the document.
    /// </summary>
    public class InsertRangeEnd : RevisionRangeEnd
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="InsertRangeEnd" /> class.
        /// </summary>
        public InsertRangeEnd()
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
            // This must return InsertRangeEnd so that copies of an insertion end keep their kind.
            return new InsertRangeEnd();
        }

        /// <summary>
        ///     Creates an empty instance of the paired <see cref="AnnotationRangeStart" />.
        /// </summary>
        /// <returns>An empty <see cref="AnnotationRangeStart" />.</returns>
        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            // This pairs an insert end only with an InsertRangeStart when the start is recreated
            // during copying.
            return new InsertRangeStart();
        }
    }
}
