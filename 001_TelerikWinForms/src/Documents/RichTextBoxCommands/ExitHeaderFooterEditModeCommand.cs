using System;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Represents a command for exiting the header/footer edit mode.
    /// <see cref="RadRichTextBox.IsInHeaderFooterEditMode" />
    /// </summary>	
    public class ExitHeaderFooterEditModeCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ExitHeaderFooterEditModeCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public ExitHeaderFooterEditModeCommand(RadRichTextBox editor)
            : base(editor)
        {
            // CanExecute reads the edit mode directly, so the change event has to be forwarded for
            // the UI to refresh.
            this.AssociatedRichTextBox.IsInHeaderFooterEditModeChanged += this.AssociatedRichTextBox_IsInHeaderFooterEditModeChanged;
        }

        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }
        
        /// <summary>
        /// Gets a <see cref="CommandTargets" /> value indicating the supported command targets.
        /// </summary>
        /// <value>
        /// Always returns <see cref="CommandTargets.HeaderFooter" />.
        /// </value>
        protected override CommandTargets SupportedTargets
        {
            get
            {
                // Only meaningful while a header or footer is being edited.
                return CommandTargets.HeaderFooter;
            }
        }

        /// <summary>
        /// Sets the <see cref="RadRichTextBox.IsInHeaderFooterEditMode"/> property to false
        /// and resume editing the document body.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.IsInHeaderFooterEditMode = false;
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            // Enabled only while header or footer edit mode is on.
            return this.AssociatedRichTextBox.IsInHeaderFooterEditMode;
        }

        private void AssociatedRichTextBox_IsInHeaderFooterEditModeChanged(object sender, EventArgs e)
        {
            this.OnCanExecuteChanged();
        }
    }
}
