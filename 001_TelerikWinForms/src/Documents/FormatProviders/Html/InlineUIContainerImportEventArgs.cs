using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// Raised when the HTML importer meets the content of an exported InlineUIContainer (between its marker
    /// comments): a handler that builds the container itself sets Handled.
    /// </summary>
    public class InlineUIContainerImportingEventArgs : EventArgs
    {
        public InlineUIContainerImportingEventArgs(string inlineUIContainerType, string htmlContent, Paragraph paragraph)
        {
            this.InlineUIContainerType = inlineUIContainerType;
            this.HtmlContent = htmlContent;
            this.Paragraph = paragraph;
        }

        public string InlineUIContainerType { get; private set; }

        public string HtmlContent { get; private set; }

        /// <summary>
        /// The paragraph the container goes into.
        /// </summary>
        public Paragraph Paragraph { get; private set; }

        public bool Handled { get; set; }
    }

    /// <summary>
    /// Raised after the HTML importer added an empty InlineUIContainer for the content, for a handler to fill.
    /// </summary>
    public class InlineUIContainerImportedEventArgs : EventArgs
    {
        public InlineUIContainerImportedEventArgs(string inlineUIContainerType, string htmlContent, InlineUIContainer inlineUIContainer)
        {
            this.InlineUIContainerType = inlineUIContainerType;
            this.HtmlContent = htmlContent;
            this.InlineUIContainer = inlineUIContainer;
        }

        public string InlineUIContainerType { get; private set; }

        public string HtmlContent { get; private set; }

        public InlineUIContainer InlineUIContainer { get; private set; }
    }
}
