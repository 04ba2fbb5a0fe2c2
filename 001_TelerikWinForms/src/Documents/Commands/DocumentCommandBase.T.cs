using System;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Commands {
	/// <summary>
	/// Provides API for document command execution.
	/// </summary>
	internal abstract class DocumentCommandBase<T> : IDocumentCommand
		where T : DocumentCommandContextBase {
		/// <summary>
		/// Override this method to perform command logic.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		protected abstract void ExecuteOverride(T context);

		/// <summary>
		/// Determines whether this command can be executed.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		/// <returns>Indicates whether this command can be executed.</returns>
		public bool CanExecute(DocumentCommandContextBase context) {
			Guard.ThrowExceptionIfNull(context, "context");
			// Layout must be current because the overrides read layout boxes and hierarchical
			// indexes.
			context.Document.EnsureDocumentMeasuredAndArranged();
			return this.CanExecuteOverride((T)context);
		}

		/// <summary>
		/// Override this method to filter out execution of command based on command execution context.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		/// <returns>Indicates whether this command can be executed.</returns>
		protected virtual bool CanExecuteOverride(T context) {
			return true;
		}

		/// <summary>
		/// Executes the command.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		/// <returns>Indicates whether this command was successfully executed.</returns>
		public bool Execute(DocumentCommandContextBase context) {
			Guard.ThrowExceptionIfNull(context, "context");
			// This measures inside Begin/EndCommandExecute so that this first layout pass counts
			// as part of the command.
			this.EnsureDocumentMeasuredAndArranged(context.Document);

			if (!this.CanExecute(context)) {
				return false;
			}

			DocumentCommandExecutingEventArgs e = new DocumentCommandExecutingEventArgs(this, context, false);
			context.Document.OnCommandExecuting(e);
			// An Executing handler can veto the command; in that case context hooks are not run.
			if (e.Cancel) {
				return false;
			}

			// The context initializes itself before the command's own pre-execute hook, so
			// overrides can rely on values the context captured.
			context.OnExecuting();
			this.OnExecuting(context);

			try {
				using (CommandExecutionScope scope = new CommandExecutionScope(context.Document)) {
					this.ExecuteOverride((T)context);
				}
			} catch (Exception error) {
				DocumentCommandErrorEventArgs errorArgs = new DocumentCommandErrorEventArgs(this, context, error, false);
				context.Document.OnCommandError(errorArgs);
				return false;
			}

			// Clearing IsFirstExecution only after success means a failed first run is still
			// treated as the first one on retry.
			context.OnExecuted();
			context.Document.OnCommandExecuted(new DocumentCommandExecutedEventArgs(this, context, false));
			return true;
		}

		private void EnsureDocumentMeasuredAndArranged(Model.RadDocument doc) {
			if (!doc.HasBeenMeasured) {
				doc.BeginCommandExecute();
				doc.EnsureDocumentMeasuredAndArranged();
				doc.EndCommandExecute();
			}
		}

		/// <summary>
		/// Override this method to execute logic which should happen before the command execution.
		/// </summary>
		/// <param name="context">Command execution context.</param>
		protected virtual void OnExecuting(DocumentCommandContextBase context) { }
	}
}
