/*
 * Updates the field whose start GetCurrentOuterFieldRangeStart returns for the current position,
 * passing it to the editor's UpdateField.
 */
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class UpdateFieldCommand : FieldRangeStartBaseCommandBase<FieldRangeStart>
    {
        public UpdateFieldCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            FieldRangeStart fieldStart = this.GetCurrentOuterFieldRangeStart();
            this.AssociatedRichTextBox.UpdateField(fieldStart);
        }
    }
}
