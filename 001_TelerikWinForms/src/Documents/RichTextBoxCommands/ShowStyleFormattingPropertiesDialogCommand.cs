/*
 * Opens the style formatting dialog, or a list style editor, in a form chosen by the runtime type
 * of the command parameter.
 */
using System;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ShowStyleFormattingPropertiesDialogCommand : RichTextBoxCommandBase
    {
        public ShowStyleFormattingPropertiesDialogCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            // The type checks run in a fixed order: StyleDefinition, ListStyle, StyleType, then
            // StyleFormattingPropertiesDialogSettings. Any other non-null value, like null itself,
            // opens the dialog with no arguments.
            if (parameter != null)
            {
                if (parameter is StyleDefinition)
                {
                    this.AssociatedRichTextBox.ShowStyleFormattingPropertiesDialog(parameter as StyleDefinition);
                    return;
                }
                // A list style goes to a separate editor method instead of the style formatting
                // dialog.
                if (parameter is ListStyle)
                {
                    this.AssociatedRichTextBox.EditListStyleInDialog(parameter as ListStyle);
                    return;
                }
                if (parameter is StyleType)
                {
                    // Converts the boxed value to its name and parses it back case-sensitively,
                    // which yields the same StyleType value. That value then seeds new dialog
                    // settings.
                    StyleType styleType = (StyleType)Enum.Parse(typeof(StyleType), parameter.ToString(), false);
                    this.AssociatedRichTextBox.ShowStyleFormattingPropertiesDialog(new StyleFormattingPropertiesDialogSettings(styleType));
                    return;
                }
                if (parameter is Telerik.WinForms.Documents.UI.StyleFormattingPropertiesDialogSettings)
                {
                    this.AssociatedRichTextBox.ShowStyleFormattingPropertiesDialog(parameter as StyleFormattingPropertiesDialogSettings);
                    return;
                }
                this.AssociatedRichTextBox.ShowStyleFormattingPropertiesDialog();
                return;
            }
            this.AssociatedRichTextBox.ShowStyleFormattingPropertiesDialog();
        }
    }
}
