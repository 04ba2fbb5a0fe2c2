/*
 * An undoable command that recomputes the document layout on execute and on undo. Each happens
 * only when the matching flag in its context is set.
 */
namespace Telerik.WinForms.Documents.Commands
{
    internal class UpdateDocumentLayoutCommand : UndoableDocumentCommandBase<UpdateDocumentLayoutCommandContext>
    {
        /// <summary>
        /// Nothing is saved before execution, because undo only recomputes layout and restores no
        /// data.
        /// </summary>
        protected override void PreserveStateBeforeExecute(UpdateDocumentLayoutCommandContext context)
        {
        }

        protected override void ExecuteOverride(UpdateDocumentLayoutCommandContext context)
        {
            if (context.UpdateOnDo)
            {
                context.Document.UpdateLayout();
            }
        }

        protected override void UndoOverride(UpdateDocumentLayoutCommandContext context)
        {
            if (context.UpdateOnUndo)
            {
                context.Document.UpdateLayout();
            }
        }
    }
}
