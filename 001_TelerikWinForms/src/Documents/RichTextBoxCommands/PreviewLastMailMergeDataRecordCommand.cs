using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Implements the command to preview the last mail merge data record.
    /// </summary>
    public class PreviewLastMailMergeDataRecordCommand : MailMergeDataSourceContextCommandBase
    {
        public PreviewLastMailMergeDataRecordCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// Availability depends on the mail-merge data source, as handled by the base class.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.PreviewLastMailMergeDataRecord();
        }
    }
}
