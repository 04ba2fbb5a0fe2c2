/*
 * Turns the paragraph at the current position into a numbered list or takes it out of one,
 * deciding by whether the current paragraph style is already in a numbered list of the document.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Lists;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ToggleNumberedCommand : ToggleCommandBase
    {
        public ToggleNumberedCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            ListStyle listStyle;
            // When the paragraph is already numbered, null is passed in place of a style;
            // otherwise a new style built from the numbered default is passed.
            if (GetToggleState())
            {
                listStyle = null;
            }
            else
            {
                listStyle = new ListStyle(DefaultListStyles.Numbered);
            }

            this.AssociatedRichTextBox.ChangeListStyle(listStyle);
        }

        protected internal override bool GetToggleState()
        {
            Paragraph paragraphStyles = this.GetCurrentParagraphStyle();
            return paragraphStyles.IsInNumberedList(this.AssociatedRichTextBox.Document);
        }
    }
}
