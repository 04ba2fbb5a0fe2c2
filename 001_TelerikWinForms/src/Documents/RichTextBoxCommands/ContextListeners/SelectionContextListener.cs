using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners
{
    /// <summary>
    /// Listener that reacts only to selection changes, not caret moves, for commands that depend
    /// only on whether text is selected.
    /// </summary>
    class SelectionContextListener : DocumentContextListener
    {
        #region Fields

        private DelayedExecution delayedExecution;
        /// <summary>
        /// Kept alongside the base class copy of the editor; nothing in this class reads it.
        /// </summary>
        private RadRichTextBox radRichTextBox;

        #endregion

        public SelectionContextListener(RadRichTextBox radRichTextBox, Action contextChangedHandler)
            : base(radRichTextBox, contextChangedHandler)
        {
            this.radRichTextBox = radRichTextBox;
        }

        #region Methods

        protected override void DetachDocumentEvents()
        {
            if (this.Document != null)
            {
                this.Document.Selection.SelectionChanged -= this.Selection_SelectionChanged;
            }
        }

        protected override void AttachDocumentEvents()
        {
            if (this.Document != null)
            {
                this.Document.Selection.SelectionChanged += this.Selection_SelectionChanged;
            }
        }

        #endregion

        #region Event handlers

        /// <summary>
        /// The selection changed listener is implemented as a deferred execution in order to avoid events that fire more than once after a single operation.
        /// For example, setting different properties of the Selection will trigger different events. In the end, the context has changed once, but the event may be raised three times.
        /// </summary>
        private void Selection_SelectionChanged(object sender, EventArgs e)
        {
            // One delayed execution is reused, so several selection events from a single operation
            // raise the context change only once after the delay.
            if (this.delayedExecution == null)
            {
                this.delayedExecution = new DelayedExecution(() => this.ContextChangedEventHandler(sender, e), 20);
            }

            this.delayedExecution.Execute();
        }

        #endregion
    }
}
