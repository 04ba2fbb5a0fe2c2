using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command for deleting a selected table column. 			
    /// </summary>
    public class DeleteTableColumnCommand : TableContextCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DeleteTableColumnCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public DeleteTableColumnCommand(RadRichTextBox editor) : base(editor)
        {
        }

        /// <summary>
        /// Table commands that remove content are marked deleting, so the base class can apply its
        /// rules for deleting commands.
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
            // Applies to the column at the caret or selection; table context is checked by the
            // base class.
            this.AssociatedRichTextBox.DeleteTableColumn();
        }
    }
}
