/*
 * Sets the section's page margins to one of the predefined margin presets. The preset is chosen by
 * a command parameter given as the enum value, its name as a string, or a FrameworkElement whose
 * Tag holds the name. The preset is turned into padding with ToPadding before being passed to the
 * editor, and a parameter that cannot be converted leaves the margins unchanged. The command may
 * run in read-only ranges but never in protected documents.
 */
using System;
using Telerik.WinControls;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Utils;

using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangePageMarginsTypeCommand : RichTextBoxCommandBase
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

        public ChangePageMarginsTypeCommand(Telerik.WinForms.RichTextEditor.RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        #endregion

        #region Methods

        protected override void ExecuteOverride(object parameter)
        {
            PageMarginTypes pageMarginTypes;
            bool canConvert = TryGetPageMarginType(parameter, out pageMarginTypes);
            
            
            if (canConvert)
            {
                this.AssociatedRichTextBox.ChangeSectionPageMargin(pageMarginTypes.ToPadding());
            }
        }

        private static bool TryGetPageMarginType(object commandParameter, out PageMarginTypes pageMarginTypes)
        {
            // Normal is only a placeholder for the out parameter; the bool result decides whether
            // it is used.
            pageMarginTypes = PageMarginTypes.Normal;
            // Enum.IsDefined rejects a boxed value that names no member, for example an integer
            // cast to PageMarginTypes.
            if (commandParameter is PageMarginTypes && Enum.IsDefined(typeof(PageMarginTypes), commandParameter))
            {
                pageMarginTypes = (PageMarginTypes)commandParameter;
                return true;
            }
            else if (commandParameter is string)
            {
                return TelerikUtils.EnumTryParse((string)commandParameter, out pageMarginTypes);
            }
            else if (commandParameter is FrameworkElement)
            {
                FrameworkElement element = (FrameworkElement)commandParameter;
                // Without a Tag there is nothing to parse, so control falls through to return
                // false.
                if (element.Tag != null)
                {
                    string tagName = element.Tag.ToString();
                    // ToString lets a Tag of any type be matched by its text form against the
                    // member names.
                    return TelerikUtils.EnumTryParse(tagName, out pageMarginTypes);
                }
            }

            return false;
        }
        #endregion
    }
}
