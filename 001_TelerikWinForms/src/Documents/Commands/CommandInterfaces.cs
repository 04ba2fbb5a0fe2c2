using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands
{
    /// <summary>
    /// A document command, run with a context that says what it acts on.
    /// </summary>
    internal interface IDocumentCommand
    {
        bool CanExecute(DocumentCommandContextBase context);

        bool Execute(DocumentCommandContextBase context);
    }

    /// <summary>
    /// A command the document history records, to undo and redo it.
    /// </summary>
    internal interface IUndoableDocumentCommand : IDocumentCommand
    {
        bool CanUndo(DocumentCommandContextBase context);

        bool Undo(DocumentCommandContextBase context);

        bool Redo(DocumentCommandContextBase context);
    }

    /// <summary>
    /// Marks the document as running a command while the scope is open: edits made then are the command's
    /// own and do not clear the undo history as direct edits do.
    /// </summary>
    internal sealed class CommandExecutionScope : IDisposable
    {
        private RadDocument document;

        public CommandExecutionScope(RadDocument document)
        {
            this.document = document;
            this.document.BeginCommandExecute();
        }

        public void Dispose()
        {
            if (this.document != null)
            {
                this.document.EndCommandExecute();
                this.document = null;
            }
        }
    }
}
