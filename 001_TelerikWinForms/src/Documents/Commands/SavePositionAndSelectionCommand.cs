
/*
 * Execute, undo and state saving are all empty, so the command itself changes nothing in the
 * document; any effect comes from its undoable base class.
 */
namespace Telerik.WinForms.Documents.Commands
{
    internal class SavePositionAndSelectionCommand : UndoableDocumentCommandBase<SavePositionAndSelectionCommandContext>
    {
        protected override void PreserveStateBeforeExecute(SavePositionAndSelectionCommandContext context)
        {
        }

        protected override void UndoOverride(SavePositionAndSelectionCommandContext context)
        {
        }

        protected override void ExecuteOverride(SavePositionAndSelectionCommandContext context)
        {
        }
    }
}
