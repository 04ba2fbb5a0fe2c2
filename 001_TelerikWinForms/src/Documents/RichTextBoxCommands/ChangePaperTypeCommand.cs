/*
 * Changes the section's page size to a predefined paper type chosen by a command parameter. The
 * parameter may be given as a PaperTypes value, its name as a string, or a FrameworkElement whose
 * Tag holds the name. The paper type is turned into dimensions with ToSize before being passed to
 * the editor, and an unconvertible parameter leaves the page size unchanged. The command is
 * allowed in read-only ranges and disabled in protected documents.
 */
using System;
using Telerik.WinControls;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Utils;

using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangePaperTypeCommand : RichTextBoxCommandBase
    {
        #region Execution

        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }

        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
            get
            {
                return CanExecuteBehaviorInProtectedDocument.Never;
            }
        }

        #endregion

        #region Constructors

        public ChangePaperTypeCommand(Telerik.WinForms.RichTextEditor.RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        #endregion

        #region Methods

        protected override void ExecuteOverride(object parameter)
        {
            PaperTypes paperType;
            bool canConvert = TryGetPaperType(parameter, out paperType);
            
            
            if (canConvert)
            {
                this.AssociatedRichTextBox.ChangeSectionPageSize(paperType.ToSize());
            }
        }

        private static bool TryGetPaperType(object commandParameter, out PaperTypes paperType)
        {
            // A0 is only a placeholder for the out parameter; whether it is used depends on the
            // returned bool.
            paperType = PaperTypes.A0;
            // Enum.IsDefined screens out boxed values that name no member.
            if (commandParameter is PaperTypes && Enum.IsDefined(typeof(PaperTypes), commandParameter))
            {
                paperType = (PaperTypes)commandParameter;
                return true;
            }
            else if (commandParameter is string)
            {
                return TelerikUtils.EnumTryParse((string)commandParameter, out paperType);
            }
            else if (commandParameter is FrameworkElement)
            {
                FrameworkElement element = (FrameworkElement)commandParameter;
                if (element.Tag != null)
                {
                    string tagName = element.Tag.ToString();
                    // Any Tag type is accepted because matching uses its ToString text.
                    return TelerikUtils.EnumTryParse(tagName, out paperType);
                }
            }

            return false;
        }
        #endregion
    }
}
