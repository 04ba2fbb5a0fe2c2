/*
 * Pairs an undoable command with the context it ran in, so the change can be undone or redone
 * later. Both must be non-null; Undo and Redo hand the stored context back to the command and
 * return its result.
 */
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.History
{
	class DocumentChange
	{
		private readonly IUndoableDocumentCommand command;
		private readonly DocumentCommandContextBase commandContext;

		public IUndoableDocumentCommand Command { get { return this.command; } }

		public DocumentCommandContextBase CommandContext { get { return this.commandContext; } }

		public DocumentChange(IUndoableDocumentCommand command, DocumentCommandContextBase commandContext)
		{
			Guard.ThrowExceptionIfNull(command, "command");
			Guard.ThrowExceptionIfNull(commandContext, "commandContext");

			this.command = command;
			this.commandContext = commandContext;
		}

		internal bool Undo()
		{
			return this.Command.Undo(this.CommandContext);
		}

		internal bool Redo()
		{
			return this.Command.Redo(this.CommandContext);
		}
	}
}
