using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command for increasing the font size of the selected text.  	
    /// </summary>
    public class IncrementFontSizeCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RichTextBoxCommands.IncrementFontSizeCommand"/> class.
        /// </summary>
        /// <param name="radRichTextBox">The RadRichTextBox to associate the command with.</param>
        public IncrementFontSizeCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        /// <summary>
        /// Executes the specified parameter.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // Acts on the selection, or the caret formatting when nothing is selected, as the
            // editor defines.
            this.AssociatedRichTextBox.IncrementFontSize();
        }
    }
}
