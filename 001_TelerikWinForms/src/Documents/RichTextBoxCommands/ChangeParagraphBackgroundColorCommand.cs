/*
 * Sets the paragraph background through the editor, using the color handed over by the shared
 * color-command base; SetColor is the only behavior this class adds.
 */
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeParagraphBackgroundColorCommand : ChangeColorCommandBase
    {
        #region Constructors

        public ChangeParagraphBackgroundColorCommand(Telerik.WinForms.RichTextEditor.RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        #endregion
        protected override void SetColor(Color color)
        {
            this.AssociatedRichTextBox.ChangeParagraphBackground(color);
        }
    }
}
