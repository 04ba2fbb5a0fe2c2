namespace Telerik.WinForms.Documents.Commands.Annotations.Revisions
{
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// Represents a context shared by all commands that clear revision info on a paragraph.
    /// </summary>
    internal class ClearDocumentElementhRevisionInfoCommandContext<T> : DocumentCommandContextBase where T:DocumentElement
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ClearDocumentElementhRevisionInfoCommandContext{T}"/> class.
        /// </summary>
        public ClearDocumentElementhRevisionInfoCommandContext(RadDocument document, T documentElement)
            : base(document)
        {
            // The element is held only until the first execute, when
            // InitializeContextBeforeFirstExecute turns it into an index.
            this.DocumentElement = documentElement;
        }

        /// <summary>
        /// Gets or sets the document element.
        /// </summary>
        T DocumentElement { get; set; }

        /// <summary>
        /// Gets or sets the index of the document element.
        /// </summary>
        public HierarchicalIndex IndexOfDocumentElement { get; set; }

        /// <summary>
        /// Gets or sets the document element revision info.
        /// </summary>
        public Telerik.WinForms.Documents.Model.Revisions.DocumentElementRevisionInfo DocumentElementRevisionInfo { get; set; }

        /// <summary>
        /// Initializes the context before its initial execute.
        /// NOTE: This is critical to initialize the context before first execute otherwise the command implementation might change the already initialized context.
        /// </summary>
        protected override void InitializeContextBeforeFirstExecute()
        {
            // The index is taken from the element's first layout box, so the element must already
            // be laid out at this point.
            this.IndexOfDocumentElement = HierarchicalIndex.GetHierarchicalIndexByBox(this.DocumentElement.FirstLayoutBox);
            // null the document element to ensure it doesn't get reused outside the command context
            this.DocumentElement = null;
        }
    }

    /// <summary>
    /// Represents a command that clears revision info on a paragraph.
    /// </summary>
    internal class ClearParagraphRevisionInfoCommand : UndoableDocumentCommandBase<ClearDocumentElementhRevisionInfoCommandContext<Paragraph>>
    {
        /// <summary>
        /// Preserves state needed for Undo before executing the command.
        /// </summary>
        protected override void PreserveStateBeforeExecute(ClearDocumentElementhRevisionInfoCommandContext<Paragraph> context)
        {
            // The paragraph is resolved by index because the element reference has already been
            // cleared from the context.
            Paragraph paragraph = context.IndexOfDocumentElement.GetElement<Paragraph>(context.Document);
            // The deep copy is made before execute sets the info to null. Undo depends on this
            // snapshot.
            context.DocumentElementRevisionInfo = paragraph.ElementRevisionInfo.CreateDeepCopy();
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        protected override void ExecuteOverride(ClearDocumentElementhRevisionInfoCommandContext<Paragraph> context)
        {
            context.Document.BeginStructureChange();

            Paragraph paragraph = context.IndexOfDocumentElement.GetElement<Paragraph>(context.Document);
            // Setting the info to null removes all revision info from the paragraph. Undo puts
            // back the preserved copy.
            paragraph.ElementRevisionInfo = null;

            context.Document.EndStructureChange(true);
        }

        /// <summary>
        /// Undoes the command if possible.
        /// </summary>
        protected override void UndoOverride(ClearDocumentElementhRevisionInfoCommandContext<Paragraph> context)
        {
            context.Document.BeginStructureChange();

            Paragraph paragraph = context.IndexOfDocumentElement.GetElement<Paragraph>(context.Document);
            // The same preserved instance is assigned on each undo, so a later change to it would
            // carry into repeated undo and redo cycles.
            paragraph.ElementRevisionInfo = context.DocumentElementRevisionInfo;

            context.Document.EndStructureChange(true);
        }
    }
}
