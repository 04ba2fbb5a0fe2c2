namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command that cuts the current <see cref="Model.Selection"/> to the clipboard. 
    /// This command contains both keyboard shortcuts (Ctrl+X and Shift+Del) and context menu item for that purpose. 		
    /// </summary>
    public class CutCommand : SelectionEnabledCommand
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CutCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public CutCommand(RichTextEditor.RadRichTextBox editor) : base(editor)
        {
        }

        /// <summary>
        /// Marked as deleting because cutting removes the selected content, unlike copy.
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
            // Enabled only while text is selected, as tracked by the base class.
            this.AssociatedRichTextBox.Cut();
        }
    }
}
