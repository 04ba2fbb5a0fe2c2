/*
 * Base for listeners that call a callback whenever some part of the rich text box's current
 * document changes. Subclasses attach and detach their own document events. This class moves those
 * subscriptions from the old document to the new one across DocumentChanging and DocumentChanged.
 * It also calls the callback once at construction when a document is already loaded.
 */
using System;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners
{
    internal abstract class DocumentContextListener
    {
        private Action contextChangedHandler;
        private RadRichTextBox associatedRichTextBox;

        protected RadDocument Document
        {
            get
            {
                return this.associatedRichTextBox.Document;
            }
        }

        protected DocumentContextListener(RadRichTextBox radRichTextBox, Action contextChangedHandler)
        {
            this.associatedRichTextBox = radRichTextBox;
            this.contextChangedHandler = contextChangedHandler;
            this.associatedRichTextBox.DocumentChanging += this.AssociatedRichTextBox_DocumentChanging;
            this.associatedRichTextBox.DocumentChanged += this.AssociatedRichTextBox_DocumentChanged;

            // Runs the subclass override from the base constructor, before any derived constructor
            // body, so overrides must not rely on state set there.
            this.AttachDocumentEvents();

            if (this.associatedRichTextBox.Document != null)
            {
                this.contextChangedHandler();
            }
        }

        protected void ContextChangedEventHandler(object sender, EventArgs e)
        {
            this.contextChangedHandler();
        }

        protected abstract void DetachDocumentEvents();

        protected abstract void AttachDocumentEvents();

        private void AssociatedRichTextBox_DocumentChanged(object sender, EventArgs e)
        {
            this.AttachDocumentEvents();
            // Attaching before calling back means the callback sees the new document with its
            // events already wired.
            this.contextChangedHandler();
        }

        private void AssociatedRichTextBox_DocumentChanging(object sender, EventArgs e)
        {
            // Detaching here, while Document still returns the outgoing document, removes handlers
            // from the object they were added to.
            this.DetachDocumentEvents();
        }
    }
}
