/*
 * Opens the insert symbol window, is flagged as a deleting command and tells the base class not to
 * refocus the caret afterwards.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowInsertSymbolWindowCommand : RichTextBoxCommandBase
    {
        protected override bool IsDeletingCommand
        {
            get
            {
                return true;
            }
        }

        public ShowInsertSymbolWindowCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowInsertSymbolWindow();
        }

        protected override bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return false;
            }
        }
    }
}
