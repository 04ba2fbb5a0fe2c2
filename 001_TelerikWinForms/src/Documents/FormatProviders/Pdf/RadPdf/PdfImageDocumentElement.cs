/*
 * Exports an image element of the document, building the bitmap from its image source while
 * keeping the element so its stored encoded bytes can be written unchanged when the Jpeg mode
 * applies. The extension is normalized once in the constructor and decides the mode when the
 * settings ask for Automatic.
 */
using System.IO;
using Telerik.Windows.Media.Imaging;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfImageDocumentElement : PdfImage
    {
        public IImageDocumentElement Image { get; private set; }
        public string ImageExtension { get; private set; }

        public PdfImageDocumentElement(PdfExportSettings exportSettings, IImageDocumentElement image)
            : base(exportSettings, new RadBitmap((Telerik.WinControls.RichTextEditor.UI.BitmapSource)image.ImageSource))
        {
            this.Image = image;
            this.ImageExtension = PdfHelper.FixImageExtension(image.Extension);
        }

        public override PdfImagesCompressionMode ActualCompressionMode
        {
            get
            {
                var imagesCompressionMode = ExportSettings.ImagesCompressionMode;
                switch (imagesCompressionMode)
                {
                    case PdfImagesCompressionMode.None:
                        return PdfImagesCompressionMode.None;
                    case PdfImagesCompressionMode.Deflate:
                        return PdfImagesCompressionMode.Deflate;
                    case PdfImagesCompressionMode.Jpeg:
                        return PdfImagesCompressionMode.Jpeg;
                    case PdfImagesCompressionMode.Automatic:
                        // Automatic lets PdfHelper choose the mode from the normalized extension
                        // instead of always deflating.
                        return PdfHelper.GetImagesCompressionModeByExtension(ImageExtension);
                    default:
                        throw new System.NotSupportedException();
                }
            }

        }

        protected override void WriteRawBytes(Stream output)
        {
            // The stored bytes are copied as they are, with no decoding; this is the raw-byte path
            // WriteBytes takes for Jpeg.
            var imageBytes = Image.ImageBytes;
            output.Write(imageBytes, 0, imageBytes.Length);
        }
    }
}
