/*
 * Opens the tab stops properties dialog; the parameter is ignored and availability comes from the
 * base class.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.Documents.UI;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowTabStopsPropertiesDialogCommand : RichTextBoxCommandBase
    {
        public ShowTabStopsPropertiesDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowTabStopsPropertiesDialog();
        }
    }
}
