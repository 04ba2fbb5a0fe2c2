/*
 * Toggles subscript through the editor; the toggle is on only when the current span's baseline
 * alignment is Subscript, so superscript text reads as off.
 */
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ToggleSubscriptCommand : ToggleCommandBase
    {
        public ToggleSubscriptCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ToggleSubscript();
        }

        protected internal override bool GetToggleState()
        {
            return this.GetCurrentSpanStyle().BaselineAlignment == BaselineAlignment.Subscript;
        }
    }
}
