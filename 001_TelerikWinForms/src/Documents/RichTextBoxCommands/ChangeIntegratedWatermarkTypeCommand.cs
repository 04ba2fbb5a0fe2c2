/*
 * Applies one of the predefined watermarks to the editor's document. The watermark is chosen by a
 * command parameter given as the enum value, its name as a string, or a FrameworkElement whose Tag
 * holds the name. The command is disabled in protected documents, and a parameter that cannot be
 * converted leaves the document unchanged.
 */
using System;
using Telerik.WinControls;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeIntegratedWatermarkTypeCommand : RichTextBoxCommandBase
    {
        #region Properties

        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
            get
            {
                return CanExecuteBehaviorInProtectedDocument.Never;
            }
        }

        #endregion

        #region Constructors

        public ChangeIntegratedWatermarkTypeCommand(Telerik.WinForms.RichTextEditor.RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        #endregion

        #region Execution

        protected override void ExecuteOverride(object parameter)
        {
            PredefinedWatermarkType watermarkType;
            bool canConvert = TryGetPredefinedWatermarkType(parameter, out watermarkType);


            if (canConvert)
            {
                this.AssociatedRichTextBox.SetWatermark(watermarkType);
            }
        }

        private static bool TryGetPredefinedWatermarkType(object commandParameter, out PredefinedWatermarkType watermarkType)
        {
            // ConfidentialRotated only fills the out parameter; the bool result alone says whether
            // a watermark was found.
            watermarkType = PredefinedWatermarkType.ConfidentialRotated;
            // A boxed value must be a defined member, so an integer cast to the enum type with no
            // matching name is rejected.
            if (commandParameter is PredefinedWatermarkType && Enum.IsDefined(typeof(PredefinedWatermarkType), commandParameter))
            {
                watermarkType = (PredefinedWatermarkType)commandParameter;
                return true;
            }
            else if (commandParameter is string)
            {
                return TelerikUtils.EnumTryParse<PredefinedWatermarkType>((string)commandParameter, out watermarkType);
            }
            else if (commandParameter is FrameworkElement)
            {
                FrameworkElement element = (FrameworkElement)commandParameter;
                // A FrameworkElement without a Tag falls through to return false; a non-string Tag
                // is matched through its ToString text.
                if (element.Tag != null)
                {
                    string tagName = element.Tag.ToString();
                    return TelerikUtils.EnumTryParse<PredefinedWatermarkType>(tagName, out watermarkType);
                }
            }

            return false;
        }

        #endregion
    }
}
