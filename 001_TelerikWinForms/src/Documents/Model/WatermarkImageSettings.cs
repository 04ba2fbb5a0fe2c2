/*
 * Holds the image data, size, rotation and extension of a watermark image, and raises
 * PropertyChanged when most of these change. Image data can come from four sources: a
 * WriteableBitmap (encoded to PNG), a stream, a Base64 string assigned to RawData, or a URI whose
 * content is fetched through ResourceStreamLocator. Every path hands the object to
 * ImageDocumentElementHelper.InitInternal. Through IImageDocumentElement, the object exposes the
 * imageBytes field as ImageBytes and its private ImageSource setter as SetImageSource. The
 * isUriValid flag links the URI setter, the loader and the stream callback: the setter raises it
 * before loading, and an empty loaded stream clears it.
 */
using System
;
using
 System.IO;
 using System.ComponentModel;
 using Telerik.Windows.Media.Imaging;
 using Telerik.WinForms.Documents.Imaging;
 using Telerik.WinForms.Documents.Layout;
 using Telerik.WinForms.Documents.Utils;
 using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Provides image settings used for <see cref="RadDocument.WatermarkInUse">document watermarks</see>.
    /// </summary>
    public class WatermarkImageSettings : IImageDocumentElement, INotifyPropertyChanged
    {
        /// <summary>
        /// Default opacity level of image watermarks.
        /// </summary>
        public static readonly double NormalWatermarkOpacity = 0.5;

        double width;
        double height;
        double rotateAngle;
        string @extension;
        /// <summary>
        /// These are the encoded image bytes. RawData returns them as Base64, and
        /// IImageDocumentElement.ImageBytes reads and writes them directly without raising
        /// PropertyChanged.
        /// </summary>
        byte[] imageBytes;
        Uri uriSource;
        BitmapImage imageSource;
        /// <summary>
        /// Set to true by the UriSource setter just before loading starts, then reset from the
        /// loaded stream's length. SetStreamFromUriSource does nothing while it is false.
        /// </summary>
        bool isUriValid;
        /// <summary>
        /// Backing delegate for the PropertyChanged event. The event accessors update it with a
        /// compare-and-swap loop.
        /// </summary>
        PropertyChangedEventHandler propertyChanged;

        /// <summary>
        /// Gets or sets the height of the image watermark.
        /// </summary>
        [XamlSerializable]
        public double Height
        {
            get
            {
                return this
.height;
            }
            set
            {
                if (this
.height != value)
                {
                    this
.height = value;
                    this
.OnPropertyChanged("Height");
                }
            }
        }

        /// <summary>
        /// Gets or sets the width of the image image watermark.
        /// </summary>
        [XamlSerializable]
        public double Width
        {
            get
            {
                return this
.width;
            }
            set
            {
                if (this
.width != value)
                {
                    this
.width = value;
                    this
.OnPropertyChanged("Width");
                }
            }
        }

        /// <summary>
        /// Gets or sets the size (width and height) of the image watermark.
        /// </summary>
        public Size Size
        {
            get
            {
                return new Size(this
.width, this
.height);
            }
            // Goes through the Width and Height setters, so one assignment can raise up to three
            // notifications. For example, going from 100x50 to 200x50 raises Width and Size but
            // not Height.
            set
            {
                if (value.Width != this
.width || value.Height != this
.height)
                {
                    this
.Width = value.Width;
                    this
.Height = value.Height;
                    this
.OnPropertyChanged("Size");
                }
            }
        }

        /// <summary>
        /// Gets or sets the rotation angle of the image watermark.
        /// </summary>
        [XamlSerializable(0d)]
        public double RotateAngle
        {
            get
            {
                return this
.rotateAngle;
            }
            set
            {
                if (this
.rotateAngle != value)
                {
                    this
.rotateAngle = value;
                    this
.OnPropertyChanged("RotateAngle");
                }
            }
        }

        /// <summary>
        /// Gets or sets the extension (png/jpeg/gif) of the image watermark.
        /// </summary>
        [XamlSerializable]
        public string Extension
        {
            get
            {
                return this
.extension;
            }
            // Unlike the other setters, this one raises no PropertyChanged. Its value is read when
            // RawData is assigned or a URI stream arrives, so it should be set before either
            // happens.
            set
            {
                this
.extension = value;
            }
        }

        /// <summary>
        /// Gets or sets the serialized string of the image watermark.
        /// </summary>
        [XamlSerializable]
        public string RawData
        {
            get
            {
                return Convert.ToBase64String(this
.imageBytes);
            }
            set
            {
                // Decoding happens before InitInternal is called, so an invalid Base64 string
                // throws FormatException and leaves the element unchanged. A valid string is
                // initialized with the Size and Extension current at that moment.
                MemoryStream memoryStream = new MemoryStream(Convert.FromBase64String(value));
                try
                {
                    ImageDocumentElementHelper.InitInternal(this
, memoryStream.GetBytes(), this
.Size, this
.Extension, true);
                    // Raised only after InitInternal returns, so handlers see the element after it
                    // has been updated.
                    this
.OnPropertyChanged("RawData");
                }
                finally
                {
                    if (memoryStream != null)
                    {
                        ((IDisposable)memoryStream).Dispose();
                    }
                }
            }
        }

        public BitmapImage ImageSource
        {
            get
            {
                return this
.imageSource;
            }
            // Private, so outside this class the image can be replaced only through
            // IImageDocumentElement.SetImageSource.
            private set
            {
                if (this
.imageSource != value)
                {
                    this
.imageSource = value;
                    this
.OnPropertyChanged("ImageSource");
                }
            }
        }

        /// <summary>
        /// Gets or sets the URI of the location of the image watermark.
        /// </summary>
        public Uri UriSource
        {
            get
            {
                return this
.uriSource;
            }
            set
            {
                // A null value or the current URI is ignored, so assigning the same URI again does
                // not reload it.
                if (value != null && this
.uriSource != value)
                {
                    this
.uriSource = value;
                    // Must be set before SetStreamFromUriSource runs, because that method returns
                    // early while the flag is false.
                    this
.isUriValid = true;
                    this
.SetStreamFromUriSource();
                    // Raised after GetStreamAsync is called rather than from StreamReady, so
                    // handlers cannot rely on the image data being loaded yet.
                    this
.OnPropertyChanged("UriSource");
                }
            }
        }

        byte[] IImageDocumentElement.ImageBytes
        {
            get
            {
                return this
.imageBytes;
            }
            set
            {
                this
.imageBytes = value;
            }
        }

        /// <summary>
        /// Initializes a new instance of the WatermarkImageSettings class.
        /// </summary>
        public WatermarkImageSettings()
        {
        }

        /// <summary>
        /// Initializes a new instance of the WatermarkImageSettings class with the specified image.
        /// </summary>
        public WatermarkImageSettings(WriteableBitmap writableBitmap)
        {
            // The bitmap is re-encoded as PNG, so the extension passed on is always "png" and the
            // size is the bitmap's pixel width and height.
            RadBitmap radBitmap = new RadBitmap(writableBitmap);
            MemoryStream imageStream = new MemoryStream();
            try
            {
                PngHelper.Encode(radBitmap, imageStream);
                // Rewinds the stream that PngHelper.Encode has just written, before GetBytes reads
                // it.
                imageStream.Seek(0L, SeekOrigin.Begin);
                ImageDocumentElementHelper.InitInternal(this, imageStream.GetBytes(), new Size((double)writableBitmap.PixelWidth, (double)writableBitmap.PixelHeight), "png", true);
            }
            finally
            {
                if (imageStream != null)
                {
                    ((IDisposable)imageStream).Dispose();
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the WatermarkImageSettings class with the specified input stream.
        /// </summary>
        public WatermarkImageSettings(Stream inputStream) : this(inputStream, new Size(0.0, 0.0), null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the WatermarkImageSettings class with the specified input stream, size and extension.
        /// </summary>
        public WatermarkImageSettings(Stream inputStream, Size size, string @extension)
        {
            // The stream-only constructor reaches this line with a 0 by 0 size and a null
            // extension.
            ImageDocumentElementHelper.InitInternal(this, inputStream.GetBytes(), size, @extension, true);
        }

        /// <summary>
        /// Each call creates a new locator and subscribes this object to its StreamReady event, so
        /// every accepted UriSource change starts a separate load.
        /// </summary>
        void SetStreamFromUriSource()
        {
            if (!this
.isUriValid)
            {
                return;
            }
            ResourceStreamLocator resourceStreamLocator = new ResourceStreamLocator(this
.UriSource);
            resourceStreamLocator.StreamReady += this
.UriSttreamLocator_StreamReady;
            resourceStreamLocator.GetStreamAsync();
        }

        void InitImageElementFromUriStream(Stream stream)
        {
            // Unlike the other callers, this passes false as InitInternal's last argument.
            ImageDocumentElementHelper.InitInternal(this, stream.GetBytes(), this
.Size, this
.Extension, false);
            // An empty stream marks the URI invalid, and further SetStreamFromUriSource calls then
            // do nothing until a different URI is assigned.
            this
.isUriValid = (stream.Length != 0L);
        }

        void IImageDocumentElement.SetImageSource(BitmapImage newImageSource)
        {
            this
.ImageSource = newImageSource;
        }

        /// <summary>
        /// Gets the RadDocument instance that owns this image. Returns null because the image does not belong to a document.
        /// </summary>
        public RadDocument GetRootDocument()
        {
            return null;
        }

        /// <summary>
        /// Creates a deep copy of this WatermarkImageSettings instance.
        /// </summary>
        public WatermarkImageSettings CreateDeepCopy()
        {
            // Fields are copied directly, so the copy raises no events, and imageSource and
            // imageBytes start out as the same instances as the original's. Initializers run in
            // written order, so Size and Extension are in place before the final RawData
            // assignment, which passes the bytes through Base64 and InitInternal again.
            return new WatermarkImageSettings
            {
                height = this
.height,
                width = this
.width,
                Size = this
.Size,
                rotateAngle = this
.rotateAngle,
                Extension = this
.Extension,
                imageSource = this
.imageSource,
                imageBytes = this
.imageBytes,
                isUriValid = this
.isUriValid,
                uriSource = this
.uriSource,
                RawData = this
.RawData
            };
        }

        public event PropertyChangedEventHandler PropertyChanged
        {
            // Lock-free subscription: a new delegate list is built from a snapshot and stored only
            // if the field still holds that snapshot. Otherwise the loop retries with the newer
            // value, so concurrent additions are not lost.
            add
            {
                PropertyChangedEventHandler handler2;
                PropertyChangedEventHandler propertyChanged = this
.propertyChanged;
                do
                {
                    handler2 = propertyChanged;
                    PropertyChangedEventHandler handler3 = (PropertyChangedEventHandler)Delegate.Combine(handler2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange<PropertyChangedEventHandler>(ref this
.propertyChanged, handler3, handler2);
                }
                while (propertyChanged != handler2);
            }
            // Uses the same compare-and-swap loop with Delegate.Remove. Removing a handler that
            // was never added leaves the list as it was.
            remove
            {
                PropertyChangedEventHandler handler2;
                PropertyChangedEventHandler propertyChanged = this
.propertyChanged;
                do
                {
                    handler2 = propertyChanged;
                    PropertyChangedEventHandler handler3 = (PropertyChangedEventHandler)Delegate.Remove(handler2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange<PropertyChangedEventHandler>(ref this
.propertyChanged, handler3, handler2);
                }
                while (propertyChanged != handler2);
            }
        }

        /// <summary>
        /// Does nothing when there are no subscribers. When there are, it raises the event with
        /// this object as the sender.
        /// </summary>
        void OnPropertyChanged(string propertyName)
        {
            if (this
.propertyChanged != null)
            {
                this
.propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        void UriSttreamLocator_StreamReady(object s, StreamReadyEventArgs a)
        {
            Stream stream = a.Stream;
            // A null stream is replaced by an empty one, which then clears isUriValid through the
            // length check in InitImageElementFromUriStream.
            if (stream == null)
            {
                stream = new MemoryStream();
            }
            Stream source = stream;
            try
            {
                // The ToMemoryStream result is rewound so reading starts at its first byte. Both
                // it and the source stream are disposed once initialization finishes or throws.
                Stream stream3 = source.ToMemoryStream();
                try
                {
                    stream3.Seek(0L, SeekOrigin.Begin);
                    this
.InitImageElementFromUriStream(stream3);
                }
                finally
                {
                    if (stream3 != null)
                    {
                        ((IDisposable)stream3).Dispose();
                    }
                }
            }
            finally
            {
                if (source != null)
                {
                    ((IDisposable)source).Dispose();
                }
            }
        }
    }
}
