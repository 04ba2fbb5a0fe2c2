/*
 * Opens the floating-block properties dialog; availability is inherited from the image-context
 * base class and the parameter is ignored.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowFloatingBlockPropertiesDialogCommand : ImageContextCommandBase
    {
        public ShowFloatingBlockPropertiesDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowFloatingBlockPropertiesDialog();
        }
    }
}
