using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// When HtmlFormatProvider imports a document that is previously exported using InitialLineWidth.Auto and it contains inline floating UIContainers
    /// before floating items, the items are exported as html comments. When HtmlFormatProvider finds such comments it tries to resolve
    /// the item, but because it is floating, it is not always properly resolved. For that reason
    /// this class is used to expose the comment and html content.
    /// </summary>
    public class FloatingUIContainerImportingEventArgs : System.EventArgs
    {
        /// <summary>
        /// Handled is set to false in the constructor and can be set by event handlers
        /// when the item is resolved.
        /// </summary>
        private bool handled;
        private string commentContent;
        private string htmlContent;
        private Paragraph targetParagraph;

        /// <summary>
        /// Gets or sets whether the UIContainer is successfully resolved
        /// </summary>
        public bool Handled
        {
            get { return this.handled; }
            set { this.handled = value; }
        }

        /// <summary>
        /// Gets the comment content
        /// </summary>
        public string CommentContent
        {
            get { return this.commentContent; }
        }

        /// <summary>
        /// Gets the html comment content
        /// </summary>
        public string HtmlContent
        {
            get { return this.htmlContent; }
        }

        /// <summary>
        /// Gets the target paragraph
        /// </summary>
        public Paragraph TargetParagraph
        {
            get { return this.targetParagraph; }
        }

        public FloatingUIContainerImportingEventArgs(string commentContent, string htmlContent, Paragraph targetParagraph)
        {
            this.Handled = false;
            this.commentContent = commentContent;
            this.htmlContent = htmlContent;
            this.targetParagraph = targetParagraph;
        }
    }
}
