/*
 * Command that removes the hyperlink under the cursor by delegating the removal to the editor.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Implements the command which removes the hyperlink under the cursor.
    /// </summary>
    public class RemoveHyperlinkCommand : FieldRangeStartBaseCommandBase<HyperlinkRangeStart>
    {
        public RemoveHyperlinkCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            // The editor is called only when an inner hyperlink field start exists at the current
            // position; otherwise the command does nothing.
            var fieldStart = this.GetCurrentInnerFieldRangeStart();
            if (fieldStart != null)
            {
                this.AssociatedRichTextBox.RemoveHyperlink();
            }
        }
    }
}
