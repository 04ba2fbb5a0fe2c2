namespace Telerik.WinForms.Documents.Model.Revisions
{
    /// <summary>
    ///     Represents the staring range of an inserted tracked change in the document.
    /// </summary>
    public class InsertRangeStart : RevisionRangeStart
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="InsertRangeStart" /> class.
        /// </summary>
        public InsertRangeStart()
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
            // This must return InsertRangeStart so that copied insertions stay insertions.
            return new InsertRangeStart();
        }

        /// <summary>
        /// Creates a element that can be used to pair with the current element.
        /// </summary>
        /// <returns>The newly created end of range marker.</returns>
        public override RevisionRangeEnd CreatePairedEnd()
        {
            // This returns an end already paired with this start. Its RevisionInfo resolves
            // through this start.
            InsertRangeEnd end = new InsertRangeEnd();
            end.PairWithStart(this);
            return end;
        }
    }
}
