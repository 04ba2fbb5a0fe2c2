namespace Telerik.WinForms.Documents.Commands
{
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// Encapsulates context used for commands that use two delegates to do the work.
    /// </summary>
    internal class DelegateCommandContext : DocumentCommandContextBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DelegateCommandContext"/> class.
        /// </summary>
        public DelegateCommandContext(RadDocument document, System.Action<RadDocument> executeAction, System.Action<RadDocument> undoAction)
            : base(document)
        {
            // Either action may be null. DelegateCommand checks each one for null before calling
            // it.
            this.ExecuteAction = executeAction;
            // The undo action should reverse whatever the execute action did, because the command
            // keeps no state of its own.
            this.UndoAction = undoAction;
        }

        /// <summary>
        /// Gets the execute action.
        /// </summary>
        /// <value>The execute action.</value>
        public System.Action<RadDocument> ExecuteAction { get; private set; }

        /// <summary>
        /// Gets the undo action.
        /// </summary>
        /// <value>The undo action.</value>
        public System.Action<RadDocument> UndoAction { get; private set; }
    }
}
