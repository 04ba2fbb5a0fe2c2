namespace Telerik.WinForms.Documents.Commands
{
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// Represents a command that executes an insert operation.
    /// </summary>
    internal abstract class InsertCommandBase<T> : UndoableDocumentCommandBase<T> where T:InsertCommandBaseContext
    {
        /// <summary>
        /// Performs insert specific operation.
        /// </summary>
        protected abstract void ExecuteInsertCore(T context);

        /// <summary>
        /// Preserves state needed for Undo before executing the command.
        /// </summary>
        protected override void PreserveStateBeforeExecute(T context)
        { }

        /// <summary>
        /// Called before executing the command.
        /// </summary>
        protected virtual void OnInsertCoreExecuting(T context)
        {
            // The start is anchored to a box index so that it can be recovered after the insert
            // rebuilds layout boxes.
            context.StartPosition = new DocumentPosition(context.Document.CaretPosition);
            context.StartPosition.AnchorToCurrentBoxIndex();
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        protected override void ExecuteOverride(T context)
        {            
            this.OnInsertCoreExecuting(context);

            this.ExecuteInsertCore(context);

            this.OnInsertCoreExecuted(context);

            // Global properties are updated once, after subclass hooks run, so that they see the
            // final state.
            context.Document.UpdateGlobalProperties();
        }

        /// <summary>
        /// Called after executing the command.
        /// </summary>
        protected virtual void OnInsertCoreExecuted(T context)
        {
            // The start is re-resolved because the insert may have replaced the box it was
            // anchored to.
            context.StartPosition.RestorePositionFromBoxIndex();
            context.StartPosition.AnchorToCurrentBoxIndex();

            // The caret after the insert marks the end of the inserted content. Undo deletes the
            // content from start to here.
            context.EndPosition = new DocumentPosition(context.Document.CaretPosition);
            context.EndPosition.AnchorToCurrentBoxIndex();
        }

        /// <summary>
        /// Prepares unreusable state before undoing the command.
        /// </summary>
        protected override void PrepareUndoExecute(T context)
        {
            context.StartPosition.RestorePositionFromBoxIndex();
            context.EndPosition.RestorePositionFromBoxIndex();
        }

        /// <summary>
        /// Undoes the command if possible.
        /// </summary>
        protected override void UndoOverride(T context)
        {
            context.Document.CaretPosition.MoveToPosition(context.StartPosition);
            context.Document.Selection.Clear();
            context.Document.Selection.AddSelectionStart(context.StartPosition);
            context.Document.Selection.AddSelectionEnd(context.EndPosition);

            // An insert that produced no content leaves an empty selection, and undo then deletes
            // nothing.
            if (!context.Document.Selection.IsEmpty)
            {
                bool isTrackChangesEnabled = context.Document.IsTrackChangesEnabled;
                // Track changes is turned off and all protections are ignored so that undo removes
                // the content outright instead of recording a deletion or being blocked. The
                // finally block restores the user's tracking setting even if Delete throws.
                context.Document.IsTrackChangesEnabled = false;
                try
                {
                    RadDocumentEditor editor = new RadDocumentEditor(context.Document);
                    editor.RespectReadOnlyRanges = false;
                    editor.RespectDocumentProtection = false;
                    editor.RespectNonDeletableRanges = false;
                    editor.Delete(true);
                }
                finally
                {
                    context.Document.IsTrackChangesEnabled = isTrackChangesEnabled;
                }
            }
        }
    }
}
