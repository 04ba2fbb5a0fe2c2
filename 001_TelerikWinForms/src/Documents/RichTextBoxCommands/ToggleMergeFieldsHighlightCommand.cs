/*
 * Toggles the editor's merge field highlighting and keeps two cached states in step with the
 * editor. The toggle state is raised as a change when the editor's highlight flag changes.
 * Executability tracks whether the mail merge data source has items and is refreshed by a context
 * listener. The command can run in read-only ranges and in protected documents.
 */
using System;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ToggleMergeFieldsHighlightCommand : ToggleCommandBase
    {
        /// <summary>
        /// Last toggle state reported; it starts false, so the first change to true raises an
        /// event.
        /// </summary>
        bool lastValue;

        private bool canExecute;
        private DocumentContextListener contextListener;

        protected override bool CanExecuteInReadOnlyRange
        {
	        get
	        {
                return true;
	        }
        }

        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
	        get
	        {
                return CanExecuteBehaviorInProtectedDocument.Always;
	        }
        }

        public ToggleMergeFieldsHighlightCommand(RadRichTextBox editor) : base(editor)
        {
            this.contextListener = new MailMergeDataSourceContextListener(this.AssociatedRichTextBox, this.UpdateCanExecute);
            AssociatedRichTextBox.ShowMergeFieldsHighlightChanged += this.AssociatedRichTextBox_ShowMergeFieldsHighlightChanged;
        }

        private void AssociatedRichTextBox_ShowMergeFieldsHighlightChanged(object sender, EventArgs e)
        {
            bool newValue = this.GetToggleState();
            if (this.lastValue != newValue)
            {
                OnToggleStateChanged(this.GetEventArgs());
                this.lastValue = newValue;
            }
        }

        protected override void ExecuteOverride(object parameter)
        {
            AssociatedRichTextBox.ToggleMergeFieldsHighlight();
        }

        protected internal override bool GetToggleState()
        {
            return AssociatedRichTextBox.ShowMergeFieldsHighlight;
        }

        protected override void UpdateSpanStyle()
        {
            //Do nothing, not on span
        }

        /// <summary>
        /// Returns the cached value, which stays false until the listener first calls
        /// UpdateCanExecute.
        /// </summary>
        protected override bool CanExecuteOverride(object parameter)
        {
            return canExecute;
        }

        private void UpdateCanExecute()
        {
            // Executable only while the document's mail merge data source has an ItemsSource;
            // CanExecuteChanged is raised only when this result flips.
            bool newCanExecute = this.AssociatedRichTextBox.Document.MailMergeDataSource.ItemsSource != null;
            if(newCanExecute != this.canExecute)
            {
                this.canExecute = newCanExecute;
                this.OnCanExecuteChanged();
            }
        }
    }
}
