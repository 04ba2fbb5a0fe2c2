using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Passed to HyperlinkClicked; a handler sets Handled to true to stop the document from opening
    /// the URL itself.
    /// </summary>
    public class HyperlinkClickedEventArgs : EventArgs
    {
        /// <summary>
        /// Gets the URL string associated with the hyperlink.
        /// </summary>
        public string URL
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the target of the hyperlink.
        /// </summary>
        public HyperlinkTargets HyperlinkTarget
        {
            get;
            private set;
        }

        /// <summary>
        /// Specifies whether the HyperlinkClicked event is handled and RadDocument should not the corresponding URL.
        /// </summary>
        public bool Handled
        {
            get;
            set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="HyperlinkClickedEventArgs" /> class.
        /// </summary>
        /// <param name="url">The URL.</param>
        /// <param name="hyperlinkTarget">The hyperlink target.</param>
        public HyperlinkClickedEventArgs(string url, HyperlinkTargets hyperlinkTarget)
        {
            this.URL = url;
            this.HyperlinkTarget = hyperlinkTarget;
            // Defaults to false, so the document follows the link unless a handler opts out.
            this.Handled = false;
        }
    }
}
