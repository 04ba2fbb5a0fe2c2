/*
 * Command that rejects every revision in the document by delegating to the editor. It ignores its
 * parameter and adds no availability checks of its own.
 */
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class RejectAllRevisionsCommand : RichTextBoxCommandBase
    {
        public RejectAllRevisionsCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.RejectAllRevisions();
        }
    }
}
