/*
 * Opens the paragraph properties dialog, ignores the parameter and tells the base class not to
 * refocus the caret afterwards.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowParagraphPropertiesDialogCommand : RichTextBoxCommandBase
    {
        public ShowParagraphPropertiesDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowParagraphPropertiesDialog();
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
