/*
 * Opens the dialog for defining a new list style; the parameter is ignored and availability comes
 * from the base class.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowDefineNewListStyleDialogCommand : RichTextBoxCommandBase
    {
        public ShowDefineNewListStyleDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowDefineNewListStyleDialog();
        }
    }
}
