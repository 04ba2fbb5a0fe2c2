/*
 * Carries a non-empty URI to event handlers, which may supply the resolved content through the
 * settable Stream.
 */
namespace Telerik.WinForms.Documents.Model
{
    using System;
    using System.IO;

    public class StreamFromUriResolvingEventArgs : EventArgs
    {
        public StreamFromUriResolvingEventArgs(string uri)
        {
            // Both null and empty strings are rejected.
            if (string.IsNullOrEmpty(uri))
            {
                throw new ArgumentException("uri");
            }

            this.Uri = uri;
        }

        public string Uri { get; private set; }

        public Stream Stream { get; set; }
    }
}
