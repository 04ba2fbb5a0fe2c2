/*
 * Writes a bitmap to a stream as a single-frame PNG. One overload takes a WriteableBitmap, and the
 * other encodes the Bitmap inside a RadBitmap.
 */
using System.IO;
using Telerik.Windows;
using Telerik.Windows.Media.Imaging;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Imaging
{
    class PngHelper
    {
        public static void Encode( WriteableBitmap bitmap, Stream targetStream )
        {
            var encoder = new PngBitmapEncoder();
            encoder.Frames.Add( BitmapFrame.Create( bitmap ) );
            encoder.Save( targetStream );
        }

        /// <summary>
        /// The stream is not closed here, so callers can rewind and read it back, as the
        /// placeholder generator does.
        /// </summary>
        public static void Encode( RadBitmap bitmap, Stream targetStream )
        {
            var encoder = new PngBitmapEncoder();
            encoder.Frames.Add( BitmapFrame.Create( bitmap.Bitmap ) );
            encoder.Save( targetStream );
        }
    }
}
