/*
 * Opens the dialog for managing bibliographic sources, ignores the parameter and keeps the caret
 * from being refocused afterwards.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowManageBibliographicSourcesDialogCommand : RichTextBoxCommandBase
    {
        public ShowManageBibliographicSourcesDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowManageBibliographicSourcesDialog();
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
