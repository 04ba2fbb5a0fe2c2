/*
 * Opens the dialog for inserting a date or time, ignores the parameter and keeps the caret from
 * being refocused afterwards.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowInsertDateTimeDialogCommand : RichTextBoxCommandBase
    {
        public ShowInsertDateTimeDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowInsertDateTimeDialog();
        }

        protected override bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Flags this command to the base class as a deleting command.
        /// </summary>
        protected override bool IsDeletingCommand
        {
            get
            {
                return true;
            }
        }
    }
}
