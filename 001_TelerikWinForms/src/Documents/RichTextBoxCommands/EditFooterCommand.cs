using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command for starting editing the footer content. Changes the <see cref="RadRichTextBox.LayoutMode" />
    /// to <see cref="DocumentLayoutMode.Paged" />, if it is not already, and sets focus on the footer.
    /// </summary>
    /// <seealso cref="EditHeaderCommand" />
    public class EditFooterCommand : RichTextBoxCommandBase
    {
        
        /// <summary>
        /// Entering header editing does not change content, so it is allowed in read-only ranges.
        /// </summary>
        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="EditFooterCommand" /> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public EditFooterCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override CommandTargets SupportedTargets
        {
            get
            {
                // Available only from the document body; from inside a header or footer the
                // command does not apply.
                return CommandTargets.DocumentBody;
            }
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // The layout mode is set first because headers and footers exist only in paged layout,
            // so focusing them earlier would have no target.
            this.AssociatedRichTextBox.LayoutMode = DocumentLayoutMode.Paged;
            this.AssociatedRichTextBox.FocusFooter();
        }
    }
}
