using System;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>How a bitmap image is created from its source (kept for callers; decoding is immediate).</summary>
    [Flags]
    public enum BitmapCreateOptions
    {
        None = 0,
        PreservePixelFormat = 1,
        DelayCreation = 2,
        IgnoreColorProfile = 4,
        IgnoreImageCache = 8,
    }

    /// <summary>
    /// Loading image data into a BitmapImage. Formats the document keeps as they are (png, jpeg,
    /// bmp, gif) are used unchanged; any other format GDI+ can decode (tiff, wmf, emf, ico ...) is
    /// converted to png and the extension becomes "png". Data that cannot be decoded raises
    /// NotSupportedException.
    /// </summary>
    public static class BitmapImageExtensions
    {
        private static readonly string[] KeptExtensions = { "png", "jpg", "jpeg", "bmp", "gif" };

        public static byte[] SetSourceEx(this BitmapImage image, byte[] bytes, ref string extension)
        {
            using (MemoryStream input = new MemoryStream(bytes, false))
            {
                using (MemoryStream result = image.SetSourceEx(input, ref extension))
                {
                    return result.ToArray();
                }
            }
        }

        public static MemoryStream SetSourceEx(this BitmapImage image, Stream stream, ref string extension)
        {
            MemoryStream data = new MemoryStream();
            if (stream.CanSeek)
            {
                stream.Position = 0;
            }

            stream.CopyTo(data);
            data.Position = 0;
            string ext = (extension ?? string.Empty).TrimStart('.').ToLowerInvariant();
            try
            {
                if (!KeptExtensions.Contains(ext))
                {
                    MemoryStream png = new MemoryStream();
                    using (System.Drawing.Image decoded = System.Drawing.Image.FromStream(data))
                    {
                        decoded.Save(png, ImageFormat.Png);
                    }

                    data.Dispose();
                    data = png;
                    extension = "png";
                }

                data.Position = 0;
                image.StreamSource = new MemoryStream(data.ToArray(), false);
                data.Position = 0;
                return data;
            }
            catch (ArgumentException ex)
            {
                throw new NotSupportedException("The image data cannot be decoded.", ex);
            }
            catch (System.Runtime.InteropServices.ExternalException ex)
            {
                throw new NotSupportedException("The image data cannot be decoded.", ex);
            }
        }

        /// <summary>A GDI+ image decoded from the bitmap's stream (null when it has none).</summary>
        internal static System.Drawing.Image CreateImage(this BitmapSource source)
        {
            BitmapImage image = source as BitmapImage;
            if (image == null || image.StreamSource == null)
            {
                return null;
            }

            Stream stream = image.StreamSource;
            if (stream.CanSeek)
            {
                stream.Position = 0;
            }

            MemoryStream copy = new MemoryStream();
            stream.CopyTo(copy);
            copy.Position = 0;
            return System.Drawing.Image.FromStream(copy);
        }
    }
}
