/*
 * Opens the bookmark management dialog for the document body only. Its availability is a flag that
 * a selection listener recomputes: true for an empty selection or a single range, with
 * CanExecuteChanged raised whenever the flag changes.
 */
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowManageBookmarksDialogCommand : RichTextBoxCommandBase
    {
        private readonly SelectionContextListener selectionContextListener;

        /// <summary>
        /// Stays false until the listener first calls UpdateCanExecute.
        /// </summary>
        private bool canExecute;

        public ShowManageBookmarksDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
            this.selectionContextListener = new SelectionContextListener(editor, this.UpdateCanExecute);
        }

        /// <summary>
        /// Restricts the command to the document body as its target.
        /// </summary>
        protected override CommandTargets SupportedTargets
        {
            get
            {
                return CommandTargets.DocumentBody;
            }
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ShowManageBookmarksDialog();
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            return this.canExecute;
        }

        protected override bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return false;
            }
        }

        private void UpdateCanExecute()
        {
            // Example: no selection gives true, one selected range gives true and a multi-range
            // selection gives false.
            bool newCanExecute = !this.AssociatedRichTextBox.Document.Selection.IsEmpty ? this.AssociatedRichTextBox.Document.Selection.Ranges.Count == 1 : true;
            if (this.canExecute != newCanExecute)
            {
                this.canExecute = newCanExecute;
                this.OnCanExecuteChanged();
            }
        }
    }
}
