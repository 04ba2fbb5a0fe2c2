/*
 * Writes an image's alpha channel as an 8-bit grayscale image, used as the soft mask of an RGB
 * image built from the same bitmap.
 */
using System;
using Telerik.Windows.Media.Imaging;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    internal class PdfImageSoftMask : PdfImageBase
    {
        public override PdfImagesCompressionMode ActualCompressionMode
        {
            get
            {
                // Jpeg and Automatic both fall back to Deflate because this class keeps no encoded
                // bytes to copy and the base raw-byte writer throws.
                var imagesCompressionMode = ExportSettings.ImagesCompressionMode;
                switch (imagesCompressionMode)
                {
                    case PdfImagesCompressionMode.None:
                        return PdfImagesCompressionMode.None;
                    case PdfImagesCompressionMode.Deflate:
                    case PdfImagesCompressionMode.Jpeg:
                    case PdfImagesCompressionMode.Automatic:
                        return PdfImagesCompressionMode.Deflate;
                    default:
                        throw new NotSupportedException();
                }
            }
        }

        public PdfImageSoftMask(PdfExportSettings exportSettings, RadBitmap bitmap)
            : base(exportSettings, bitmap)
        {
            this.Dictionary["ColorSpace"] = new PdfName("DeviceGray");
            this.Dictionary["BitsPerComponent"] = 8;
            // One byte per pixel, e.g. a 100×50 bitmap gives 5000.
            this.Dictionary["Length"] = bitmap.Width * bitmap.Height;
        }

        protected override void WriteBytesUncompressed(System.IO.Stream output)
        {
            var buffer = Bitmap.GetPixels();
            var scanLine = new byte[Bitmap.Width];
            for (int y = 0; y < Bitmap.Height; y++)
            {
                int iy = y * Bitmap.Width;
                for (int x = 0; x < Bitmap.Width; x++)
                    scanLine[x] = (byte)((buffer[iy + x] >> 24) & 0xFF);
                output.Write(scanLine, 0, scanLine.Length);
            }
        }
    }
}
