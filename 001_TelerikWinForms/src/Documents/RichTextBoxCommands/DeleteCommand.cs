using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Command that deletes a single symbol (the one after the caret position) or the whole selection. This command contains both 
    /// keyboard shortcuts (Del and Backspace) and context menu item for that purpose. 		
    /// </summary>
    public class DeleteCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DeleteCommand"/> class.
        /// </summary>
        /// <param name="radRichTextBox">The rad rich text box.</param>
        public DeleteCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        protected override bool IsDeletingCommand
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="parameter">
        /// Boolean value specifying whether this is a Back-Space command, 
        /// that is, <value>true</value> if Back-Space is pressed; <value>false</value> if Del is pressed.
        /// </param>
        protected override void ExecuteOverride(object parameter)
        {
            // Null converts to false, so a missing parameter behaves like the Delete key.
            bool isBackwards = System.Convert.ToBoolean(parameter);

            if (isBackwards)
            {
                // If we have selection, delete it.
                if (!this.AssociatedRichTextBox.Document.Selection.IsEmpty)
                {
                    // An existing selection is always deleted as a whole, before any list or
                    // indent handling.
                    this.AssociatedRichTextBox.Delete(true);

                    return;
                }

                // The paragraph box is used here without a null check; the caret is assumed to sit
                // in a laid-out paragraph.
                ParagraphLayoutBox paragraphLayoutBox = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentParagraphBox();
                bool isAtLineStart = DocumentPosition.IsAtParagraphStart(this.AssociatedRichTextBox.Document.CaretPosition);

                // if the caret is at the start of the line inside a list
                if (isAtLineStart && paragraphLayoutBox.AssociatedParagraph.IsInList)
                {
                    var paragraph = paragraphLayoutBox.AssociatedParagraph;

                    // If the list level is 0, stop the bullets and numbering for this paragraph.
                    if (paragraph.ListLevel == 0)
                    {
                        // At level 0 Backspace removes the list formatting instead of deleting
                        // text or outdenting.
                        this.AssociatedRichTextBox.ChangeListStyle(DefaultListStyles.None);

                        return;
                    }

                    // Deeper list levels are outdented one step rather than merged with the
                    // previous paragraph.
                    this.AssociatedRichTextBox.DecrementParagraphLeftIndent();
                }
                    // If the paragraph is not in a list, and it is indented break out the indent.
                else if (isAtLineStart && paragraphLayoutBox.AssociatedParagraph.LeftIndent > 0)
                {
                    // The first Backspace at the start of an indented paragraph clears the indent;
                    // only the next one merges paragraphs.
                    this.AssociatedRichTextBox.ChangeParagraphLeftIndent(0);
                }
                    // Otherwise, just delete the content to the left as usual.
                else
                {
                    this.AssociatedRichTextBox.Delete(true);
                }
            }
            else
            {
                // Otherwise, just delete the content to the right as usual.
                this.AssociatedRichTextBox.Delete(false);
            }
        }
    }
}
