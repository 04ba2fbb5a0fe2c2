namespace Telerik.WinForms.Documents.Commands.Annotations
{
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// Represents a context shared by all command that split a annotation range in two.
    /// </summary>
    internal class SplitAnnotationRangeCommandContext<T>: DocumentCommandContextBase where T:AnnotationRangeStart
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SplitAnnotationRangeCommandContext{T}"/> class.
        /// </summary>
        public SplitAnnotationRangeCommandContext(RadDocument document, T rangeStart)
            : base(document)
        {
            this.RangeStart = rangeStart;
            // When no position is given, the split happens at the caret, and the caret is not
            // restored afterwards.
            this.SplitPosition = new DocumentPosition(document.CaretPosition);
            this.SplitPosition.AnchorToCurrentBoxIndex();
            this.ShouldPreserveCaretPosition = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SplitAnnotationRangeCommandContext{T}"/> class.
        /// </summary>
        public SplitAnnotationRangeCommandContext(RadDocument document, T rangeStart, DocumentPosition position)
            : base(document)
        {
            this.RangeStart = rangeStart;
            // The caller's position is copied, so later moves of the caller's position do not
            // change the split point.
            this.SplitPosition = new DocumentPosition( position);
            this.SplitPosition.AnchorToCurrentBoxIndex();
            this.ShouldPreserveCaretPosition = true;
        }

        /// <summary>
        /// Gets or sets the position to split.
        /// </summary>
        public DocumentPosition SplitPosition { get; set; }

        /// <summary>
        /// Gets a value indicating whether to preserve the caret position after command execute.
        /// </summary>
        public bool ShouldPreserveCaretPosition { get; private set; }

        /// <summary>
        /// Gets or sets the element range start to split.
        /// </summary>
        T RangeStart { get; set; }

        /// <summary>
        /// Gets or sets the element range start index.
        /// </summary>
        public HierarchicalIndex RangeStartIndex { get; set; }

        /// <summary>
        /// Gets or sets the split position after the command execute.
        /// </summary>
        public DocumentPosition SplitPositionAfter { get; set; }

        /// <summary>
        /// Initializes the context before its initial execute.
        /// NOTE: This is critical to initialize the context before first execute otherwise the command implementation might change the already initialized context.
        /// </summary>
        protected override void InitializeContextBeforeFirstExecute()
        {
            // The range start must already have a layout box, because its index is derived from
            // FirstLayoutBox.
            this.RangeStartIndex = HierarchicalIndex.GetHierarchicalIndexByBox(this.RangeStart.FirstLayoutBox);
            // null the RangeStart object to ensure it doesn't get reused outside the command context
            this.RangeStart = null;
        }
    }
}
