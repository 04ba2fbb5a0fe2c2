/*
 * Replaces the selection with the whole table around the caret; it is allowed in read-only mode
 * and flagged as a table-selection command.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class SelectTableCommand : TableContextCommandBase
    {
        public SelectTableCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

		protected override bool CanExecuteInReadOnlyMode
		{
			get
			{
				return true;
			}
		}
		
		protected override bool IsTableSelectionEnabledCommand
        {
            get
            {
                return true;
            }
        }

        protected override void ExecuteOverride(object parameter)
        {
            // Walks from the caret's cell to its row and then to the row's table, so the caret
            // must be inside a table cell.
            TableCell cell = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentTableCellBox().AssociatedTableCell;
            // Clearing first leaves the table as the only selected element.
            this.AssociatedRichTextBox.Document.Selection.Clear();
            this.AssociatedRichTextBox.Document.Selection.AddDocumentElementToSelection(cell.Row.Table);
        }
    }
}
