using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command for deleting selected table row. 			
    /// </summary>
    public class DeleteTableRowCommand : TableContextCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DeleteTableRowCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public DeleteTableRowCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// Gets a value indicating whether this command is deleting command.
        /// </summary>
        /// <value>
        /// <c>true</c> if this command is deleting command; otherwise, <c>false</c>.
        /// </value>
        protected override bool IsDeletingCommand
        {
            // Deleting rows removes content, so the base class treats it like other deleting
            // commands.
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
            // Applies to the row at the caret or selection.
            this.AssociatedRichTextBox.DeleteTableRow();
        }
    }
}
