/*
 * Converts a command parameter into a wrapping style and applies it to the image that is selected
 * or at the caret. ExecuteOverride parses the parameter with TryGetWrappingStyle and gets the
 * element through the base class's GetCurrentSelectedInline, which also reselects it. It then
 * builds a new FloatingImageBlock, either copying an existing floating block's properties or
 * wrapping a copy of an inline image with a computed position. Finally it sets the style and hands
 * the new block to the editor in place of the old element. A parameter that cannot be parsed, or
 * an element that is not an image, leaves the document unchanged.
 */
using System;
using Telerik.WinControls;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Utils;

using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeImageWrappingStyleCommand : ImageContextCommandBase
    {
        #region Constructors

        public ChangeImageWrappingStyleCommand(Telerik.WinForms.RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        #endregion

        protected override void ExecuteOverride(object parameter)
        {
            WrappingStyle wrappingStyle;
            if (TryGetWrappingStyle(parameter, out wrappingStyle))
            {
                Inline inline = this.GetCurrentSelectedInline(this.AssociatedRichTextBox.Document);
                if (inline != null)
                {

                    if (inline is ImageInline || inline is FloatingImageBlock)
                    {
                        // A fresh block is always built, so even an existing floating block is
                        // replaced rather than edited in place.
                        FloatingImageBlock floatingBlock = new FloatingImageBlock();

                        FloatingImageBlock associatedFloatingBlock = inline as FloatingImageBlock;
                        if (associatedFloatingBlock != null)
                        {
                            floatingBlock.CopyPropertiesFrom(associatedFloatingBlock);
                        }
                        else
                        {
                            floatingBlock.ImageInline = new ImageInline((ImageInline)inline);
                            // An inline image has no floating position of its own, so one is
                            // worked out from where the inline sits before it is swapped out.
                            Layout.FloatingBlockPositionCalculator.ClaculatePositionFromInline(inline, floatingBlock);
                        }

                        floatingBlock.WrappingStyle = wrappingStyle;

                        this.AssociatedRichTextBox.ReplaceCurrentImageOrFloatingBlock(inline, floatingBlock);
                    }
                }
            }
        }

        private bool TryGetWrappingStyle(object parameter, out WrappingStyle wrappingStyle)
        {
            wrappingStyle = WrappingStyle.BehindText;
            // Enum.IsDefined rejects a boxed value that names no member, such as an integer cast
            // to WrappingStyle; strings are parsed by name instead.
            if (parameter is WrappingStyle && Enum.IsDefined(typeof(WrappingStyle), parameter))
            {
                wrappingStyle = (WrappingStyle)parameter;
                return true;
            }
            else if (parameter is string)
            {
                return TelerikUtils.EnumTryParse<WrappingStyle>((string)parameter, out wrappingStyle);
            }
            else
            {
                return false;
            }
        }
    }
}
