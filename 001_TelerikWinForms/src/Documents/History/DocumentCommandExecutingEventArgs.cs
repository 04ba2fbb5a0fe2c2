/*
 * Cancelable arguments raised before a document command runs, telling handlers whether it is an
 * undo; the command and context are visible only within the assembly.
 */
using System.ComponentModel;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.History
{
	/// <summary>Arguments for the RadDocumentEditor <see cref="RadDocumentEditor.CommandExecuting"/> event.</summary>
	public class DocumentCommandExecutingEventArgs : CancelEventArgs
	{
		internal IDocumentCommand Command { get; private set; }

		internal DocumentCommandContextBase CommandContext { get; private set;}

		public bool IsInUndo { get; private set; }

		internal DocumentCommandExecutingEventArgs(IDocumentCommand command, DocumentCommandContextBase commandContext, 
				bool isInUndo)
		{
			// Rejects a null command or context at construction, so handlers never receive either
			// one missing.
			Guard.ThrowExceptionIfNull(command, "command");
			Guard.ThrowExceptionIfNull(commandContext, "commandContext");
				
			this.Command = command;
			this.CommandContext = commandContext;
			this.IsInUndo = isInUndo;
		}
	}
}
