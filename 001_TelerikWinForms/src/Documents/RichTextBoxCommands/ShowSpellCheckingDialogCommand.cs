/*
 * Opens the spell checking dialog, reports itself allowed in read-only ranges and tells the base
 * class not to refocus the caret afterwards.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowSpellCheckingDialogCommand : RichTextBoxCommandBase 
    {
		protected override bool CanExecuteInReadOnlyRange
		{
			get
			{
				return true;
			}
		}
		public ShowSpellCheckingDialogCommand(RichTextEditor.RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ShowSpellCheckingDialog();
        }

        protected override bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return false;
            }
        }
    }
}
