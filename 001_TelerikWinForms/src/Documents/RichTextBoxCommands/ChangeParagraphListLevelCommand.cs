/*
 * Sets the list level of the paragraph through the editor. The command is enabled only when the
 * caret's paragraph is in a list and the caret is at the paragraph start, as judged by
 * TableOfContentsField.IsAtParagraphStart.
 */
using Telerik.WinControls;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;

using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Utils;

using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeParagraphListLevelCommand : RichTextBoxCommandBase
    {
        #region Constructors

        public ChangeParagraphListLevelCommand(Telerik.WinForms.RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        #endregion

        protected override void ExecuteOverride(object parameter)
        {
            // The parameter must be a boxed int; any other type, or null, makes this cast throw.
            int listLevel = (int)parameter;
            
            
            this.AssociatedRichTextBox.ChangeParagraphListLevel(listLevel);
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            RadDocument doc = AssociatedRichTextBox.Document;
            Paragraph currentParagraph = doc.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;
            bool canExecute = true;
            // Both conditions are ANDed into one flag, so failing either one disables the command.
            canExecute &= currentParagraph.IsInList;
            canExecute &= TableOfContentsField.IsAtParagraphStart(doc.CaretPosition);
            return canExecute;
        }
    }
}
