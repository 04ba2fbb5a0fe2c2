/*
 * Toggles superscript through the editor; the toggle is on only when the current span's baseline
 * alignment is Superscript, so subscript text reads as off.
 */
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ToggleSuperscriptCommand : ToggleCommandBase
    {
        public ToggleSuperscriptCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ToggleSuperscript();
        }

        protected internal override bool GetToggleState()
        {
            return this.GetCurrentSpanStyle().BaselineAlignment == BaselineAlignment.Superscript;
        }
    }
}
