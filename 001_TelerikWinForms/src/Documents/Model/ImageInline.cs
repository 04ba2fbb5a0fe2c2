/*
 * Represents an image placed in a document's inline flow, holding its encoded bytes, decoded
 * bitmap, display size, rotation and alt and title text. Image data arrives in one of three ways:
 * directly from a stream or bitmap through Init, from base64 text through RawData, or
 * asynchronously from UriSource. In the URI case a ResourceStreamLocator raises StreamReady and
 * the downloaded bytes are passed to ImageDocumentElementHelper. Between BeginInitialization and
 * EndInitialization, URI loading waits until EndInitialization, which loads only if no bytes are
 * present yet. Changes to size or rotation invalidate the associated layout boxes.
 */
using System;
using System.ComponentModel;
using System.IO;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Imaging;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Utils;
using Size = Telerik.WinControls.RichTextEditor.UI.Size;
using Telerik.Windows.Media.Imaging;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents.Model
{
    public class ImageInline : Inline, IImageDocumentElement, ISupportInitialize
    {
        #region Fields

        internal static readonly int DEFAULT_IMAGE_SIZE = 10;
        /// <summary>
        /// Set between BeginInitialization and EndInitialization; while true, assigning UriSource
        /// stores the URI without starting a load.
        /// </summary>
        private bool isInitializing;
        private double width;
        private double height;
        private double rotateAngle;
        /// <summary>
        /// Encoded image bytes. The default constructor starts them as an empty array, and
        /// EndInitialization treats a length of zero as no image yet.
        /// </summary>
        private byte[] imageBytes;
        private Uri uriSource;
        private BitmapImage imageSource;
        /// <summary>
        /// Becomes true once a URI is assigned. A completed download of zero bytes sets it false,
        /// and SetStreamFromUriSource does nothing while it is false.
        /// </summary>
        private bool isUriValid;
        private string alt;
        private string title;
        #endregion

        #region Properites

        /// <summary>
        /// Gets or sets the URL from which the element associated with this hyperlink will be obtained. 
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use HyperlinkRangeStart/HyperlinkRangeEnd inlines instead.")]
        public string URL
        {
            get
            {
                return this.URLInternal;
            }

            set
            {
                this.URLInternal = value;
            }
        }

        /// <summary>
        /// Gets or sets the hyperlink target, i.e. it defines the source/target relations for the hyperlink.
        /// </summary>
        /// <value>The target.</value>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use HyperlinkRangeStart/HyperlinkRangeEnd inlines instead.")]
        public HyperlinkTargets Target
        {
            get
            {
                return this.HyperlinkTarget;
            }

            set
            {
                this.TargetInternal = value;
            }
        }

        /// <summary>
        /// Gets or sets the URI from which to load the image containeded in this ImageInline. Changing this properties causes the image to be reinitialized.
        /// </summary>
        [XamlSerializable]
        public Uri UriSource
        {
            get
            {
                return this.uriSource;
            }

            set
            {
                // A null assignment is ignored and the previous URI is kept. Otherwise loading
                // starts at once unless initialization is in progress.
                if (value != null)
                {
                    this.uriSource = value;
                    this.isUriValid = true;

                    if (!this.isInitializing)
                    {
                        this.SetStreamFromUriSource();
                    }
                }
            }
        }

        /// <summary>
        /// The bitmap source of the image.
        /// </summary>
        public BitmapImage ImageSource
        {
            get
            {
                return this.imageSource;
            }
            private set
            {
                this.imageSource = value;
            }
        }

        /// <summary>
        /// Gets or sets the width of this image.
        /// </summary>
        [XamlSerializable]
        public double Width
        {
            get
            {
                return this.width;
            }
            set
            {
                this.width = value;
                // Each width, height or angle change invalidates the layout boxes showing this
                // image so they are measured again.
                this.InvalidateAssociatedBoxesLayout();
            }
        }

        /// <summary>
        /// Gets or sets the height of this image.
        /// </summary>
        [XamlSerializable]
        public double Height
        {
            get
            {
                return this.height;
            }
            set
            {
                this.height = value;
                this.InvalidateAssociatedBoxesLayout();
            }
        }

        /// <summary>
        /// Gets or sets the rotation angle of this image.
        /// </summary>
        [XamlSerializable(0d)]
        public double RotateAngle
        {
            get
            {
                return this.rotateAngle;
            }
            set
            {
                this.rotateAngle = value;
                this.InvalidateAssociatedBoxesLayout();
            }
        }

        public Size Size
        {
            get
            {
                return new Size(this.width, this.height);
            }
            set
            {
                // Goes through the Width and Height setters, so one Size assignment invalidates
                // layout twice.
                this.Width = value.Width;
                this.Height = value.Height;
            }
        }

        /// <summary>
        /// Gets or sets the image extension. This is used in the RTF output.
        /// </summary>
        /// <value>The image extension.</value>
        [XamlSerializable]
        public string Extension { get; set; }

        /// <summary>
        /// Gets or sets the rows data of the image. This is used in the XAML generation process.
        /// </summary>
        [XamlSerializable]
        public string RawData
        {
            get
            {
                if (this.imageBytes == null)
                {
                    return String.Empty;
                }

                return Convert.ToBase64String(this.imageBytes);
            }
            set
            {
                // Decodes the base64 text and initializes with the current Extension, so Extension
                // must be set before RawData when both are assigned. Invalid base64 throws
                // FormatException.
                MemoryStream ms = new MemoryStream(Convert.FromBase64String(value));
                using (ms)
                {
                    this.Init(ms, this.Extension);
                }
            }
        }

        /// <summary>
        /// Gets or sets the alt text. This is used when the image URL cannot be resolved. 
        /// </summary>
        [XamlSerializable]
        public string Alt
        {
            get
            {
                return this.alt;
            }
            set
            {
                this.alt = value;
            }
        }

        /// <summary>
        /// Gets or sets the image title.
        /// </summary>
        [XamlSerializable]
        public string Title
        {
            get
            {
                return this.title;
            }
            set
            {
                this.title = value;
            }
        }

        byte[] IImageDocumentElement.ImageBytes
        {
            get
            {
                return this.imageBytes;
            }
            set
            {
                this.imageBytes = value;
            }
        }

        #endregion

        #region Constructors

        public ImageInline()
        {
            this.Extension = null;
            // Starting with an empty array instead of null keeps the Length check in
            // EndInitialization valid.
            this.imageBytes = new byte[0];
        }

        public ImageInline(Uri uriSource)
            : this()
        {
            // Goes through the UriSource setter, so the asynchronous load starts immediately
            // unless the URI is null.
            this.UriSource = uriSource;
        }

        public ImageInline(Stream inputStream)
            : this(inputStream, new Size(0, 0), null)
        {
        }

        public ImageInline(Stream inputStream, Size size, string extension)
        {
            this.Init(inputStream, size, extension);
        }

        public ImageInline(WriteableBitmap writableBitmap)
        {
            // The bitmap is encoded as PNG into memory and rewound so Init reads from the start.
            // The image is sized from the bitmap's pixel dimensions.
            RadBitmap image = new RadBitmap(writableBitmap);

            using (MemoryStream ms = new MemoryStream())
            {
                PngHelper.Encode(image, ms);
                ms.Seek(0, SeekOrigin.Begin);

                this.Init(ms, new Size(writableBitmap.PixelWidth, writableBitmap.PixelHeight), "png");
            }
        }

        public ImageInline(ImageInline originalImage)
        {
            this.CopyPropertiesFrom(originalImage);
        }

        #endregion

        #region Public methods
        public void Init(Stream inputStream, string extension)
        {
            // Uses the image's current Size, unlike the overload that takes an explicit size.
            ImageDocumentElementHelper.InitInternal(this, inputStream.GetBytes(), this.Size, extension, true);
        }

        public void Init(Stream inputStream, Size size, string extension)
        {
            ImageDocumentElementHelper.InitInternal(this, inputStream.GetBytes(), size, extension, true);
        }

        #endregion

        #region Overriden methods
        protected override DocumentElement CreateNewElementInstance()
        {
            return new ImageInline();
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            ImageInline fromImage = (ImageInline)fromElement;
            // Base properties are copied first. The image fields are then assigned directly, so
            // the Width and Height setters do not invalidate layout here.
            base.CopyPropertiesFromOverride(fromElement);

            this.Extension = fromImage.Extension;
            this.width = fromImage.Width;
            this.height = fromImage.Height;
            this.rotateAngle = fromImage.RotateAngle;
            this.imageBytes = fromImage.imageBytes;
            this.imageSource = fromImage.imageSource;
            this.isUriValid = fromImage.isUriValid;

            // When the source already has both bytes and a bitmap, these are reused and only the
            // URI field is copied, so nothing is reloaded. Otherwise the UriSource setter starts a
            // load, unless the URI is null or initialization is in progress.
            if (this.imageBytes == null || this.imageSource == null)
            {
                this.UriSource = fromImage.UriSource;
            }
            else
            {
                this.uriSource = fromImage.UriSource;
            }

            this.Alt = fromImage.Alt;
            this.Title = fromImage.Title;
        }

        /// <summary>
        /// Copies only the descriptive properties and Tag; image bytes, bitmap, size and URI stay
        /// as they are.
        /// </summary>
        internal void CopyPropertiesFromSkipData(ImageInline fromImage)
        {
            base.CopyPropertiesFromOverride(fromImage);
            this.Tag = fromImage.Tag;
            this.Extension = fromImage.Extension;
            this.Alt = fromImage.Alt;
            this.Title = fromImage.Title;
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
            ImageInline fromImage = (ImageInline)fromElement;
            // Content copying takes only the decoded bitmap.
            this.ImageSource = fromImage.ImageSource;
        }

        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            return new ImageLayoutBox(this, documentCollection);
        }

        #endregion

        #region Private methods

        void SetStreamFromUriSource()
        {
            if (!this.isUriValid)
            {
                return;
            }

            // A new locator is created on each call. The image is filled in later by the
            // StreamReady callback, not on return from this method.
            ResourceStreamLocator locator = new ResourceStreamLocator(this.UriSource);
            locator.StreamReady += this.Locator_StreamReady;
            locator.GetStreamAsync();
        }

        private void InitImageElementFromUriStream(Stream stream)
        {
            ImageDocumentElementHelper.InitInternal(this, stream.GetBytes(), this.Size, this.Extension, false);
            // A zero-length download marks the URI as invalid, so a later EndInitialization does
            // not try to load it again.
            this.isUriValid = stream.Length != 0;
        }

        #endregion

        #region Inner methods

        /// <summary>
		/// Returns the underlying bytes of the image.
		/// </summary>
		/// <returns>The underlying bytes of the image.</returns>
		public byte[] GetBytes()
        {
            // Returns a copy, so callers cannot change the stored bytes; if nothing is stored, an
            // empty array is returned.
            return this.imageBytes == null ? new byte[0] : (byte[])this.imageBytes.Clone();
        }

        internal void InitFromStream(Stream stream)
        {
            string extension = "png";
            // "png" is only the starting value of the extension, which the helper receives by
            // reference.
            ImageDocumentElementHelper.InitializeRawImageData(this, stream.GetBytes(), ref extension);
        }

        void IImageDocumentElement.SetImageSource(BitmapImage newImageSource)
        {
            this.ImageSource = newImageSource;
        }
        #endregion

        #region ISupportInitialize implementation

        void ISupportInitialize.BeginInit()
        {
            this.BeginInitialization();
        }

        void ISupportInitialize.EndInit()
        {
        }

        internal void BeginInitialization()
        {
            // Only the flag is set here; the held-back loading happens in EndInitialization.
            this.isInitializing = true;
        }

        internal void EndInitialization()
        {
            this.isInitializing = false;

            // initialize the content after the properties of this image are set
            if (this.imageBytes.Length == 0)
            {
                // Bytes that are already present mean the URI is not fetched.
                this.SetStreamFromUriSource();
            }
        }

        void Locator_StreamReady(object sender, StreamReadyEventArgs e)
        {
            // A missing stream is replaced by an empty one, which leads to a zero-length init and
            // marks the URI invalid. The in-memory copy is rewound before it is read.
            using (var stream = e.Stream ?? new MemoryStream())
            {
                using (MemoryStream ms = stream.ToMemoryStream())
                {
                    ms.Seek(0, SeekOrigin.Begin);
                    this.InitImageElementFromUriStream(ms);
                }
            }
        }
        #endregion
    }
}
