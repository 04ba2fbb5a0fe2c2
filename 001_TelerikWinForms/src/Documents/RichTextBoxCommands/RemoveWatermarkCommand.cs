using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Implements the command to remove a watermark from the document.
    /// </summary>
    public class RemoveWatermarkCommand : RichTextBoxCommandBase
    {
        public RemoveWatermarkCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// Performs implementation.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            // Removing the watermark means disabling it on the editor's document.
            this.AssociatedRichTextBox.DisableWatermark();
        }
    }
}
