/*
 * Selects the entire document of the associated editor, and reports itself allowed in read-only
 * ranges, in read-only mode and in protected documents.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.Documents.Commands;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class SelectAllCommand : RichTextBoxCommandBase
    {
        public SelectAllCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }

        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
            get
            {
                return CanExecuteBehaviorInProtectedDocument.Always;
            }
        }

		protected override bool CanExecuteInReadOnlyMode
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Available only when an editor is attached and that editor has a document.
		/// </summary>
		protected override bool CanExecuteOverride(object parameter)
        {
            if (AssociatedRichTextBox == null)
            {
                return false;
            }

            return AssociatedRichTextBox.Document != null;
        }

        /// <summary>
        /// Repeats the availability checks, so a direct Execute call without an editor or a
        /// document does nothing.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            if(AssociatedRichTextBox == null || AssociatedRichTextBox.Document == null)
            {
                return;
            }

            this.AssociatedRichTextBox.Document.Selection.SelectAll();
        }
    }
}
