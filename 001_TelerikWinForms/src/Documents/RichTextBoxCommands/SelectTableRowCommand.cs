/*
 * Selects the table row that holds the caret's cell; it is allowed in read-only mode and flagged
 * as a table-selection command.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class SelectTableRowCommand : TableContextCommandBase
    {
        public SelectTableRowCommand(RichTextEditor.RadRichTextBox editor)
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
            // The caret must be inside a table cell. The cell's Row goes to SelectTableRow without
            // clearing the selection first.
            TableCell cell = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentTableCellBox().AssociatedTableCell;
            this.AssociatedRichTextBox.Document.Selection.SelectTableRow(cell.Row);
        }
    }
}
