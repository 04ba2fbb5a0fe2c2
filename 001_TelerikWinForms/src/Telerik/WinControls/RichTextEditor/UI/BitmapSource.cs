/*
 * A minimal bitmap abstraction whose single concrete type is fed either a stream or a Uri naming
 * an embedded resource. Setting the Uri loads that resource into StreamSource. Setting
 * StreamSource decodes the image once with System.Drawing, only to record PixelWidth and
 * PixelHeight.
 */
using System;
using System.IO;
using Telerik.WinForms.Documents.Layout;
using System.Drawing;
using Telerik.WinForms.Documents.Utils;
namespace Telerik.WinControls.RichTextEditor.UI
{
    public abstract class BitmapSource
    {
    }
    public sealed class BitmapImage : BitmapSource
    {
        private Uri uri;
        private Stream source;
        public Stream StreamSource
        {
            get
            {
                return this.source;
            }
            set
            {
                // The stream is stored as given and read by Image.FromStream. The decoded image is
                // disposed right away, but the stream is not. A null stream leaves PixelWidth and
                // PixelHeight at their previous values.
                this.source = value;
                if (this.source != null)
                {
                    using (System.Drawing.Image image = System.Drawing.Image.FromStream(this.source))
                    {
                        this.PixelHeight = image.Size.Height;
                        this.PixelWidth = image.Size.Width;
                    }
                }
            }
        }
        public BitmapCreateOptions CreateOptions { get; set; }
        public int PixelWidth { get; private set; }
        public int PixelHeight { get; private set; }
        public Uri UriSource
        {
            get
            {
                return this.uri;
            }
            set
            {
                // The resource is reloaded only when the Uri differs; Uri equality compares the
                // address, so assigning an equal Uri does not reread the resource.
                if (this.uri != value)
                {
                    this.uri = value;
                    UpdateStreamSource();
                }
            }
        }
        public BitmapImage()
        {
        }
        public BitmapImage(Uri uri)
        {
            // Assigns the field directly, bypassing the setter's change check, so the resource is
            // always loaded here.
            this.uri = uri;
            this.UpdateStreamSource();
        }
        private void UpdateStreamSource()
        {
            if (this.uri == null)
            {
                this.StreamSource = null;
                return;
            }
            // The Uri's OriginalString is used as a manifest resource name in this assembly, not
            // as a file path. The resource is copied into a memory stream.
            // A resource that is not embedded leaves the image empty rather than failing the caller.
            Stream resourceStream = typeof(BitmapSource).Assembly.GetManifestResourceStream(this.uri.OriginalString);
            this.StreamSource = resourceStream != null ? resourceStream.ToMemoryStream() : null;
        }
        internal void BeginInit()
        {
        }
        internal void EndInit()
        {
        }
    }
}
