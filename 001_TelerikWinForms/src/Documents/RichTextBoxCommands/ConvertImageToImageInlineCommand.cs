using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Represents a command used in the context of an <see cref="ImageInline"/> element. The command converts the selected
    /// <see cref="ImageInline"/> or <see cref="FloatingImageBlock"/> to a new <see cref="ImageInline"/>. 	
    /// </summary>
    public class ConvertImageToImageInlineCommand : ImageContextCommandBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ConvertImageToImageInlineCommand"/> class.
        /// </summary>
        /// <param name="editor">The radRichTextBox that the command is associated with.</param>
        public ConvertImageToImageInlineCommand(RadRichTextBox editor)
            : base(editor)
        {
        }
        
        /// <summary>
        /// Executes the command with the specified <paramref name="parameter"/>.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            // Either an inline image or a floating image block may be selected; anything else
            // makes the command do nothing.
            Inline currentSelectionInline = this.GetCurrentSelectedInline(this.AssociatedRichTextBox.Document);

            if (currentSelectionInline == null)
            {
                return;
            }

            if (!(currentSelectionInline is ImageInline || currentSelectionInline is FloatingImageBlock))
            {
                return;
            }
         
            // A floating block wraps an image inline, so its inner image is used as the copy
            // source.
            ImageInline imageInline = currentSelectionInline as ImageInline ?? ((FloatingImageBlock)currentSelectionInline).ImageInline;

            // A new inline is built from the old one rather than moving it, because the old
            // element is removed by the replace call below.
            ImageInline newImageInline = new ImageInline(imageInline);

            this.AssociatedRichTextBox.ReplaceCurrentImageOrFloatingBlock(currentSelectionInline, newImageInline);
        }
    }
}
