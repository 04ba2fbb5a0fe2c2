using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command for changing the list level of selected paragraphs.   	
    /// </summary>
    public class DecrementParagraphListLevelCommand : ChangeParagraphListLevelCommand
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DecrementParagraphListLevelCommand"/> class.
        /// </summary>
        /// <param name="editor">The editor the command will be associated with.</param>
        public DecrementParagraphListLevelCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// Executes the specified parameter.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // Enablement comes from the list-level base command; this only lowers the level.
            this.AssociatedRichTextBox.DecrementParagraphListLevel();
        }
    }
}
