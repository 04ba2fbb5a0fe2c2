/*
 * Unmerges table cells through the editor, with availability decided by
 * CommandHelper.CanExecuteUnmergeTableCells for the current document.
 */
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Commands;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class UnmergeTableCellsCommand : TableContextCommandBase
    {
        public UnmergeTableCellsCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// The result depends only on the document; no command parameter plays a part.
        /// </summary>
        protected override bool CanExecuteOverride()
        {
           return CommandHelper.CanExecuteUnmergeTableCells(this.AssociatedRichTextBox.Document);
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.UnmergeTableCells();
        }
    }
}
