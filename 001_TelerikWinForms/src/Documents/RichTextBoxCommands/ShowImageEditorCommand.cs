/*
 * Opens the image editor dialog; availability comes from the image-context base class, and the
 * caret is not refocused after execution.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowImageEditorCommand : ImageContextCommandBase 
    {
        public ShowImageEditorCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override bool ShouldFocusCaretAfterExecute
        {
            get 
            {
                return false;
            }
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ShowImageEditorDialog();
        }
    }
}
