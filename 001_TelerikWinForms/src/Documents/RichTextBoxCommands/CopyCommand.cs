namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command that copies the current <see cref="Model.Selection"/> to the clipboard. 
    /// This command contains both keyboard shortcuts (Ctrl+C and Ctrl+Ins) and context menu item for that purpose. 		
    /// </summary>
    public class CopyCommand : SelectionEnabledCommand
    {
        /// <summary>
        /// Copying does not change content, so it stays enabled in read-only ranges, read-only mode
        /// and protected documents.
        /// </summary>
        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }

        protected override CanExecuteBehaviorInProtectedDocument  CanExecuteBehaviorInProtectedDocument
        {
            get
            {
                return CanExecuteBehaviorInProtectedDocument.Always;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CopyCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public CopyCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override bool CanExecuteInReadOnlyMode
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // Enabled only while the selection is non-empty, which the base class tracks.
            this.AssociatedRichTextBox.Copy();
        }
    }
}
