/*
 * Replaces the selection with the table cell that holds the caret; it is allowed in read-only mode
 * and flagged as a table-selection command for its base class.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class SelectTableCellCommand : TableContextCommandBase
    {
        public SelectTableCellCommand(RichTextEditor.RadRichTextBox editor)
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
            // The cell box is used without a check, so the caret must be inside a table cell when
            // this runs.
            TableCell cell = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentTableCellBox().AssociatedTableCell;
            // Clearing first makes this cell the only selected element.
            this.AssociatedRichTextBox.Document.Selection.Clear();
            this.AssociatedRichTextBox.Document.Selection.AddTableCellToSelection(cell);
        }
    }
}
