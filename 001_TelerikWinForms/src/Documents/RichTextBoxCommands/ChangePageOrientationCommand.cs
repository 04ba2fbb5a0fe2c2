/*
 * Changes the section's page orientation from a command parameter given as a PageOrientation
 * value, its name as a string, or a FrameworkElement whose Tag holds the name. The parsed value
 * goes straight to the editor's ChangeSectionPageOrientation, and a parameter that cannot be
 * converted leaves the page unchanged. Like the other page-setup commands, it may run in read-only
 * ranges but is disabled in protected documents.
 */
using System;
using Telerik.WinControls;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Utils;

using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangePageOrientationCommand : RichTextBoxCommandBase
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

        public ChangePageOrientationCommand(Telerik.WinForms.RichTextEditor.RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        #endregion

        #region Methods

        protected override void ExecuteOverride(object parameter)
        {
            PageOrientation pageOrientation;
            bool canConvert = TryGetPageOrientation(parameter, out pageOrientation);
            
            
            if (canConvert)
            {
                this.AssociatedRichTextBox.ChangeSectionPageOrientation(pageOrientation);
            }
        }

        private static bool TryGetPageOrientation(object commandParameter, out PageOrientation pageOrientation)
        {
            // Rotate0 only fills the out parameter; callers must rely on the returned bool.
            pageOrientation = PageOrientation.Rotate0;
            // A boxed value passes only if it is a defined member; an integer cast to
            // PageOrientation with no matching name returns false.
            if (commandParameter is PageOrientation && Enum.IsDefined(typeof(PageOrientation), commandParameter))
            {
                pageOrientation = (PageOrientation)commandParameter;
                return true;
            }
            else if (commandParameter is string)
            {
                return TelerikUtils.EnumTryParse((string)commandParameter, out pageOrientation);
            }
            else if (commandParameter is FrameworkElement)
            {
                FrameworkElement element = (FrameworkElement)commandParameter;
                // A FrameworkElement with no Tag returns false through the final statement.
                if (element.Tag != null)
                {
                    string tagName = element.Tag.ToString();
                    // The Tag's text form is matched against the enum member names.
                    return TelerikUtils.EnumTryParse(tagName, out pageOrientation);
                }
            }

            return false;
        }
        #endregion
    }
}
