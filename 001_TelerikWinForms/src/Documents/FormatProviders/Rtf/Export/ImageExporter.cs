/*
 * Turns an image into an RTF \pict group. The blip kind is chosen from the file extension, the
 * size goes in twips, and the image's bytes follow as hexadecimal text. A floating image is
 * written the same way through its inline image, so no placement data is written for it.
 */
using System.Text;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Export
{
    /// <summary>
    /// Writes images as \pict groups holding the picture's bytes in hex (PNG or JPEG as they are).
    /// </summary>
    internal class ImageExporter
    {
        private readonly RtfDocumentExporter exporter;

        public ImageExporter(RtfDocumentExporter exporter)
        {
            this.exporter = exporter;
        }

        public void ExportImage(ImageInline image)
        {
            byte[] bytes = image.GetBytes();
            // An image with null or empty bytes writes nothing, not even an empty group.
            if (bytes == null || bytes.Length == 0)
            {
                return;
            }

            RtfWriter writer = this.exporter.Writer;
            using (writer.WriteGroup())
            {
                writer.WriteTag("pict");
                string extension = (image.Extension ?? string.Empty).TrimStart('.').ToLowerInvariant();
                // Only a jpg or jpeg extension gives \jpegblip, ignoring case and a leading dot.
                // Any other or missing extension is labelled \pngblip.
                writer.WriteTag(extension == "jpg" || extension == "jpeg" ? "jpegblip" : "pngblip");
                writer.WriteTag("picwgoal", Unit.DipToTwipI(image.Width));
                writer.WriteTag("pichgoal", Unit.DipToTwipI(image.Height));
                writer.DebugWriteNewLine();
                StringBuilder hex = new StringBuilder(bytes.Length * 2);
                for (int i = 0; i < bytes.Length; i++)
                {
                    hex.Append(bytes[i].ToString("x2"));
                    // A line break after every 64 bytes (128 hex digits) keeps lines short; RTF
                    // readers skip CR and LF inside hex picture data.
                    if (i % 64 == 63)
                    {
                        hex.Append("\r\n");
                    }
                }

                writer.WriteText(hex.ToString());
            }
        }

        public void ExportFloatingImage(FloatingImageBlock floatingImage)
        {
            if (floatingImage.ImageInline != null)
            {
                this.ExportImage(floatingImage.ImageInline);
            }
        }
    }
}
