using Telerik.WinForms.Documents.History;
using System;

namespace Telerik.WinForms.Documents.Commands
{
	/// <summary>
	/// Provides API for undo command execution.
	/// </summary>
	internal abstract class UndoableDocumentCommandBase<T> : DocumentCommandBase<T>, IUndoableDocumentCommand 
		where T : DocumentCommandContextBase
	{
		/// <summary>
		/// Prepares command execution context states before executing command logic.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		protected abstract void PreserveStateBeforeExecute(T context);

		/// <summary>
		/// Override this method to perform undo logic.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		protected abstract void UndoOverride(T context);

		/// <summary>
		/// Preserves caret position, selection and command state before the first execution when history is enabled.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		protected override void OnExecuting(DocumentCommandContextBase context)
		{
			base.OnExecuting(context);
			// State is captured only on the first run with history on; redo reuses the first
			// snapshot.
			if (context.IsFirstExecution && context.Document.History.IsEnabled)
			{
				this.PreserveCaretPositionAndSelectionBeforeExecute(context);
				T castedContext = (T)context;
				this.PreserveStateBeforeExecute(castedContext);
			}
		}
		
		/// <summary>
		/// Determines whether the command can be undone.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		/// <returns>Indicates whether the command can be undone.</returns>
		public bool CanUndo(DocumentCommandContextBase context)
		{
			// With history disabled, undo is always refused, whatever the override returns.
			if (context.Document.History.IsEnabled)
			{
				return this.CanUndoOverride((T)context);
			}

			return false;
		}

		/// <summary>
		/// Override this method to filter out undo of command based on command execution context.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		/// <returns>Indicates whether the command can be undone.</returns>
		protected virtual bool CanUndoOverride(T context)
		{
			return true;
		}

		/// <summary>
		/// Cancels the command execution and restores document state before execution.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		/// <returns>Indicates whether this command was successfully undone.</returns>
		public bool Undo(DocumentCommandContextBase context)
		{
			Utils.Guard.ThrowExceptionIfNull(context, "context");

			if (!this.CanUndo(context))
			{
				return false;
			}

			T castedContext = (T)context;

			DocumentCommandExecutingEventArgs e = new DocumentCommandExecutingEventArgs(this, context, true);
			context.Document.OnCommandExecuting(e);
			if (e.Cancel)
			{
				return false;
			}

			try
			{
				using (CommandExecutionScope scope = new CommandExecutionScope(context.Document))
				{
					// PrepareUndoExecute runs inside the same execution scope as UndoOverride, so
					// its changes are grouped with the undo.
					this.PrepareUndoExecute(castedContext);
					this.UndoOverride(castedContext);
				}
			}
			catch (Exception error)
			{
				DocumentCommandErrorEventArgs errorArgs = new DocumentCommandErrorEventArgs(this, context, error, true);
				context.Document.OnCommandError(errorArgs);
				return false;
			}

			// The caret is restored only after the scope closes, so it lands on the post-undo
			// layout.
			this.RestoreOriginalCaretPositionAndSelection(context);			
			context.Document.OnCommandExecuted(new DocumentCommandExecutedEventArgs(this, context, true));
			return true;
		}

		/// <summary>
		/// Override this method to execute logic which should happen before the undo command execution.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		protected virtual void PrepareUndoExecute(T context)
		{
		}
		
		/// <summary>
		/// Re-executes the command.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		/// <returns>Indicates whether this command was successfully redone.</returns>
		public bool Redo(DocumentCommandContextBase context)
		{
			try
			{
				using (CommandExecutionScope scope = new CommandExecutionScope(context.Document))
				{
					// Putting the caret back to its pre-execution spot lets Execute redo the work
					// at the original position.
					this.RestoreOriginalCaretPositionAndSelection(context);
					T castedContext = (T)context;
					this.PrepareRedoExecute(castedContext);
					// The nested Execute raises its own events and catches its own errors; this
					// outer catch only covers failures in the preparation steps.
					return this.Execute(context);
				}
			}
			catch (Exception error)
			{
				DocumentCommandErrorEventArgs errorArgs = new DocumentCommandErrorEventArgs(this, context, error, false);
				context.Document.OnCommandError(errorArgs);
				return false;
			}
		}

		/// <summary>
		/// Override this method to execute logic which should happen before the redo command execution.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		protected virtual void PrepareRedoExecute(T context)
		{
		}

		/// <summary>
		/// Perform additional initialization before first execution of command.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		protected virtual void InitializeContextOnFirstExecute(T context)
		{
		}

		/// <summary>
		/// Prepares <see cref="DocumentCommandContextBase.SelectionBefore"/> to track changes to document model.
		/// Call this method only if you anticipate that document selection might change before execution
		/// </summary>
		/// <param name="context">Command execution context.</param>
		protected void PreserveCaretPositionAndSelectionBeforeExecute(DocumentCommandContextBase context)
		{
			if (context.ShouldSaveCaretPositionAndSelection)
			{
				context.CaretPositionBefore = new DocumentPosition(context.Document.CaretPosition);
				// Anchoring to the box index lets the position be rebuilt after the document
				// content has changed.
				context.CaretPositionBefore.AnchorToCurrentBoxIndex();
				context.SelectionBefore = CommandHelper.SaveSelection(context.Document);
				if (context.SelectionBefore != null)
				{
					context.SelectionBefore.AnchorSelectionPositions();
				}

				if (context.ShouldTrackChanges)
				{
					// Revision info is captured once so that redone edits keep the original author
					// and time.
					context.RevisionInfo = context.Document.CreateRevisionInfo();
				}
			}
		}

		/// <summary>
		/// Restores caret position and selection state from before this command was executed.
		/// Call this method only if you anticipate that document selection might change before execution
		/// and you need to restore it to the state before the command was executed.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		protected void RestoreOriginalCaretPositionAndSelection(DocumentCommandContextBase context)
		{
			if (context.ShouldSaveCaretPositionAndSelection)
			{
				// Before the caret moves, the saved position is rebuilt from its anchor and then
				// anchored again so it can be used for the next undo or redo.
				context.CaretPositionBefore.RestorePositionFromBoxIndex();
				context.Document.CaretPosition.MoveToPosition(context.CaretPositionBefore);
				context.CaretPositionBefore.AnchorToCurrentBoxIndex();
				if (context.SelectionBefore != null)
				{
					// The anchor is removed before restoring so that restoring the selection does
					// not move the saved positions.
					context.SelectionBefore.RemoveSelectionPositionsAnchor();
					CommandHelper.RestoreSelection(context.Document, context.SelectionBefore);
					context.SelectionBefore.AnchorSelectionPositions();
				}
				else
				{
					context.Document.Selection.Clear();
				}
			}
		}

		protected void PreserveCaretPositionAndSelectionAfterExecute(DocumentCommandContextBase context)
		{
			context.CaretPositionAfter = new DocumentPosition(context.Document.CaretPosition);
			context.CaretPositionAfter.AnchorToCurrentBoxIndex();
			context.SelectionAfter = CommandHelper.SaveSelection(context.Document);
			if (context.SelectionAfter != null)
			{
				context.SelectionAfter.AnchorSelectionPositions();
			}
		}

		protected void RestoreCaretPositionAndSelectionBeforeUndo(DocumentCommandContextBase context)
		{
			// This expects PreserveCaretPositionAndSelectionAfterExecute to have run, or
			// CaretPositionAfter is null.
			context.CaretPositionAfter.RestorePositionFromBoxIndex();
			context.Document.CaretPosition.MoveToPosition(context.CaretPositionAfter);
			context.CaretPositionAfter.AnchorToCurrentBoxIndex();
			if (context.SelectionAfter != null)
			{
				context.SelectionAfter.RemoveSelectionPositionsAnchor();
				CommandHelper.RestoreSelection(context.Document, context.SelectionAfter);
				context.SelectionAfter.AnchorSelectionPositions();
			}
			else
			{
				context.Document.Selection.Clear();
			}
		}
	}
}
