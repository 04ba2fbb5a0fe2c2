using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command for continuing the numbering on the current paragraph.
    /// </summary>
    /// <seealso cref="RestartNumberingCommand"/>	
    public class ContinueNumberingCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RichTextBoxCommands.ContinueNumberingCommand" /> class.
        /// </summary>
        /// <param name="radRichTextBox">The RadRichTextBox to associate the command with.</param>
        public ContinueNumberingCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        /// <summary>
        /// Executes the specified parameter.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // Acts on the paragraph at the caret; no enable check is overridden here, so the base
            // rules decide availability.
            this.AssociatedRichTextBox.ContinueListNumbering();
        }
    }
}
