/*
 * Opens the find and replace dialog and reports itself allowed in read-only mode, in read-only
 * ranges and in protected documents.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowFindReplaceDialogCommand : RichTextBoxCommandBase
    {
        public ShowFindReplaceDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

		protected override bool CanExecuteInReadOnlyMode
		{
			get
			{
				return true;
			}
		}
		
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

        protected override void ExecuteOverride(object parameter)
        {
            // The command parameter is ignored.
            AssociatedRichTextBox.ShowFindReplaceDialog();
        }
    }
}
