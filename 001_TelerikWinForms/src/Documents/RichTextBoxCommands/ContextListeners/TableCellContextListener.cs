/*
 * Adds the document's PresentationChanged event to the caret and selection events its base listens
 * to, so the context handler also runs when the document's presentation changes.
 */
using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners
{
    class TableCellContextListener : SelectionAndPositionContextListener
    {
        public TableCellContextListener(RadRichTextBox radRichTextBox, Action contextChangedHandler)
            : base(radRichTextBox, contextChangedHandler)
        {
        }

        protected override void DetachDocumentEvents()
        {
            base.DetachDocumentEvents();

            if (this.Document != null)
            {
                this.Document.PresentationChanged -= this.ContextChangedEventHandler;
            }
        }

        protected override void AttachDocumentEvents()
        {
            // The base wires caret and selection handlers first; PresentationChanged calls the
            // handler directly, without the DelayedExecution the base puts in front of selection
            // changes.
            base.AttachDocumentEvents();

            if (this.Document != null)
            {
                this.Document.PresentationChanged += this.ContextChangedEventHandler;
            }
        }
    }
}
