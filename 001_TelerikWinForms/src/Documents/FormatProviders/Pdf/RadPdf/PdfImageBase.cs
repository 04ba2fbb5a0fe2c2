/*
 * Base class for image XObjects: it holds the bitmap, the export settings and the image
 * dictionary, and writes the dictionary followed by the pixel stream. Subclasses add color space
 * and length, override ActualCompressionMode to choose how the stream is encoded, and may replace
 * the pixel writer or the raw-byte writer. WriteToCore first records the filter matching the
 * chosen mode, then writes the dictionary, then the bytes through WriteBytes.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.Zip;
using System.IO;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    abstract internal class PdfImageBase : PdfObject
    {
        public PdfDictionary Dictionary { get; private set; }
        public Telerik.Windows.Media.Imaging.RadBitmap Bitmap { get; private set; }
        public PdfExportSettings ExportSettings { get; private set; }

        public PdfImageBase(PdfExportSettings exportSettings, Telerik.Windows.Media.Imaging.RadBitmap bitmap)
        {
            this.ExportSettings = exportSettings;
            this.Bitmap = bitmap;
            this.Dictionary = new PdfDictionary();
            this.Dictionary["Type"] = new PdfName("XObject");
            this.Dictionary["Subtype"] = new PdfName("Image");
            this.Dictionary["Width"] = Bitmap.Width;
            this.Dictionary["Height"] = Bitmap.Height;
        }

        public virtual PdfImagesCompressionMode ActualCompressionMode
        {
            get { return this.ExportSettings.ImagesCompressionMode; }
        }

        protected void WriteBytes(PdfImagesCompressionMode compressionMode, Stream output)
        {
            // Dispatches on the resolved mode: None writes plain pixels, Deflate compresses those
            // same pixels, Jpeg copies stored bytes through WriteRawBytes; any other value throws.
            if (compressionMode == PdfImagesCompressionMode.None)
                this.WriteBytesUncompressed(output);
            else if (compressionMode == PdfImagesCompressionMode.Deflate)
                this.WriteBytesDeflated(output);
            else if (compressionMode == PdfImagesCompressionMode.Jpeg)
                this.WriteRawBytes(output);
            else
                throw new NotSupportedException();
        }

        protected virtual void WriteBytesUncompressed(Stream output)
        {
            int w = Bitmap.Width;
            int h = Bitmap.Height;
            // GetPixels gives one int per pixel in row-major order, so pixel (x, y) is at y *
            // width + x.
            var buffer = Bitmap.GetPixels();
            var scanLine = new byte[w * 3];
            for (int y = 0; y < h; y++)
            {
                int iy = y * w;
                for (int x = 0, i = 0; x < w; x++, i += 3)
                {
                    // Bits 16–23, 8–15 and 0–7 become the three RGB bytes; a pixel 0xFF336699
                    // yields 0x33, 0x66, 0x99 and its top byte is dropped here.
                    scanLine[i] = (byte)((buffer[iy + x] >> 16) & 0xFF);
                    scanLine[i + 1] = (byte)((buffer[iy + x] >> 8) & 0xFF);
                    scanLine[i + 2] = (byte)(buffer[iy + x] & 0xFF);
                }
                // One row is written at a time, so only a width-sized buffer is held.
                output.Write(scanLine, 0, scanLine.Length);
            }
        }

        protected void WriteBytesDeflated(Stream output)
        {
            var settings = new DeflateSettings();
            // -1 in the settings selects level 6; any other value is cast straight to
            // CompressionLevel.
            settings.CompressionLevel = (CompressionLevel)(this.ExportSettings.ImagesDeflaterCompressionLevel == -1 ? 6 : this.ExportSettings.ImagesDeflaterCompressionLevel);

            var stream = new CompressedStream(output, StreamOperationMode.Write, settings);
            WriteBytesUncompressed(stream);
            // Flush pushes buffered compressed data into output before the stream end markers are
            // written after it.
            stream.Flush();
        }

        private void SetFilterName()
        {
            var filter = PdfHelper.GetFilterNameByImagesCompressionMode(this.ActualCompressionMode);
            // A null filter, as for uncompressed output, leaves Filter out of the dictionary.
            if (filter != null)
                Dictionary["Filter"] = filter;
        }

        protected virtual void WriteRawBytes(Stream output)
        {
            // Only subclasses that keep encoded source bytes override this; reaching it means Jpeg
            // was chosen for an image without them.
            throw new InvalidOperationException();
        }

        protected override void WriteToCore(PdfWriter writer)
        {
            // Must run before the dictionary is written so the Filter entry appears in it.
            SetFilterName();
            Dictionary.WriteTo(writer);
            writer.WriteRawLine("stream");
            WriteBytes(ActualCompressionMode, writer);
            // Ends the data line so endstream starts on its own line.
            writer.WriteRawLine();
            writer.WriteRawLine("endstream");
        }
    }
}
