using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command for reducing the left indentation of a <see cref="Model.Paragraph"/>. 				
    /// </summary>
    public class DecrementParagraphLeftIndentCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RichTextBoxCommands.DecrementParagraphLeftIndentCommand" /> class.
        /// </summary>
        /// <param name="radRichTextBox">The RadRichTextBox to associate the command with.</param>
        public DecrementParagraphLeftIndentCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        /// <summary>
        /// Executes the specified parameter.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.DecrementParagraphLeftIndent();
        }

        /// <summary>
        /// A null or false parameter means only the current paragraphs are checked;
        /// Convert.ToBoolean turns null into false.
        /// </summary>
        protected override bool CanExecuteOverride(object parameter)
        {
            bool applyToAllParagraphs = System.Convert.ToBoolean(parameter);

            // The shared helper applies the same rule as the matching increment command.
            return ParagraphChangeIndentCommandHelper.CanExecute(this.AssociatedRichTextBox, applyToAllParagraphs);
        }
    }
}
