/*
 * Groups a paragraph with a document list and a list level as three settable properties, with no
 * behavior of its own.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Html.Import
{
    using System.Collections.Generic;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;

    internal class ParagraphListInfo
    {
        public Lists.DocumentList List { get; set; }
        public int ListLevel { get; set; }
        public Paragraph Paragraph { get; set; }
    }
}
