using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command for starting editing the header content. Changes the <see cref="RadRichTextBox.LayoutMode"/> 
    /// to <see cref="DocumentLayoutMode.Paged"/>, if it is not already, and sets focus on the header.	
    /// </summary>	
    /// <seealso cref="EditFooterCommand"/>
    public class EditHeaderCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Allowed in read-only ranges because it only switches the editing target.
        /// </summary>
        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="EditHeaderCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public EditHeaderCommand(RadRichTextBox editor)
            : base(editor)
        {
        }


        protected override CommandTargets SupportedTargets
        {
            get
            {
                // Limited to the document body, like the footer command.
                return CommandTargets.DocumentBody;
            }
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // Paged layout must be active before the header can receive focus.
            this.AssociatedRichTextBox.LayoutMode = DocumentLayoutMode.Paged;
            this.AssociatedRichTextBox.FocusHeader();
        }
    }
}
