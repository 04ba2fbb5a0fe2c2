/*
 * Calls its callback when the current document's mail merge data source changes its items source.
 * The base class moves that single subscription across document changes.
 */
using System;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners
{
    internal class MailMergeDataSourceContextListener : DocumentContextListener
    {
        public MailMergeDataSourceContextListener(RadRichTextBox radRichTextBox, Action contextChangedHandler)
            : base(radRichTextBox, contextChangedHandler)
        {
        }

        protected override void DetachDocumentEvents()
        {
            // The null check covers the time when no document is loaded.
            if (this.Document != null)
            {
                this.Document.MailMergeDataSource.ItemsSourceChanged -= this.ContextChangedEventHandler;
            }
        }

        protected override void AttachDocumentEvents()
        {
            if (this.Document != null)
            {
                this.Document.MailMergeDataSource.ItemsSourceChanged += this.ContextChangedEventHandler;
            }
        }
    }
}
