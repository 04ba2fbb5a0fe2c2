/*
 * Reports an exception thrown by a document command and whether it happened during undo; the
 * command and its context stay visible only inside the assembly.
 */
namespace Telerik.WinForms.Documents.History
{
	using System;
	using Commands;

	public class DocumentCommandErrorEventArgs : EventArgs
	{
		public bool IsInUndo { get; private set; }

		internal IDocumentCommand Command { get; set; }
		internal DocumentCommandContextBase CommandContext { get; set; }
		public Exception Exception { get; private set; }

		internal DocumentCommandErrorEventArgs(IDocumentCommand command, DocumentCommandContextBase context,
			Exception exception, bool isInUndo)
		{
			this.Command = command;
			this.CommandContext = context;
			this.Exception = exception;
			this.IsInUndo = isInUndo;
		}
	}
}
