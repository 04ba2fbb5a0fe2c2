/*
 * Opens the dialog that changes editing permissions; the command parameter is ignored.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowChangeEditingPermissionsDialogCommand : RichTextBoxCommandBase
    {
        public ShowChangeEditingPermissionsDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowChangeEditingPermissionsDialog();
        }

        /// <summary>
        /// Returning false tells the base class not to return focus to the caret once the dialog is
        /// shown.
        /// </summary>
        protected override bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return false;
            }
        }
    }
}
