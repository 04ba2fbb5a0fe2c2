/*
 * Accepts the revision at the current document position, if there is one, and then moves on to the
 * next revision, so repeated runs step through the revisions one at a time.
 */
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class AcceptRevisionCommand : RichTextBoxCommandBase
    {
        public AcceptRevisionCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        /// <summary>
        /// True is passed to the base class's permission check, which weighs the command as a
        /// deletion in protected ranges.
        /// </summary>
        protected override bool IsDeletingCommand
        {
            get
            {
                return true;
            }
        }

        protected override void ExecuteOverride(object parameter)
        {
            Revision revision = this.AssociatedRichTextBox.Document.GetCurrentRevision();

            if (revision != null)
            {
                this.AssociatedRichTextBox.AcceptRevision(revision);
            }

            // Runs even when no current revision was found, so the caret still advances.
            AssociatedRichTextBox.GoToNextRevision();
        }
    }
}
