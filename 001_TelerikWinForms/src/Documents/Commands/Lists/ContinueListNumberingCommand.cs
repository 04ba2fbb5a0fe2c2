/*
 * Joins the list holding the caret paragraph onto an earlier list so its numbering carries on from
 * there, and splits it off again on undo. It is available only when the caret is in the first
 * paragraph of its list. Execute records that list's style before merging, and undo hands it to
 * RestartNumbering so the split-off list gets it back.
 */
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands.Lists
{
    internal class ContinueListNumberingCommand : ListNumberingCommandBase<ListNumberingCommandContext>
    {
        protected override bool CanExecuteOverride(ListNumberingCommandContext context)
        {
            DocumentList currentList = this.GetCurrentList(context);

            if (currentList == null)
            {
                return false;
            }

            // From any paragraph other than the first of its list the command is unavailable,
            // because ContinueNumbering moves the whole list from its first paragraph.
            if (currentList.FirstParagraph != context.Document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph)
            {
                return false;
            }

            return base.CanExecuteOverride(context);
        }

        protected override void ExecuteOverride(ListNumberingCommandContext context)
        {
            context.Document.BeginUpdate();
            context.Document.BeginStructureChange();

            // The style is captured before ContinueNumbering runs, because afterwards the caret
            // paragraph belongs to the other list.
            context.ListStyleBefore = this.GetCurrentList(context).ActualStyle;
            ContinueNumbering(context.Document);

            context.Document.EndStructureChange(true);
            context.Document.EndUpdate();

            this.PreserveCaretPositionAndSelectionAfterExecute(context);
        }

        protected override void UndoOverride(ListNumberingCommandContext context)
        {
            this.RestoreCaretPositionAndSelectionBeforeUndo(context);

            context.Document.BeginUpdate();
            context.Document.BeginStructureChange();

            // Undo splits the list again at the caret, which relies on the caret restored above
            // being the first paragraph of the merged part, and gives it its style from before.
            RestartNumbering(context.Document, context.ListStyleBefore);

            context.Document.EndStructureChange(true);
            context.Document.EndUpdate();
        }
    }

}
