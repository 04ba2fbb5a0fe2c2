/*
 * Saves the editor's document through a save dialog, and reports itself allowed in read-only
 * ranges, in read-only mode and in protected documents.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using System.IO;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class SaveCommand : RichTextBoxCommandBase
    {
        public SaveCommand(RichTextEditor.RadRichTextBox editor)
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

		protected override bool CanExecuteInReadOnlyMode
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

        /// <summary>
        /// A string parameter is handed to the dialog and any other parameter becomes null. The
        /// document is written only when ShowSaveDialog returns true, using the extension and the
        /// stream that the dialog produced.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            string extension = null;
            Stream outputStream = null;
            if (DocumentExporter.ShowSaveDialog(parameter as string, out extension, out outputStream))
            {
                DocumentExporter.Save(AssociatedRichTextBox.Document, outputStream, extension, AssociatedRichTextBox);
            }
        }
    }
}
