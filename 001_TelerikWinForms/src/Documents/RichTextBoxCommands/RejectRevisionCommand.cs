/*
 * Command that rejects the revision at the current position, when there is one, and then moves to
 * the next revision.
 */
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class RejectRevisionCommand : RichTextBoxCommandBase
    {
        public RejectRevisionCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            Revision revision = this.AssociatedRichTextBox.Document.GetCurrentRevision();
            if (revision != null)
            {
                this.AssociatedRichTextBox.RejectRevision(revision);
            }
            // Navigation runs even when no current revision was found, so the command still
            // advances to the next revision.
            this.AssociatedRichTextBox.GoToNextRevision();
        }
    }
}
