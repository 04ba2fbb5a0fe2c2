namespace Telerik.WinForms.Documents.Utils
{
    using System;
    using System.IO;
    using System.Net;
    using System.Reflection;

    /// <summary>
    /// Offers functionality for obtaining a stream of a resource.
    /// </summary>
    internal class ResourceStreamLocator
    {        
        /// <summary>
        /// resourceStream is null until a lookup succeeds or a download completes without error.
        /// </summary>
        private Uri resourceUri;
        private Stream resourceStream;

        /// <summary>
        /// Occurs when the stream is ready.
        /// </summary>
        public event EventHandler<StreamReadyEventArgs> StreamReady;

        /// <summary>
        /// Initializes a new instance of the <see cref="ResourceStreamLocator"/> class.
        /// </summary>
        /// <param name="uri">The URI.</param>
        public ResourceStreamLocator(Uri uri)
        {
            this.resourceUri = uri;
            this.resourceStream = null;
        }

        /// <summary>
        /// Tries to find a resource given its URI, first as a file and then among the embedded resources of the assemblies.
        /// </summary>
        private static bool TryGetStreamFromApplication(Uri uri, out Stream stream)
        {
            stream = null;

            string path;
            // Absolute URIs use their local path. Relative ones are resolved against the current
            // working directory.
            if (uri.IsAbsoluteUri)
            {
                path = uri.LocalPath;
            }
            else
            {
                path = Path.GetFullPath(uri.OriginalString);
            }

            if (File.Exists(path))
            {
                // if the file is here take it - it can be relative or absolute we don't care
                stream = new FileStream(path, FileMode.Open, FileAccess.Read);
                return true;
            }
            else
            {
                // The URI's original text is used as the exact manifest resource name. The entry
                // assembly is searched before this assembly.
                stream = Assembly.GetEntryAssembly().GetManifestResourceStream(uri.OriginalString);
                if (stream == null)
                {
                    stream = typeof(ResourceStreamLocator).Assembly.GetManifestResourceStream(uri.OriginalString);
                }

                return stream != null;
            }
        }

        /// <summary>
        /// Gets the requested raw resource stream given its URI.        
        /// </summary>
        public void GetStreamAsync()
        {
            // When the resource is found locally, StreamReady is raised synchronously before this
            // method returns, so handlers must be attached first. The stream is not closed here.
            if (ResourceStreamLocator.TryGetStreamFromApplication(this.resourceUri, out this.resourceStream))
            {
                this.OnStreamReady();
                return;
            }

            // Otherwise the URI is downloaded, and StreamReady is raised from the completion
            // callback.
            WebClient downloader = new WebClient();
            downloader.OpenReadCompleted += new OpenReadCompletedEventHandler(WebClient_OpenReadCompleted);
            downloader.OpenReadAsync(this.resourceUri);
        }

        /// <summary>
        /// Triggers the <see cref="StreamReady"/> event.
        /// </summary>
        protected virtual void OnStreamReady()
        {
            if (this.StreamReady != null)
            {
                this.StreamReady(this, new StreamReadyEventArgs(resourceStream));
            }
        }

        private void WebClient_OpenReadCompleted(object sender, OpenReadCompletedEventArgs e)
        {
            // Result is read only when Error is null, since reading it otherwise throws. On
            // failure the event still fires, with a null stream.
            if (e.Error == null)
            {
                this.resourceStream = e.Result;
            }

            this.OnStreamReady();
        }
    }    
}

/// <summary>
/// Provides the stream of a located resource.
/// </summary>
internal class StreamReadyEventArgs : System.EventArgs
{
    public System.IO.Stream Stream { get; set; }

    public StreamReadyEventArgs(System.IO.Stream stream)
    {
        this.Stream = stream;
    }
}
