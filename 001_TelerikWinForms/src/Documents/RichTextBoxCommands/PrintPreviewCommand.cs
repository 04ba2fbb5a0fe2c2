using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.UI;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Implements the command which shows the print preview.
    /// </summary>
    public class PrintPreviewCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Gets a value indicating whether this command can be executed in the context
        /// of read only range in the document.
        /// </summary>
        protected override bool CanExecuteInReadOnlyRange { get { return true; } }

        /// <summary>
        /// For internal purposes.
        /// </summary>
        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument { get { return CanExecuteBehaviorInProtectedDocument.Always; } }

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintPreviewCommand"/> class.
        /// </summary>
        /// <param name="radRichTextBox">The <see cref="RadRichTextBox"/> instance this command is associated with.</param>
        public PrintPreviewCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        /// <summary>
        /// Previewing does not modify the document, so it works in read-only mode too.
        /// </summary>
        protected override bool CanExecuteInReadOnlyMode { get { return true; } }

        protected override void ExecuteOverride(object parameter)
        {
            // Available in read-only ranges and protected documents as well, since nothing is
            // edited.
            this.AssociatedRichTextBox.PrintPreview();
        }
    }
}
