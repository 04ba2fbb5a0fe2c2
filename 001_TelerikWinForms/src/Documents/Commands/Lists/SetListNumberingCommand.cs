/*
 * Adds a number skip of SkipWith at the caret paragraph of its list, and removes it on undo.
 * Execute keeps that paragraph in the context as the key of the skip, while undo finds the list
 * again from the caret restored by the base class.
 */
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands.Lists
{
    internal class SetListNumberingCommand : ListNumberingCommandBase<SetListNumberingCommandContext>
    {
        protected override void ExecuteOverride(SetListNumberingCommandContext context)
        {
            context.Document.BeginUpdate();
            context.Document.BeginStructureChange();

            Paragraph currentParagraph = context.Document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;

            DocumentList currentList = context.Document.ListManager.GetDocumentListById(currentParagraph.ListId);

            currentList.AddNumberSkip(currentParagraph, context.SkipWith);
            // The paragraph is stored because RemoveNumberSkip on undo is called with this same
            // paragraph as its key.
            context.LastParagraphAsKey = currentParagraph;
            context.Document.EndStructureChange(true);
            context.Document.EndUpdate();

            this.PreserveCaretPositionAndSelectionAfterExecute(context);
        }

        protected override void UndoOverride(SetListNumberingCommandContext context)
        {
            this.RestoreCaretPositionAndSelectionBeforeUndo(context);

            context.Document.BeginUpdate();
            context.Document.BeginStructureChange();

            // The list is looked up again from the caret restored above, so the caret must be back
            // in a paragraph of the list that holds the skip.
            DocumentList currentList = this.GetCurrentList(context);

            currentList.RemoveNumberSkip(context.LastParagraphAsKey);

            context.Document.EndStructureChange(true);
            context.Document.EndUpdate();
        }
    }

    internal class SetListNumberingCommandContext : ListNumberingCommandContext
    {
        public int SkipWith
        {
            get;
            set;
        }

        public Paragraph LastParagraphAsKey
        {
            get;
            set;
        }

        public SetListNumberingCommandContext(RadDocument document, int skipWith)
            : base(document)
        {
            this.SkipWith = skipWith;
        }
    }
}
