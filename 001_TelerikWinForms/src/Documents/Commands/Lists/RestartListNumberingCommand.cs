/*
 * Starts numbering again at the caret paragraph by splitting its list, and undoes that by
 * continuing into the closest earlier list. The caret is saved after the split and restored before
 * undo, so ContinueNumbering runs with the caret in the first paragraph of the split-off list.
 */
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands.Lists
{
    internal class RestartListNumberingCommand : ListNumberingCommandBase<ListNumberingCommandContext>
    {
        protected override void ExecuteOverride(ListNumberingCommandContext context)
        {
            context.Document.BeginUpdate();
            context.Document.BeginStructureChange();

            RestartNumbering(context.Document);

            context.Document.EndStructureChange(true);
            context.Document.EndUpdate();

            this.PreserveCaretPositionAndSelectionAfterExecute(context);
        }

        protected override void UndoOverride(ListNumberingCommandContext context)
        {
            this.RestoreCaretPositionAndSelectionBeforeUndo(context);

            context.Document.BeginUpdate();
            context.Document.BeginStructureChange();

            ContinueNumbering(context.Document);

            context.Document.EndStructureChange(true);
            context.Document.EndUpdate();
        }
    }

}
