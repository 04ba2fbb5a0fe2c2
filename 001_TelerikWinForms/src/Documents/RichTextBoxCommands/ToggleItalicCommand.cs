/*
 * Toggles italic through the editor and reports the toggle as on only when the span style at the
 * current position has an italic font style.
 */
using Telerik.WinForms.RichTextEditor;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ToggleItalicCommand : ToggleCommandBase
    {
        public ToggleItalicCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ToggleItalic();
        }

        protected internal override bool GetToggleState()
        {
            return base.GetCurrentSpanStyle().FontStyle == FontStyles.Italic;
        }
    }
}
