/*
 * Wraps the editor's accept-all-revisions operation as a command, so the base class runs its
 * cancel, focus and error handling around this single call.
 */
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class AcceptAllRevisionsCommand : RichTextBoxCommandBase
    {
        #region Constructors

        public AcceptAllRevisionsCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        #endregion

        #region Implementation

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.AcceptAllRevisions();
        }

        #endregion
    }
}
