/*
 * Toggles strikethrough through the editor and shows the toggle as on whenever the current span
 * style has Strikethrough set.
 */
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ToggleStrikethroughCommand : ToggleCommandBase
    {
        public ToggleStrikethroughCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ToggleStrikethrough();
        }

        protected internal override bool GetToggleState()
        {
            return this.GetCurrentSpanStyle().Strikethrough;
        }
    }
}
