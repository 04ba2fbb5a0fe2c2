using System.Collections.Generic;
using System.Drawing.Imaging;
using System.IO;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.Windows.Media.Imaging
{
    /// <summary>One image of an encoder's output.</summary>
    public class BitmapFrame
    {
        private BitmapFrame(WriteableBitmap bitmap)
        {
            this.Bitmap = bitmap;
        }

        public WriteableBitmap Bitmap { get; private set; }

        public static BitmapFrame Create(WriteableBitmap bitmap)
        {
            return new BitmapFrame(bitmap);
        }
    }

    /// <summary>Writes its frame as a PNG image to a stream; the stream is left open.</summary>
    public class PngBitmapEncoder
    {
        private readonly List<BitmapFrame> frames = new List<BitmapFrame>();

        public IList<BitmapFrame> Frames
        {
            get { return this.frames; }
        }

        /// <summary>PNG holds one image, so the first frame is written.</summary>
        public void Save(Stream stream)
        {
            this.frames[0].Bitmap.Bitmap.Save(stream, ImageFormat.Png);
        }
    }
}
