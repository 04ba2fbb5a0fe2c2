using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Class which implements the command to paste text and formatting at the point of the cursor. 
    /// If something is selected, the selection will be deleted and replaced by what is pasted. 
    /// By default the source formatting will be maintained.
    /// </summary>
    public class PasteCommand : RichTextBoxCommandBase
    {      
        /// <summary>
        /// Pastes at the caret, replacing any current selection with the clipboard content.
        /// </summary>
        public PasteCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// Marked as deleting because a paste over a selection removes that selection.
        /// </summary>
        protected override bool IsDeletingCommand { get { return true; } }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.Paste();
        }
    }
}
