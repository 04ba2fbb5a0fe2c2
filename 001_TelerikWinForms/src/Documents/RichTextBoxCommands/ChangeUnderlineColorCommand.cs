/*
 * Color command whose SetColor override applies the received color to the underline through the
 * rich text box's ChangeUnderlineColor.
 */
using Telerik.WinForms.RichTextEditor;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeUnderlineColorCommand : ChangeColorCommandBase
    {
        public ChangeUnderlineColorCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void SetColor(Color color)
        {
            this.AssociatedRichTextBox.ChangeUnderlineColor(color);
        }
    }
}
