/*
 * A table-context command that may run in read-only mode and counts as a table-selection command,
 * but whose ExecuteOverride has an empty body, so executing it changes nothing.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class SelectTableEmptyCommand : TableContextCommandBase
    {
        public SelectTableEmptyCommand(RichTextEditor.RadRichTextBox editor) : base(editor)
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
        }
    }
}
