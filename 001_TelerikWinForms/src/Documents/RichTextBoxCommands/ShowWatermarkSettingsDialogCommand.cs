/*
 * Opens the watermark settings dialog, ignores the parameter and tells the base class not to
 * refocus the caret afterwards.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.Documents.UI;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowWatermarkSettingsDialogCommand : RichTextBoxCommandBase
    {
        public ShowWatermarkSettingsDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowWatermarkSettingsDialog();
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
