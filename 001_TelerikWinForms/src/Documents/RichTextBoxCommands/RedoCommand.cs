using System;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Implements the command which performs Redo operation.
    /// </summary>
    public class RedoCommand : RichTextBoxCommandBase
    {
        private DocumentHistoryContextListener listener;

        /// <summary>
        /// Gets a value indicating whether this command can be executed in the context
        /// of read only range in the document.
        /// </summary>
        protected override bool CanExecuteInReadOnlyRange { get { return true; } }

        /// <summary>
        /// Initializes a new instance of the <see cref="RedoCommand"/> class.
        /// </summary>
        /// <param name="editor">The associated RichTextEditor instance.</param>
        public RedoCommand(RadRichTextBox editor)
            : base(editor)
        {
            // The listener reports history changes so the Redo button's enabled state follows the
            // history.
            this.listener = new DocumentHistoryContextListener(this.AssociatedRichTextBox, new Action(this.ActionCommandExecuted));
        }

        /// <summary>
        /// Determines whether the command can be executed.
        /// </summary>
        /// <returns>
        /// true - if the command can be executed; otherwise - false.
        /// </returns>
        protected override bool CanExecuteOverride(object parameter)
        {
            // Enabled only while the history has undone actions to reapply.
            return this.AssociatedRichTextBox.Document.History.CanRedo;
        }

        /// <summary>
        /// Performs implementation.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.Redo();
        }

        private void ActionCommandExecuted()
        {
            // Any document history action may change CanRedo, so listeners are told to re-query.
            this.OnCanExecuteChanged();
        }
    }
}
