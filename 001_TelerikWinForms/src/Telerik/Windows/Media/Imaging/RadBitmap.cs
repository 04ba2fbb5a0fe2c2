namespace Telerik.Windows.Media.Imaging
{
    using System;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
    using Telerik.WinControls.RichTextEditor.UI;
    using Rectangle = System.Drawing.Rectangle;
    using Image = System.Drawing.Image;

    /// <summary>
    /// Writeable bitmap wrapper
    /// </summary>
    public class RadBitmap
    {
        /// <summary>
        /// width and height are captured when the bitmap is set. They are used below as the
        /// pixel-array dimensions and in every stride.
        /// </summary>
        private WriteableBitmap bitmap;
        private int width;
        private int height;

        /// <summary>
        /// Gets the internal wrapped bitmap.
        /// </summary>
        public WriteableBitmap Bitmap
        {
            get
            {
                return this.bitmap;
            }
        }

        /// <summary>
        /// Gets the height of the bitmap.
        /// </summary>
        public int Height
        {
            get
            {
                return this.height;
            }
        }

        /// <summary>
        /// Gets the width of the bitmap.
        /// </summary>
        public int Width
        {
            get
            {
                return this.width;
            }
        }

        /// <summary>
        /// Creates a new instance of the RadBitmap class.
        /// </summary>
        public RadBitmap(WriteableBitmap writableBitmap)
        {
            this.InitFromWritableBitmap(writableBitmap);
        }

        /// <summary>
        /// Creates a new instance of the RadBitmap class.
        /// </summary>
        public RadBitmap(FrameworkElement element)
        {
            // The element is rendered on a transparent background. The GDI bitmap is disposed when
            // this using block ends.
            using (Bitmap bitmap = element.GetAsBitmapEx(System.Drawing.Color.Transparent, 0f, new System.Drawing.SizeF(1f, 1f)))
            {
                this.InitFromWritableBitmap(new WriteableBitmap(bitmap));
            }
        }

        /// <summary>
        /// Creates a new instance of the RadBitmap class.
        /// </summary>
        public RadBitmap(BitmapSource image)
            : this(new WriteableBitmap(image))
        {
        }

        /// <summary>
        /// Creates a new instance of the RadBitmap class.
        /// </summary>
        public RadBitmap(Stream streamSource)
        {
            // The stream is not closed here.
            BitmapImage image = new BitmapImage();
            image.BeginInit();
            image.StreamSource = streamSource;
            image.CreateOptions = BitmapCreateOptions.None;
            image.EndInit();
            this.InitFromWritableBitmap(new WriteableBitmap(image));
        }

        /// <summary>
        /// Creates a new instance of the RadBitmap class.
        /// </summary>
        public RadBitmap(int width, int height, int[] pixels)
        {
            // pixels must hold exactly one ARGB value per pixel in row-major order, so 10 x 4
            // needs 40 entries. A null array throws NullReferenceException.
            if (pixels.Length != width * height)
            {
                throw new ArgumentException("Pixel dimensions don't match");
            }

            this.width = width;
            this.height = height;
            this.bitmap = new WriteableBitmap(width, height, 96, 96, PixelFormats.Bgra32);
            // The stride is width * 4 bytes because Bgra32 uses four bytes per pixel, so a
            // 10-pixel row is 40 bytes.
            this.bitmap.WritePixels(new Rect(0, 0, width, height), pixels, width * 4, 0);
        }

        /// <summary>
        /// Creates a new instance of the RadBitmap class.
        /// </summary>
        public RadBitmap(RadBitmap other)
        {
            this.width = other.width;
            this.height = other.height;
            this.bitmap = new WriteableBitmap(other.bitmap);
        }

        /// <summary>
        /// Creates a new instance of the RadBitmap class.
        /// </summary>
        public RadBitmap(RadBitmapData data)
            : this(data.PixelWidth, data.PixelHeight, data.Pixels)
        {
        }

        /// <summary>
        /// Get the pixels
        /// </summary>
        /// <returns>The pixels</returns>
        public int[] GetPixels()
        {
            // The result is row-major, one 32-bit value per pixel, sized from the cached width and
            // height.
            int[] result = new int[this.width * this.height];
            if (this.bitmap.Format == PixelFormats.Bgr32 ||
                this.bitmap.Format == PixelFormats.Bgra32 ||
                this.bitmap.Format == PixelFormats.Pbgra32)
            {
                // These formats already hold four bytes per pixel, so the buffer is copied as is
                // with a stride of width * 4.
                this.bitmap.CopyPixels(result, this.width * 4, 0);
            }
            else if (this.bitmap.Format == PixelFormats.Indexed8)
            {
                byte[] indices = new byte[this.width * this.height];
                // Indexed8 rows use one byte per pixel, so the stride is width. Each byte is a
                // palette index.
                this.bitmap.CopyPixels(indices, this.width, 0);
                for (int i = 0; i < indices.Length; i++)
                {
                    Telerik.WinControls.RichTextEditor.UI.Color color = this.bitmap.Colors[indices[i]];
                    // Packs the palette entry as ARGB. For example, A=255, R=0x10, G=0x20, B=0x30
                    // gives 0xFF102030.
                    result[i] = (color.A << 24) | (color.R << 16) | (color.G << 8) | color.B;
                }
            }

            return result;
        }

        private void InitFromWritableBitmap(WriteableBitmap wb)
        {
            this.width = wb.PixelWidth;
            this.height = wb.PixelHeight;
            this.bitmap = wb;
        }

        /// <summary>
        /// Crops an image to the specified dimensions
        /// </summary>
        /// <param name="x">x coordinate of the rectangle that defines the crop region</param>
        /// <param name="y">y coordinate of the rectangle that defines the crop region</param>
        /// <param name="newWidth">width of the rectangle that defines the crop region</param>
        /// <param name="newHeight">height of the rectangle that defines the crop region</param>
        /// <returns>The cropped bitmap</returns>
        public RadBitmap Crop(int x, int y, int newWidth, int newHeight)
        {
            // The region must lie inside the bitmap, with no negative values: x + newWidth <=
            // Width and y + newHeight <= Height.
            int cropWidth = newWidth;
            int cropHeight = newHeight;
            int[] pixels = this.GetPixels();

            int[] cropped = new int[cropWidth * cropHeight];
            for (int i = 0; i < cropHeight; ++i)
            {
                // Row i of the crop starts at (i + y) * width + x in the source. For width 100, x
                // = 10 and y = 5, the first row starts at index 510.
                Array.Copy(pixels, (i + y) * this.width + x, cropped, i * cropWidth, cropWidth);
            }

            return new RadBitmap(cropWidth, cropHeight, cropped);
        }

        /// <summary>
        /// Resizes an image to the specified dimensions
        /// </summary>
        /// <param name="width">The desired width</param>
        /// <param name="height">The desired height</param>
        /// <returns>The resized bitmap</returns>
        public RadBitmap Resize(int width, int height)
        {
            // Aspect ratio is not preserved. The whole source is stretched to width x height.
            Image input = this.bitmap.Bitmap;

            Rectangle output = new Rectangle(0, 0, width, height);
            Bitmap resizedImage = new Bitmap(width, height);

            // Keeps the source DPI so the resized image reports the same resolution.
            resizedImage.SetResolution(input.HorizontalResolution, input.VerticalResolution);

            using (Graphics graphics = Graphics.FromImage(resizedImage))
            {
                // SourceCopy overwrites destination pixels, alpha included, instead of blending
                // them with the blank bitmap.
                graphics.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy;
                graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                graphics.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;

                using (var wrapMode = new ImageAttributes())
                {
                    // Mirroring the edges gives bicubic sampling real pixels beyond the border, so
                    // no semi-transparent fringe appears along the edges of the result.
                    wrapMode.SetWrapMode(System.Drawing.Drawing2D.WrapMode.TileFlipXY);
                    graphics.DrawImage(input, output, 0, 0, input.Width, input.Height, GraphicsUnit.Pixel, wrapMode);
                }
            }

            return new RadBitmap(new WriteableBitmap(resizedImage));
        }
    }

    /// <summary>
    /// Wrapper class representing a mutable bitmap pixel array.
    /// </summary>
    public class RadBitmapData
    {
        // Members
        private readonly int[] pixels;
        /// <summary>
        /// Pixels are stored as premultiplied ARGB in row-major order, so pixel (x, y) is at y *
        /// PixelWidth + x. The Pixels property returns this array itself, so writes through it
        /// change this instance.
        /// </summary>
        private readonly int pixelWidth;
        private readonly int pixelHeight;

        /// <summary>
        /// Gets the width of the pixel rectangle.
        /// </summary>
        public int PixelWidth
        {
            get
            {
                return this.pixelWidth;
            }
        }

        /// <summary>
        /// Gets the height of the pixel rectangle.
        /// </summary>
        public int PixelHeight
        {
            get
            {
                return this.pixelHeight;
            }
        }

        /// <summary>
        /// Gets the array containing the pixels.
        /// </summary>
        public int[] Pixels
        {
            get
            {
                return this.pixels;
            }
        }

        /// <summary>
        /// Creates a new instance of the RadBitmapData class.
        /// </summary>
        public RadBitmapData(int width, int height)
        {
            this.pixelWidth = width;
            this.pixelHeight = height;
            this.pixels = new int[width * height];
        }

        /// <summary>
        /// Creates a new instance of the RadBitmapData class.
        /// </summary>
        public RadBitmapData(int width, int height, int[] pixels)
            : this(width, height)
        {
            // The caller's array is copied, so later changes to it do not affect this instance. It
            // must hold at least width * height values, or Array.Copy throws.
            System.Array.Copy(pixels, this.pixels, width * height);
        }

        /// <summary>
        /// Creates a new instance of the RadBitmapData class.
        /// </summary>
        public RadBitmapData(RadBitmapData other)
            : this(other.PixelWidth, other.PixelHeight, other.Pixels)
        {
        }

        private void ValidatePixelCoordinates(int x, int y)
        {
            // Bounds are checked before indexing so that an out-of-range x cannot silently wrap
            // into the neighbouring row.
            if (x < 0 || x >= this.PixelWidth)
            {
                throw new ArgumentException("X is out of bounds", "x");
            }

            if (y < 0 || y >= this.PixelHeight)
            {
                throw new ArgumentException("Y is out of bounds", "y");
            }
        }

        /// <summary>
        /// Sets the bitmap pixel at the specified location to the specified color.
        /// </summary>
        /// <param name="x">The x coordinate of the pixel.</param>
        /// <param name="y">The y coordinate of the pixel.</param>
        /// <param name="color">The specified color</param>
        public void SetPixelColor(int x, int y, Telerik.WinControls.RichTextEditor.UI.Color color)
        {
            ValidatePixelCoordinates(x, y);

            int colorValue = (y * this.PixelWidth + x);
            pixels[colorValue] = ColorToInt(color);
        }

        /// <summary>
        /// Gets the bitmap pixel at the specified location to the specified color.
        /// </summary>
        /// <param name="x">The x coordinate of the pixel.</param>
        /// <param name="y">The y coordinate of the pixel.</param>
        /// <returns>The color at the specified location</returns>
        public Telerik.WinControls.RichTextEditor.UI.Color GetPixelColor(int x, int y)
        {
            ValidatePixelCoordinates(x, y);

            int colorValue = (y * this.PixelWidth + x);
            return IntToColor(pixels[colorValue]);
        }

        private static int ColorToInt(Telerik.WinControls.RichTextEditor.UI.Color color)
        {
            // Premultiplies each channel by alpha/255 and truncates. For example, A = 128 and R =
            // 200 stores R as 100.
            double faClr = (double)color.A / 255;

            int intColor = ((color.A << 24) |
                            ((byte)(color.R * faClr) << 16) |
                            ((byte)(color.G * faClr) << 8) |
                            ((byte)(color.B * faClr)));

            return intColor;
        }

        private static Telerik.WinControls.RichTextEditor.UI.Color IntToColor(int colorInt)
        {
            // The shift is arithmetic, so for alpha >= 128 the high bits are ones. The byte cast
            // keeps only the low eight bits, which are the alpha.
            byte alpha = (byte)(colorInt >> 24);

            // 65280 is 255 * 256, so faClr is about 255/alpha scaled by 256. Alpha 0 is treated as
            // 1 to avoid dividing by zero, and alpha 255 gives 256, an exact identity. Example:
            // alpha 128 gives 510, and a stored 100 becomes 100 * 510 / 256 = 199, so a round trip
            // from 200 loses one step.
            int faClr = 65280 / (alpha != 0 ? alpha : 1);

            return Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(alpha,
                                           (byte)(((colorInt >> 16) & 0xff) * faClr / 256),
                                           (byte)(((colorInt >> 8) & 0xff) * faClr / 256),
                                           (byte)(((colorInt) & 0xff) * faClr / 256)
                                          );
        }
    }
}
