/*
 * Undoes the last action of the editor's document history; the command can run in read-only ranges
 * and in protected documents.
 */
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class UndoCommand : RichTextBoxCommandBase
    {
        DocumentHistoryContextListener listener;
        protected override bool CanExecuteInReadOnlyRange
        {
	        get
	        {
                return true;
	        }
        }

        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
	        get
	        {
                return CanExecuteBehaviorInProtectedDocument.Always;
	        }
        }

        public UndoCommand(RadRichTextBox editor) : base(editor)
        {
            // The history listener calls ActionCommandExecuted, which only raises
            // CanExecuteChanged so that CanExecute is read again from History.CanUndo.
            this.listener = new DocumentHistoryContextListener(this.AssociatedRichTextBox, this.ActionCommandExecuted);
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            // Computed live on each query rather than cached, so it reflects the history as soon
            // as CanExecuteChanged prompts a re-check.
            return AssociatedRichTextBox.Document.History.CanUndo;
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.Undo();
        }

        private void ActionCommandExecuted()
        {
            this.OnCanExecuteChanged();
        }
    }
}
