/*
 * Applies a parsed color as the foreground color of the selected text; ChangeColorCommandBase
 * turns Color and string parameters into that color.
 */
using System.Windows;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeFontForeColorCommand : ChangeColorCommandBase
    {
        public ChangeFontForeColorCommand(RadRichTextBox editor)
            : base(editor)
        { }

        protected override void SetColor(Color color)
        {
            this.AssociatedRichTextBox.ChangeTextForeColor(color);
        }
    }
}
