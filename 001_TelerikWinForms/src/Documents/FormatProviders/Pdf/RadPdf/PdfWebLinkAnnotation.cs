/*
 * Link annotation whose action is a URI action that opens the given url.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfWebLinkAnnotation : PdfLinkAnnotation
    {
        public PdfWebLinkAnnotation(string url, SizeF pageSize, RectangleF rectangle)
            : base(pageSize, rectangle)
        {
            this["A"] = new PdfDictionary
            {
                { "S", new PdfName("URI") },
                { "URI", url }
            };
        }
    }
}
