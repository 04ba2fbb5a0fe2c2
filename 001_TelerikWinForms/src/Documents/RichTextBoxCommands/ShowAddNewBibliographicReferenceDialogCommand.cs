/*
 * Opens the dialog for adding a new bibliographic source and ignores the command parameter.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowAddNewBibliographicReferenceDialogCommand : RichTextBoxCommandBase
    {
        public ShowAddNewBibliographicReferenceDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            // The same fixed arguments, null, true and null, are passed on every execution.
            AssociatedRichTextBox.ShowAddNewBibliographicSourceDialog(null, true, null);
        }

        /// <summary>
        /// Returning false tells the base class not to move focus back to the caret after the
        /// dialog opens.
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
