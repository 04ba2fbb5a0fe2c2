/*
 * Base for commands that may run only while the document's mail merge data source has an items
 * source. A mail merge context listener calls UpdateCanExecute, which caches that state and raises
 * CanExecuteChanged only when it flips; CanExecuteOverride returns the cached flag once the base
 * checks have passed.
 */
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public abstract class MailMergeDataSourceContextCommandBase : RichTextBoxCommandBase
    {
        #region Fields

        /// <summary>
        /// Starts false, so derived commands stay disabled until the listener first finds an items
        /// source.
        /// </summary>
        private bool canExecute;
        private DocumentContextListener contextListener;

        #endregion

        #region Constructor

        protected MailMergeDataSourceContextCommandBase(RadRichTextBox editor)
            : base(editor)
        {
            this.contextListener = new MailMergeDataSourceContextListener(this.AssociatedRichTextBox, this.UpdateCanExecute);
        }

        #endregion

        #region Properties

        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }

        #endregion

        #region Methods

        protected override bool CanExecuteOverride(object parameter)
        {
            return this.canExecute;
        }

        private void UpdateCanExecute()
        {
            bool hasItemsSource = this.AssociatedRichTextBox.Document.MailMergeDataSource.ItemsSource != null;

            // Raising only on a real change avoids needless re-queries by bound controls.
            if (this.canExecute != hasItemsSource)
            {
                this.canExecute = hasItemsSource;
                this.OnCanExecuteChanged();
            }
        }

        #endregion
    }
}
