/*
 * Applies a parsed color as the highlight color of the selected text; ChangeColorCommandBase turns
 * Color and string parameters into that color first.
 */
using System.Windows;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeFontHighlightColorCommand : ChangeColorCommandBase
    {
        public ChangeFontHighlightColorCommand(RadRichTextBox editor)
            : base(editor)
        { }

        protected override void SetColor(Color color)
        {
            this.AssociatedRichTextBox.ChangeTextHighlightColor(color);
        }
    }
}
