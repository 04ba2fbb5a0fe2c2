using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// When HtmlFormatProvider imports a document, that is previously exported with the InitialLineWidth.Auto option and has any inline UIContainers
    /// before floating items, those items are exported as html comments. When the comments are found the UIContainer is created and the the
    /// HtmlFormatProvider tries to resolve it.
    /// This class is used to expose the comment and html content, so the user can manipulate it, before it is resolved and while the comment is found it tries to
    /// resolve the content.
    /// This can be used, for example if you have kept an collection of all the inline items you have exported in the
    /// FloatingUIContainerImportingEventArgs, you can traverse this collection, and return the container with the content of the matched comment. 
    /// </summary>
    public class FloatingUIContainerImportedEventArgs : System.EventArgs
    {
        /// <summary>
        /// All values are read-only here. They are the comment and HTML found on import, together
        /// with the container resolved from them.
        /// </summary>
        private string commentContent;
        private string htmlContent;
        private Telerik.WinForms.Documents.Model.FloatingUIContainer floatingUIContainer;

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
        /// Gets the floating UIContainer that was found after the comment
        /// </summary>
        public Telerik.WinForms.Documents.Model.FloatingUIContainer FloatingUIContainer
        {
            get { return this.floatingUIContainer; }
        }

        public FloatingUIContainerImportedEventArgs(string commentContent, string htmlContent, Telerik.WinForms.Documents.Model.FloatingUIContainer floatingUIContainer)
        {
            this.commentContent = commentContent;
            this.htmlContent = htmlContent;
            this.floatingUIContainer = floatingUIContainer;
        }
    }
}
