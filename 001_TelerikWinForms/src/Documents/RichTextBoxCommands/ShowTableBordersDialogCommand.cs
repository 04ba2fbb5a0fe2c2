/*
 * Opens the table borders dialog, counts as a table-selection command and does not refocus the
 * caret afterwards. It is available only when the document has at least one selected table.
 */
using System.Linq;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowTableBordersDialogCommand : TableContextCommandBase
    {
        public ShowTableBordersDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override bool IsTableSelectionEnabledCommand
        {
            get
            {
                return true;
            }
        }

        protected override bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return false;
            }
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ShowTableBordersDialog();
        }

        /// <summary>
        /// Overrides the parameterless CanExecuteOverride. The result is true as soon as
        /// CommandHelper yields one selected table, because Any stops at the first element.
        /// </summary>
        protected override bool CanExecuteOverride()
        {
            return System.Linq.Enumerable.Any<Telerik.WinForms.Documents.Model.Table>(Telerik.WinForms.Documents.Commands.CommandHelper.GetSelectedTables(this.AssociatedRichTextBox.Document));
        }
    }
}
