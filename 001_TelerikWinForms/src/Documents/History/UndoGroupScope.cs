/*
 * Wraps an undo group around a block of edits for use in a using statement. The constructor opens
 * a group on the document's history, starts modifying the document, and suspends selection and
 * caret events. Dispose ends or cancels the group and then resumes those in reverse order. Calling
 * Cancel before disposing makes Dispose undo the group's changes instead of keeping them as an
 * undo action.
 */
namespace Telerik.WinForms.Documents.History
{
    using System;
    using Telerik.WinForms.Documents.Model;

    class UndoGroupScope : IDisposable
    {
        bool isUndoGroupOpened;
        readonly RadDocument document;
        readonly string displayText;
        /// <summary>
        /// Set by Cancel and read only in Dispose.
        /// </summary>
        bool shouldCancel;

        public UndoGroupScope(RadDocument document, string displayText)
        {
            this.document = document;
            this.Document.History.BeginUndoGroup();
            this.isUndoGroupOpened = true;
            this.displayText = displayText;
            this.Document.BeginModifyingDocument();

            this.Document.Selection.BeginUpdate();
            this.Document.CaretPosition.SuspendChangeEvents();
            this.Document.CaretPosition.SuspendLocationEvents();
        }

        public RadDocument Document
        {
            get
            {
                return this.document;
            }
        }

        public void Dispose()
        {
            // Cleared below, so a second Dispose does nothing.
            if (this.isUndoGroupOpened)
            {
                if (shouldCancel)
                {
                    this.Document.History.CancelUndoGroup();
                }
                else
                {
                    this.Document.History.EndUndoGroup(this.displayText);
                }

                this.isUndoGroupOpened = false;
                this.Document.CaretPosition.ResumeLocationEvents();
                this.Document.CaretPosition.ResumeChangeEvents(true);

                this.Document.Selection.EndUpdate();
                this.Document.EndModifyingDocument();
            }
        }

        /// <summary>
        /// Only flags the scope; the undo itself happens in Dispose. A second call, or any call
        /// after Dispose, throws.
        /// </summary>
        public void Cancel()
        {
            if (this.isUndoGroupOpened)
            {
                if (!shouldCancel)
                {
                    shouldCancel = true;
                }
                else
                {
                    throw new InvalidOperationException("Group already canceled");
                }
            }
            else
            {
                throw new InvalidOperationException("Closing group that is already closed");
            }
        }
    }
}
