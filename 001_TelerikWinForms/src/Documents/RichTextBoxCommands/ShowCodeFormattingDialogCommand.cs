/*
 * Opens the code formatting dialog, and keeps its availability in a cached flag that a
 * selection-and-position listener recomputes. The flag is true when there is at most one selection
 * range and the inline at the caret or selection either lies in a code annotation range or lies
 * outside any non-editable range. CanExecuteChanged is raised whenever the flag flips.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowCodeFormattingDialogCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Starts as false, so the command stays disabled until the listener first calls
        /// UpdateCanExecute.
        /// </summary>
        private bool canExecute;
        private DocumentContextListener contextListener;

        protected override bool IsDeletingCommand
        {
            get
            {
                return true;
            }
        }

        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }

        public ShowCodeFormattingDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
            // The listener is given UpdateCanExecute as its callback, and this field holds a
            // reference to it.
            this.contextListener = new SelectionAndPositionContextListener(editor, this.UpdateCanExecute);
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ShowCodeFormattingDialog();
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            return this.canExecute;
        }

        private void UpdateCanExecute()
        {
            bool newCanExecute = ShowCodeFormattingDialogCommand.CanExecuteInsertOrUpdateCodeBlock(this.AssociatedRichTextBox.Document);
            // CanExecuteChanged is raised only when the value actually changes.
            if (this.canExecute != newCanExecute)
            {
                this.canExecute = newCanExecute;
                this.OnCanExecuteChanged();
            }
        }

		private static bool CanExecuteInsertOrUpdateCodeBlock(Model.RadDocument document)
		{
			// Multiple ranges, for example two disjoint selections, rule the command out.
			if (document.Selection.Ranges.Count > 1)
			{
				return false;
			}

			Inline inline = Commands.CommandHelper.GetInlineFromCaretPositionOrSelection(document);
			if (inline != null)
			{
				// This test comes before the non-editable test, so a code block counts even when
				// it sits in a non-editable range.
				bool isInCodeRange = document.IsInAnnotationRange<CodeAnnotationRangeStart>(inline, true);
				if (isInCodeRange)
				{
					return true;
				}
				else
				{
					if (!document.IsInNonEditableRange(inline))
					{
						return true;
					}
				}
			}

			// Reached when no inline is found, or when the inline is outside any code range and
			// inside a non-editable range.
			return false;
		}
    }
}
