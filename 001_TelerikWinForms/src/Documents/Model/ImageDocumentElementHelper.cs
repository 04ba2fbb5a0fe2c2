/*
 * Extension methods that load image bytes into an image document element, size it, render it and
 * measure its layout box. InitInternal applies the requested size and decodes the bytes through
 * InitializeRawImageData. It then fills missing dimensions from the decoded pixel size or a
 * default, and raises a presentation change when the stored bytes changed. Decoding failures swap
 * in a generated placeholder. SetupImage and GetImageBoxLayoutSize both honor RotateAngle.
 */
using System;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Imaging;
using Telerik.WinForms.Documents.Layout;
using Image = Telerik.WinControls.RichTextEditor.UI.Image;
using Point = Telerik.WinControls.RichTextEditor.UI.Point;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.Model;


namespace Telerik.WinForms.Documents.Model
{
    internal static class ImageDocumentElementHelper
    {
        public static void InitInternal(this IImageDocumentElement imageElement, byte[] bytes, Size size, string extension, bool isUserInitiated = true)
        {
            // Captured before decoding overwrites ImageBytes, so the check at the end can tell
            // whether the picture really changed.
            byte[] previousBytes = imageElement.ImageBytes;

            imageElement.Width = size.Width;
            imageElement.Height = size.Height;

            InitializeRawImageData(imageElement, bytes, ref extension);
            // Every dot is removed, so ".png" is stored as "png".
            imageElement.Extension = extension.Replace(".", string.Empty);

            // Dimensions are inferred only from a decoded image with nonzero pixel size, which
            // also keeps the divisions below from dividing by zero.
            if (imageElement.ImageSource.PixelWidth != 0 && imageElement.ImageSource.PixelHeight != 0)
            {
                // If both sides are zero or either is infinite, the pixel size is taken. If one
                // side is zero, it is scaled to keep the aspect ratio: pixels 200x100 with Height
                // 50 give Width 200*50/100 = 100.
                if (imageElement.Width == 0 && imageElement.Height == 0 || (double.IsInfinity(imageElement.Width) || double.IsInfinity(imageElement.Height)))
                {
                    imageElement.Width = imageElement.ImageSource.PixelWidth;
                    imageElement.Height = imageElement.ImageSource.PixelHeight;
                }
                else if (imageElement.Width == 0 && imageElement.Height > 0)
                {
                    imageElement.Width = imageElement.ImageSource.PixelWidth * imageElement.Height / imageElement.ImageSource.PixelHeight;
                }
                else if (imageElement.Width > 0 && imageElement.Height == 0)
                {
                    imageElement.Height = imageElement.ImageSource.PixelHeight * imageElement.Width / imageElement.ImageSource.PixelWidth;
                }
            }

            // Sides that are still zero, as when the decoded source has no pixels, fall back to
            // DEFAULT_IMAGE_SIZE.
            if (imageElement.Width == 0)
            {
                imageElement.Width = ImageInline.DEFAULT_IMAGE_SIZE;
            }

            if (imageElement.Height == 0)
            {
                imageElement.Height = ImageInline.DEFAULT_IMAGE_SIZE;
            }

            // Redrawing is requested only when the byte content differs and the element belongs to
            // a document; reloading the same bytes at a new size raises nothing here.
            if (!AreByteArraysEqual(imageElement.ImageBytes, previousBytes))
            {
                RadDocument document = imageElement.GetRootDocument();
                if (document != null)
                {
                    document.RaisePresentationChanged(isUserInitiated);
                }
            }
        }

        /// <summary>
        /// Two nulls count as equal and one null as different; otherwise the arrays are compared
        /// element by element.
        /// </summary>
        private static bool AreByteArraysEqual(byte[] current, byte[] previous)
        {
            if (current == null && previous == null)
            {
                return true;
            }
            if (current == null ^ previous == null)
            {
                return false;
            }
            return current.SequenceEqual(previous);
        }

        public static void InitializeRawImageData(this IImageDocumentElement imageElement, byte[] bytes, ref string extension)
        {
            BitmapImage bitmapImage = new BitmapImage();
            // A missing extension is first detected from the bytes and, if that also fails,
            // assumed to be png.
            if (extension == null)
            {
                ImageHelper.TryDetectExtension(bytes, out extension);
            }
            if (extension == null)
            {
                extension = "png";
            }

            try
            {
                bitmapImage.BeginInit();
                // SetSourceEx may hand back different bytes and rewrite the extension, and the
                // returned bytes are what gets stored.
                bytes= bitmapImage.SetSourceEx(bytes, ref extension);
                imageElement.ImageBytes = bytes; // do that after SetSource because large images can
                // lead to an exception in SetSource but we want to
                // have ImageSource==null in this case
                bitmapImage.EndInit();
                imageElement.SetImageSource(bitmapImage);
            }
            catch (NotSupportedException)
            {
                imageElement.SetNoImagePlaceholder();
            }
            catch (InvalidOperationException)
            {
                imageElement.SetNoImagePlaceholder();
            }
        }

        public static void SetupImage(this Image image, IImageDocumentElement imageElement)
        {
            image.Stretch = Stretch.Fill;
            image.Source = imageElement.ImageSource;
            image.Width = imageElement.Width;
            image.Height = imageElement.Height;
            image.Cursor = System.Windows.Forms.Cursors.Arrow;
            if (imageElement.RotateAngle == 0)
            {
                image.RenderTransform = null;
            }
            else
            {
                // A relative origin of 0.5, 0.5 turns the image about its center.
                image.RenderTransformOrigin = new Point(0.5, 0.5);
                image.RenderTransform = new RotateTransform() { Angle = imageElement.RotateAngle };
            }
        }

        public static SizeF GetImageBoxLayoutSize(IImageDocumentElement imageElement)
        {
            float width;
            float height;

            if (imageElement.RotateAngle == 0)
            {
                width = (float)imageElement.Width;
                height = (float)imageElement.Height;
            }
            else
            {
                // This is the bounding box of the rotated rectangle: a 100x50 image at 90 degrees
                // gives 50x100, and at 45 degrees about 106x106.
                double angleRad = imageElement.RotateAngle * Math.PI / 180d;
                double absSin = Math.Abs(Math.Sin(angleRad));
                double absCos = Math.Abs(Math.Cos(angleRad));
                width = (float)(absCos * imageElement.Width + absSin * imageElement.Height);
                height = (float)(absSin * imageElement.Width + absCos * imageElement.Height);
            }

            // Clamped to 0.1 so a zero-sized image still yields a positive layout box.
            width = (float)Math.Max(0.1, width);
            height = (float)Math.Max(0.1, height);

            return new SizeF(width, height);
        }

        static void SetNoImagePlaceholder(this IImageDocumentElement imageElement)
        {
            // The placeholder is at least 10x10, using the element's size truncated to integers.
            imageElement.SetImageSource(NoImagePlaceholderGenerator.CreatePlaceholder(Math.Max(10, (int)imageElement.Width), Math.Max(10, (int)imageElement.Height)));
        }
    }
}
