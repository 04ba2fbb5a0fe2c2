namespace Telerik.WinForms.Documents.Selection
{
    /// <summary>The start and end of a selection's active range, kept as they stood when it was read.</summary>
    public class DocumentSelectionRange
    {
        internal DocumentSelectionRange(SelectionRange range)
        {
            this.StartPosition = new DocumentPosition(range.StartPosition);
            this.EndPosition = new DocumentPosition(range.EndPosition);
        }

        public DocumentPosition StartPosition { get; private set; }

        public DocumentPosition EndPosition { get; private set; }
    }
}
