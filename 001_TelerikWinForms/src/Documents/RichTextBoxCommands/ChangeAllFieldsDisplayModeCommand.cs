/*
 * Switches how every field in the document is displayed, taking the mode either as an enum value
 * or as its name in a string. Result mode goes through a full field update rather than a plain
 * display switch, so results are recomputed. Whether the command may run at all comes from the
 * mail merge base class, which enables it only while the data source has an items source.
 */
using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeAllFieldsDisplayModeCommand : MailMergeDataSourceContextCommandBase
    {
        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// True is forwarded to the base permission check as the deleting flag.
        /// </summary>
        protected override bool IsDeletingCommand
        {
            get
            {
                return true;
            }
        }

        public ChangeAllFieldsDisplayModeCommand(RadRichTextBox editor)
            :base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            FieldDisplayMode fieldDisplayMode;

            if (this.TryGetFieldDisplayCode(parameter, out fieldDisplayMode))
            {
                // Result mode calls UpdateAllFields and returns, so ChangeAllFieldsDisplayMode is
                // not also called for it.
                if (fieldDisplayMode == FieldDisplayMode.Result)
                {
                    this.AssociatedRichTextBox.UpdateAllFields(fieldDisplayMode);
                    return;
                }
                
                this.AssociatedRichTextBox.ChangeAllFieldsDisplayMode(fieldDisplayMode);
            }
        }

        private bool TryGetFieldDisplayCode(object commandParameter, out FieldDisplayMode fieldDisplayMode)
        {
            // Code is only a placeholder for the failure case; callers must check the return value
            // first.
            fieldDisplayMode = FieldDisplayMode.Code;

            // IsDefined rejects numbers cast to the enum that match no member, which the type test
            // alone would let through.
            if (commandParameter is FieldDisplayMode && Enum.IsDefined(typeof(FieldDisplayMode), commandParameter))
            {
                fieldDisplayMode = (FieldDisplayMode)commandParameter;
                return true;
            }
            else if (commandParameter is string)
            {
                // Name parsing is left to EnumTryParse; an unknown name yields false and no change
                // is made.
                return TelerikUtils.EnumTryParse<FieldDisplayMode>((string)commandParameter, out fieldDisplayMode);
            }

            return false;
        }
    }
}
