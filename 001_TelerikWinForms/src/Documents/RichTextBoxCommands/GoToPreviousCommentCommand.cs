using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Represents a command that navigates to the previous <see cref="Comment"/>. The command moves the current caret position and selects
    /// the commented content. 	
    /// </summary>	
    public class GoToPreviousCommentCommand : CommentCommandBase
    {
        /// <summary>
        /// Cached availability, refreshed by the context listener.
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
        /// The caret is not refocused after execution, matching the next-comment command.
        /// </summary>
        protected override bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GoToPreviousCommentCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public GoToPreviousCommentCommand(RadRichTextBox editor)
            : base(editor)
        {
            // Rechecks on caret and selection changes whether any comment is left.
            this.contextListener = new SelectionAndPositionContextListener(editor, this.UpdateCanExecute);
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.GoToPreviousComment();
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            return this.canExecute;
        }

        private void UpdateCanExecute()
        {
            // Enabled when any comment exists, not only before the caret.
            bool canExecute = this.AssociatedRichTextBox.Document.ContainsAnnotationMarkersOfType<CommentRangeStart>();

            if (this.canExecute != canExecute)
            {
                this.canExecute = canExecute;
                this.OnCanExecuteChanged();
            }
        }
    }
}
