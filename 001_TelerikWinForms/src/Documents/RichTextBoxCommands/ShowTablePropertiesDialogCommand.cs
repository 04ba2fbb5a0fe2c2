/*
 * Opens the table properties dialog; it counts as a table-selection command and tells the base
 * class not to refocus the caret afterwards.
 */
using System.Windows.Forms;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowTablePropertiesDialogCommand : TableContextCommandBase
    {
        public ShowTablePropertiesDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return false;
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
            AssociatedRichTextBox.ShowTablePropertiesDialog();
        }
    }
}
