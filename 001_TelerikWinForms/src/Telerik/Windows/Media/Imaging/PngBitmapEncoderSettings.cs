namespace Telerik.Windows.Media.Imaging
{

    /// <summary>
    /// Represents encoding settings for encoding an image as png.
    /// </summary>
    public class PngBitmapEncoderSettings
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PngBitmapEncoderSettings"/> class.
        /// </summary>
        public PngBitmapEncoderSettings() : this(ZipCompression.Deflated)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PngBitmapEncoderSettings"/> class.
        /// </summary>
        /// <param name="compression">The compression.</param>
        public PngBitmapEncoderSettings(ZipCompression compression)
        {
            // The parameterless constructor passes ZipCompression.Deflated, so settings created
            // without arguments compress. Compression can still be changed afterwards.
            this.Compression = compression;
        }

        /// <summary>
        /// Gets or sets the compression.
        /// </summary>
        /// <value>The compression.</value>
        public ZipCompression Compression { get; set; }
    }
}
