using System.Collections.Generic;
using System.IO;

namespace Telerik.Windows.Media.Imaging
{
    /// <summary>Writes a bitmap in one image format.</summary>
    public interface IImageEncoder
    {
        /// <summary>The name the codec manager finds the encoder by.</summary>
        string Name { get; }

        /// <summary>The file extensions of the format (".png").</summary>
        IEnumerable<string> SupportedExtensions { get; }

        void Encode(RadBitmap bitmap, Stream stream);
    }

    /// <summary>Reads a bitmap from one image format.</summary>
    public interface IImageDecoder
    {
        string Name { get; }

        IEnumerable<string> SupportedExtensions { get; }

        RadBitmap Decode(Stream stream);
    }

    /// <summary>What a codec handles: its file extensions and MIME types.</summary>
    public abstract class BitmapCodecInfo
    {
        public abstract string FileExtensions { get; }

        public abstract string MimeTypes { get; }
    }

    /// <summary>How the image data of a PNG is compressed.</summary>
    public enum ZipCompression
    {
        Stored,
        Deflated,
    }
}
