/*
 * Opens the insert hyperlink dialog, keeping its availability in a flag that a selection listener
 * recomputes. The flag is true when the selection is empty or holds exactly one range, and every
 * change to it raises CanExecuteChanged.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowInsertHyperlinkDialogCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Stays false until the selection listener first calls UpdateCanExecute.
        /// </summary>
        private bool canExecute;
        private SelectionContextListener selectionContextListener;

        public ShowInsertHyperlinkDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
            this.selectionContextListener = new SelectionContextListener(editor, this.UpdateCanExecute);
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
            AssociatedRichTextBox.ShowInsertHyperlinkDialog();
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            return this.canExecute;
        }

        private void UpdateCanExecute()
        {
            // Example: an empty selection gives true, one range gives true and two disjoint ranges
            // give false.
            bool newCanExecute = !this.AssociatedRichTextBox.Document.Selection.IsEmpty ? this.AssociatedRichTextBox.Document.Selection.Ranges.Count == 1 : true;
            // CanExecuteChanged is raised only when the value actually changes.
            if (this.canExecute != newCanExecute)
            {
                this.canExecute = newCanExecute;
                this.OnCanExecuteChanged();
            }
        }
    }
}
