/*
 * Calls the rich text box's ClearFormatting on execution and ignores any parameter passed to it.
 */
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ClearFormattingCommand : RichTextBoxCommandBase
    {
        public ClearFormattingCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ClearFormatting();
        }
    }
}
