namespace Telerik.Windows.Media.Imaging
{
    /// <summary>
    /// Describes PNG as one extension, including its leading dot, and one MIME type.
    /// </summary>
    internal class PngCodecInfo : BitmapCodecInfo
    {
        /// <summary>
        /// Gets the file extensions.
        /// </summary>
        /// <value>The file extensions.</value>
        public override string FileExtensions
        {
            get
            {
                return ".png";
            }
        }

        /// <summary>
        /// Gets the MIME types.
        /// </summary>
        /// <value>The MIME types.</value>
        public override string MimeTypes
        {
            get
            {
                return "image/png";
            }
        }
    }
}
