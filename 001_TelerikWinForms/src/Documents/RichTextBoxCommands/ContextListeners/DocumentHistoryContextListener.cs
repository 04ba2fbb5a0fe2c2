/*
 * Calls its callback whenever the current document's history records, undoes, redoes, clears or
 * changes an action. All five history events route to the one base handler.
 */
using System;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners
{
    internal class DocumentHistoryContextListener : DocumentContextListener
    {
        public DocumentHistoryContextListener(RadRichTextBox radRichTextBox, Action contextChangedHandler)
            : base(radRichTextBox, contextChangedHandler)
        {
        }

        protected override void DetachDocumentEvents()
        {
            // The five removals mirror the five additions in AttachDocumentEvents. A history event
            // added to one list but not the other would leave a handler on the old document or
            // none on the new one.
            if (this.Document != null)
            {
                this.Document.History.ActionRecorded -= this.ContextChangedEventHandler;
                this.Document.History.UndoExecuted -= this.ContextChangedEventHandler;
                this.Document.History.RedoExecuted -= this.ContextChangedEventHandler;
                this.Document.History.Cleared -= this.ContextChangedEventHandler;
                this.Document.History.ActionChanged -= this.ContextChangedEventHandler;
            }
        }

        protected override void AttachDocumentEvents()
        {
            // Skipped when no document is loaded; DocumentChanged attaches again once one is set.
            if (this.Document != null)
            {
                this.Document.History.ActionRecorded += this.ContextChangedEventHandler;
                this.Document.History.UndoExecuted += this.ContextChangedEventHandler;
                this.Document.History.RedoExecuted += this.ContextChangedEventHandler;
                this.Document.History.Cleared += this.ContextChangedEventHandler;
                this.Document.History.ActionChanged += this.ContextChangedEventHandler;
            }
        }
    }
}
