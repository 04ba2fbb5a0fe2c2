using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command for deleting selected table.  		
    /// </summary>
    public class DeleteTableCommand : TableContextCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DeleteTableCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public DeleteTableCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// Marked deleting because the whole table and its content are removed.
        /// </summary>
        protected override bool IsDeletingCommand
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
            // The table is found from the caret or selection by the editor.
            this.AssociatedRichTextBox.DeleteTable();
        }
    }
}
