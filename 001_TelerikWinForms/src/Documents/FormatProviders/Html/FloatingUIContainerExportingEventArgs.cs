using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// When using the HtmlFormatProvider to export a html file with the InitialLineWidth.Auto, there's a problem with the size of the inline
    /// items that stay before an floating object. As a workaround for that problem we're exporting every such UIContainer as 
    /// html comment and eventually the item itself.
    /// For that reason the class exposes those comment and container content (through a string object), so the user can manipulate it or skip
    /// the export of the item all together. 
    /// </summary>
    public class FloatingUIContainerExportingEventArgs : System.EventArgs
    {
        /// <summary>
        /// SkipFromExport starts false. Setting it drops the container from the output, and the
        /// comment and HTML strings may be replaced before they are written.
        /// </summary>
        private Telerik.WinForms.Documents.Model.FloatingUIContainer floatingUIContainer;
        private string commentContent;
        private string htmlContent;
        private bool skipFromExport;

        /// <summary>
        /// Gets the floating UIContainer that is being converted to html comment
        /// </summary>
        public Telerik.WinForms.Documents.Model.FloatingUIContainer FloatingUIContainer
        {
            get { return this.floatingUIContainer; }
        }

        /// <summary>
        /// Gets or sets whether to skip the export of the floating container all together
        /// </summary>
        public bool SkipFromExport
        {
            get { return this.skipFromExport; }
            set { this.skipFromExport = value; }
        }

        /// <summary>
        /// Gets or sets the content of the comment that will be added to the result
        /// </summary>
        public string CommentContent
        {
            get { return this.commentContent; }
            set { this.commentContent = value; }
        }

        /// <summary>
        /// Gets or sets the content of the floating container, that will be added to the result
        /// </summary>
        public string HtmlContent
        {
            get { return this.htmlContent; }
            set { this.htmlContent = value; }
        }

        public FloatingUIContainerExportingEventArgs(Telerik.WinForms.Documents.Model.FloatingUIContainer floatingUIContainer, string commentContent, string htmlContent)
        {
            this.floatingUIContainer = floatingUIContainer;
            this.skipFromExport = false;
            this.commentContent = commentContent;
            this.htmlContent = htmlContent;
        }
    }
}
