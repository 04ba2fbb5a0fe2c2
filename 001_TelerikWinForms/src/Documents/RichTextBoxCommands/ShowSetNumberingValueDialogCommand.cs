/*
 * Opens the dialog that sets a numbering value, ignores the parameter and keeps the caret from
 * being refocused afterwards.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowSetNumberingValueDialogCommand : RichTextBoxCommandBase
    {
        public ShowSetNumberingValueDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowSetNumberingValueDialog();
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
