/*
 * Updates every field in the editor's document. It uses a display mode from the command parameter
 * when one can be read from it, and the parameterless update otherwise.
 */
using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class UpdateAllFieldsCommand : RichTextBoxCommandBase
    {
        public UpdateAllFieldsCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {

        }

        protected override void ExecuteOverride(object parameter)
        {
            FieldDisplayMode displayMode;
            if (TryConvertCommandParameter(parameter, out displayMode))
            {
                this.AssociatedRichTextBox.UpdateAllFields(displayMode);
            }
            else
            {
                this.AssociatedRichTextBox.UpdateAllFields();
            }
        }

        private static bool TryConvertCommandParameter(object commandParameter, out FieldDisplayMode displayMode)
        {
            // Assigned first because an out parameter must be set on every path.
            displayMode = FieldDisplayMode.Result;

            // A boxed enum value counts only if it is a defined member, so a cast number such as
            // (FieldDisplayMode)99 falls through to the parameterless update.
            if (commandParameter is FieldDisplayMode && Enum.IsDefined(typeof(FieldDisplayMode), commandParameter))
            {
                displayMode = (FieldDisplayMode)commandParameter;
                return true;
            }
            // A string is parsed as a member name; any other parameter type, including null,
            // yields false.
            if (commandParameter is string)
            {
                return TelerikUtils.EnumTryParse<FieldDisplayMode>((string)commandParameter, out displayMode);
            }
            return false;
        }
    }
}
