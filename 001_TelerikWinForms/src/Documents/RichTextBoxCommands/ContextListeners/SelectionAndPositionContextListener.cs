using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners
{
    /// <summary>
    /// Listener that raises the context-changed handler when either the caret moves or the
    /// selection changes, so commands depending on both stay current.
    /// </summary>
    class SelectionAndPositionContextListener : DocumentContextListener
    {
        #region Fields

        private DelayedExecution delayedExecution;

        #endregion

        public SelectionAndPositionContextListener(RadRichTextBox radRichTextBox, Action contextChangedHandler)
            : base(radRichTextBox, contextChangedHandler)
        {
        }

        #region Methods

        /// <summary>
        /// Must remove exactly the handlers added in AttachDocumentEvents; a missing pair would
        /// keep a replaced document alive through its events.
        /// </summary>
        protected override void DetachDocumentEvents()
        {
            if (this.Document != null)
            {
                this.Document.CaretPosition.PositionChanged -= this.ContextChangedEventHandler;

                this.Document.Selection.SelectionChanged -= this.Selection_SelectionChanged;
            }
        }

        protected override void AttachDocumentEvents()
        {
            if (this.Document != null)
            {
                // Caret moves are forwarded at once, without the delay used for selection changes.
                this.Document.CaretPosition.PositionChanged += this.ContextChangedEventHandler;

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
            // The delayed execution is created once and reused, so repeated selection changes
            // within the delay collapse into one handler call.
            if (this.delayedExecution == null)
            {
                // The lambda captures the sender and arguments of the first event only; later
                // events reuse them, which is harmless as long as the handler ignores them.
                this.delayedExecution = new DelayedExecution(() => this.ContextChangedEventHandler(sender, e), 20);
            }

            this.delayedExecution.Execute();
        }

        #endregion
    }
}
