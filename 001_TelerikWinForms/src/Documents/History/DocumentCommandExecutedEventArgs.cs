using System;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.History
{
	/// <summary>Arguments for the RadDocumentEditor <see cref="RadDocumentEditor.CommandExecuted"/> event.</summary>
	public class DocumentCommandExecutedEventArgs : EventArgs
	{
		/// <summary>
		/// Command and context stay internal; public handlers see only IsInUndo.
		/// </summary>
		internal IDocumentCommand Command { get; private set; }
		internal DocumentCommandContextBase CommandContext { get; private set; }

		/// <summary>Gets a value indicating whether the <see cref="DocumentCommandExecutedEventArgs.Command" /> is in undo stack.</summary>
		public bool IsInUndo { get; private set; }

		internal DocumentCommandExecutedEventArgs(IDocumentCommand command, DocumentCommandContextBase commandContext, bool isInUndo)
		{
			// Both command and context are required; null throws.
			Guard.ThrowExceptionIfNull(command, "command");
			Guard.ThrowExceptionIfNull(commandContext, "commandContext");

			this.Command = command;
			this.CommandContext = commandContext;
			this.IsInUndo = isInUndo;
		}
	}
}
