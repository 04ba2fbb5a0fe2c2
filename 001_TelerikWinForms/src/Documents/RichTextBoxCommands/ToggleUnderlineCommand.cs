/*
 * Toggles underline through the editor and computes the toggle state from the current span style.
 */
using System;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ToggleUnderlineCommand : ToggleCommandBase
    {
        public ToggleUnderlineCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ToggleUnderline();
        }

        protected internal override bool GetToggleState()
        {
            Span style = this.GetCurrentSpanStyle();
            bool isUnderline = style.Underline;

            // An underline whose decoration is ImeLine reports as off, so a span with Underline
            // true and an ImeLine decoration shows the toggle unpressed; any other underlined span
            // shows it pressed.
            if (isUnderline && style.UnderlineDecoration == UnderlineTypes.ImeLine)
            {
                return false;
            }

            return isUnderline;
        }
    }
}
