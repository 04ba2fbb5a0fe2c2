using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Represents a command that navigates to the next <see cref="Comment"/>. The command moves the current caret position and selects
    /// the commented content. 	
    /// </summary>	
    public class GoToNextCommentCommand : CommentCommandBase
    {
        /// <summary>
        /// Cached so the whole document is not rescanned on every CanExecute query.
        /// </summary>
        private bool canExecute;
        private DocumentContextListener contextListener;

        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Focus is not moved back to the caret, so focus stays where the navigation left it.
        /// </summary>
        protected override bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GoToNextCommentCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public GoToNextCommentCommand(RadRichTextBox editor)
            : base(editor)
        {
            // Availability is rechecked on caret and selection changes, which also follow edits
            // that add or remove comments.
            this.contextListener = new SelectionAndPositionContextListener(editor, this.UpdateCanExecute);
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.GoToNextComment();
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            return this.canExecute;
        }

        private void UpdateCanExecute()
        {
            // Enabled when any comment exists in the document, not only after the caret.
            bool canExecute = this.AssociatedRichTextBox.Document.ContainsAnnotationMarkersOfType<CommentRangeStart>();

            if (this.canExecute != canExecute)
            {
                this.canExecute = canExecute;
                this.OnCanExecuteChanged();
            }
        }
    }
}
