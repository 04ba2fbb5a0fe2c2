/*
 * Command that restarts list numbering by delegating to the editor. It ignores its parameter and
 * keeps the base class's read-only and protection rules.
 */
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Implements the command which restarts list numbering.
    /// </summary>
    public class RestartNumberingCommand : RichTextBoxCommandBase
    {
        public RestartNumberingCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.RestartListNumbering();
        }
    }
}
