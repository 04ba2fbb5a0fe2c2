using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    ///<summary>
    /// A base class for those commands that are enabled based on whether certain text is selected. 
    ///</summary>
    public abstract class SelectionEnabledCommand : RichTextBoxCommandBase
    {
        #region Fields

        /// <summary>
        /// Starts as false, matching an empty selection when the command is created.
        /// </summary>
        private bool canExecute;
        private SelectionContextListener selectionContextListener;

        #endregion

        #region Construction

        /// <summary>
        /// Initializes a new instance of the <see cref="SelectionEnabledCommand" /> class.
        /// </summary>
        /// <param name="editor">The editor the command is associated with.</param>
        public SelectionEnabledCommand(RadRichTextBox editor)
            : base(editor)
        {
            // Only selection changes matter here, so the selection-only listener is used instead
            // of one that also watches caret moves.
            this.selectionContextListener = new SelectionContextListener(editor, this.UpdateCanExecute);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Determines whether the command is in a state that allows it to be executed.
        /// </summary>
        /// <param name="parameter">The parameter associated with the command.</param>
        /// <returns>true if the command can be executed; otherwise, false.</returns>
        protected override bool CanExecuteOverride(object parameter)
        {
            return this.canExecute;
        }

        /// <summary>
        /// canExecute equals IsEmpty only when the cached state is stale; for example false with a
        /// non-empty selection means it must become true.
        /// </summary>
        private void UpdateCanExecute()
        {
            if (this.canExecute == this.AssociatedRichTextBox.Document.Selection.IsEmpty)
            {
                this.canExecute = !this.AssociatedRichTextBox.Document.Selection.IsEmpty;
                // The event is raised only on a real change, keeping UI refreshes to one per
                // transition.
                this.OnCanExecuteChanged();
            }
        }

        #endregion
    }
}
