namespace Telerik.WinForms.Documents.Commands
{
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// Represents a command that calls delegates to execute and undo its operation.
    /// </summary>
    internal class DelegateCommand : UndoableDocumentCommandBase<DelegateCommandContext>
    {
        /// <summary>
        /// Preserves state needed for Undo before executing the command.
        /// </summary>
        /// <param name="context">The execute command context.</param>
        protected override void PreserveStateBeforeExecute(DelegateCommandContext context)
        {
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="context">The execute command context.</param>
        protected override void ExecuteOverride(DelegateCommandContext context)
        {
            // A null execute action makes execute a no-op, and the command is still recorded for
            // undo.
            if (context.ExecuteAction != null)
            {
                // The action receives the document from the context, so it acts on that document
                // and not on a captured one.
                context.ExecuteAction(context.Document);
            }
        }

        /// <summary>
        /// Undoes the command if possible.
        /// </summary>
        /// <param name="context">The execute command context.</param>
        protected override void UndoOverride(DelegateCommandContext context)
        {
            // A null undo action means undo does nothing. Any change made by the execute action
            // then stays in place.
            if (context.UndoAction != null)
            {
                context.UndoAction(context.Document);
            }
        }
    }
}
