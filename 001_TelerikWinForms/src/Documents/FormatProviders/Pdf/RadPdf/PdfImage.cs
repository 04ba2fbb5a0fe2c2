/*
 * Describes an RGB image XObject whose alpha channel is written as a separate grayscale soft mask
 * built from the same bitmap.
 */
using System;
using Telerik.Windows.Media.Imaging;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    internal class PdfImage : PdfImageBase
    {
        public PdfImageSoftMask SoftMask
        {
            get;
            private set;
        }

        public PdfImage(PdfExportSettings exportSettings, RadBitmap image)
            : base(exportSettings, image)
        {
            this.Dictionary["ColorSpace"] = new PdfName("DeviceRGB");
            this.Dictionary["BitsPerComponent"] = 8;
            // Three bytes per pixel before compression, e.g. a 100×50 bitmap gives 15000.
            this.Dictionary["Length"] = Bitmap.Width * Bitmap.Height * 3;
            // The mask reads the alpha bits of the same bitmap, and the SMask entry links it so
            // viewers apply it as transparency.
            this.SoftMask = new PdfImageSoftMask(this.ExportSettings, this.Bitmap);
            this.Dictionary["SMask"] = new PdfReference(this.SoftMask);
        }

        public override PdfImagesCompressionMode ActualCompressionMode
        {
            get
            {
                var imagesCompressionMode = this.ExportSettings.ImagesCompressionMode;
                // Automatic resolves to Deflate for plain bitmaps; Jpeg is not listed, so it
                // reaches default and throws NotSupportedException.
                switch (imagesCompressionMode)
                {
                    case PdfImagesCompressionMode.None:
                        return PdfImagesCompressionMode.None;
                    case PdfImagesCompressionMode.Deflate:
                        return PdfImagesCompressionMode.Deflate;
                    case PdfImagesCompressionMode.Automatic:
                        return PdfImagesCompressionMode.Deflate;
                    default:
                        throw new NotSupportedException();
                }
            }
        }
    }
}
