using System;
using System.Drawing;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>How an image fills the box of its element.</summary>
    public enum Stretch
    {
        /// <summary>Natural pixel size, at the top-left corner.</summary>
        None,

        /// <summary>Stretched to the whole box; the aspect ratio is not kept.</summary>
        Fill,

        /// <summary>As large as fits in the box with the aspect ratio kept, centred.</summary>
        Uniform,

        /// <summary>As small as covers the box with the aspect ratio kept, centred (the rest is cut off).</summary>
        UniformToFill,
    }

    /// <summary>
    /// An element that shows a bitmap (images of the document, the watermark, previews while
    /// resizing or dragging an image). Without an explicit size it measures to the bitmap's pixel
    /// size.
    /// </summary>
    public class Image : FrameworkElement
    {
        private BitmapSource source;
        private System.Drawing.Image decoded;
        private Stretch stretch = Stretch.Uniform;

        public BitmapSource Source
        {
            get
            {
                return this.source;
            }
            set
            {
                if (this.source == value)
                {
                    return;
                }

                this.source = value;
                if (this.decoded != null)
                {
                    this.decoded.Dispose();
                    this.decoded = null;
                }

                this.InvalidateMeasure();
                this.Invalidate();
            }
        }

        public Stretch Stretch
        {
            get
            {
                return this.stretch;
            }
            set
            {
                if (this.stretch != value)
                {
                    this.stretch = value;
                    this.Invalidate();
                }
            }
        }

        private System.Drawing.Image GetImage()
        {
            if (this.decoded == null && this.source != null)
            {
                try
                {
                    this.decoded = this.source.CreateImage();
                }
                catch (ArgumentException)
                {
                    this.decoded = null;
                }
            }

            return this.decoded;
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            SizeF size = base.MeasureOverride(availableSize);
            BitmapImage bitmap = this.source as BitmapImage;
            if (this.AutoSize && bitmap != null)
            {
                size = new SizeF(Math.Max(size.Width, bitmap.PixelWidth), Math.Max(size.Height, bitmap.PixelHeight));
            }

            return size;
        }

        protected override void PaintCore(IPaintingContext context)
        {
            System.Drawing.Image image = this.GetImage();
            if (image == null || this.Size.Width <= 0 || this.Size.Height <= 0)
            {
                return;
            }

            context.DrawImage(image, GetTargetRectangle(this.stretch, image.Size, this.Size), this.Opacity);
        }

        /// <summary>Where an image of the given size is drawn in a box of the given size.</summary>
        internal static RectangleF GetTargetRectangle(Stretch stretch, SizeF imageSize, SizeF boxSize)
        {
            switch (stretch)
            {
                case Stretch.None:
                    return new RectangleF(PointF.Empty, imageSize);
                case Stretch.Fill:
                    return new RectangleF(PointF.Empty, boxSize);
                default:
                    if (imageSize.Width <= 0 || imageSize.Height <= 0)
                    {
                        return new RectangleF(PointF.Empty, boxSize);
                    }

                    float scaleX = boxSize.Width / imageSize.Width;
                    float scaleY = boxSize.Height / imageSize.Height;
                    float scale = stretch == Stretch.Uniform ? Math.Min(scaleX, scaleY) : Math.Max(scaleX, scaleY);
                    SizeF size = new SizeF(imageSize.Width * scale, imageSize.Height * scale);
                    return new RectangleF(new PointF((boxSize.Width - size.Width) / 2f, (boxSize.Height - size.Height) / 2f), size);
            }
        }

        protected override void DisposeManagedResources()
        {
            if (this.decoded != null)
            {
                this.decoded.Dispose();
                this.decoded = null;
            }

            base.DisposeManagedResources();
        }
    }
}
