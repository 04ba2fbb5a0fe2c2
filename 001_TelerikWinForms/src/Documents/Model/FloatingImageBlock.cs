/*
 * Holds a single ImageInline as the content of a floating block, so the image property simply
 * casts and assigns the inherited Content. The plain and stream constructors build a fresh inline,
 * and the Init overloads forward loading to that inline. The copy constructor fills the block
 * through CopyPropertiesFrom instead of creating an inline itself.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using System.IO;
using System.Windows.Markup;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    [ContentProperty("ImageInline")]
    public class FloatingImageBlock : FloatingBlock
    {
        public ImageInline ImageInline
        {
            get
            {
                // A Content that is not an ImageInline makes this cast throw InvalidCastException.
                return (ImageInline)this.Content;
            }
            set
            {
                this.Content = value;
            }
        }

        public FloatingImageBlock()
        {
            this.ImageInline = new ImageInline();
        }

        public FloatingImageBlock(Stream inputStream, Size size, string extension)
        {
            this.ImageInline = new ImageInline(inputStream, size, extension);
        }

        public void Init(Stream inputStream, string extension)
        {
            this.ImageInline.Init(inputStream, extension);
        }

        public void Init(Stream inputStream, Size size, string extension)
        {
            this.ImageInline.Init(inputStream, size, extension);
        }

        public FloatingImageBlock(FloatingImageBlock other)
        {
            this.CopyPropertiesFrom(other);
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new FloatingImageBlock();
        }
    }
}
