using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command for decreasing the font size of the selected text.  	
    /// </summary>
    public class DecrementFontSizeCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DecrementFontSizeCommand"/> class.
        /// </summary>
        /// <param name="radRichTextBox">The RadRichTextBox to associate the command with.</param>
        public DecrementFontSizeCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        /// <summary>
        /// Executes the specified parameter.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // Applies to the current selection or caret formatting; range limits are left to the
            // editor.
            this.AssociatedRichTextBox.DecrementFontSize();
        }
    }
}
