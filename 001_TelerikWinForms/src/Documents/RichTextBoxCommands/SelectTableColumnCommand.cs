/*
 * Selects the table column that holds the caret's cell; it is allowed in read-only mode and
 * flagged as a table-selection command.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class SelectTableColumnCommand : TableContextCommandBase
    {
        public SelectTableColumnCommand(RichTextEditor.RadRichTextBox editor)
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
            // The caret must be inside a table cell, because the box is used without a check. No
            // Clear call comes first, so SelectTableColumn alone decides the resulting selection.
            TableCell cell = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentTableCellBox().AssociatedTableCell;
            this.AssociatedRichTextBox.Document.Selection.SelectTableColumn(cell);
        }
    }
}
