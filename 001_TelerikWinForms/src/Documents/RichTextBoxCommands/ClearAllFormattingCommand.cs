/*
 * Forwards execution to the rich text box's ClearAllFormatting, ignoring its parameter; it keeps
 * no state and tracks no style.
 */
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ClearAllFormattingCommand : RichTextBoxCommandBase
    {
        public ClearAllFormattingCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ClearAllFormatting();
        }
    }
}
