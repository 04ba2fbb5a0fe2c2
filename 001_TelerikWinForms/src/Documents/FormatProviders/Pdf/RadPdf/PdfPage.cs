/*
 * Represents one page dictionary whose parent, media box, content stream, resources and
 * annotations are copied into the dictionary only when the page is written.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfPage : PdfDictionaryObject
    {
        public PdfAnnotation[] Annotations
        {
            get;
            set;
        }

        public PdfContents Content
        {
            get;
            set;
        }

        public PdfPageResources Resources
        {
            get;
            set;
        }

        public PdfPages Pages
        {
            get;
            set;
        }

        public PdfPage()
        {
            this.Dictionary["Type"] = new PdfName("Page");
            // Declares a transparency group in DeviceRGB, neither isolated nor knockout, for
            // blending the page's contents.
            this.Dictionary["Group"] = new PdfDictionary
            {
                { "CS", new PdfName("DeviceRGB") },
                { "I", false },
                { "K", false },
                { "S", new PdfName("Transparency") }
            };
        }

        public override void WriteTo(PdfWriter writer)
        {
            // Pages and Content must be set before writing, since PdfReference throws on a null
            // target.
            this.Dictionary["Parent"] = new PdfReference(this.Pages);
            // Page size is converted from DIPs to points, and the box starts at the origin.
            this.Dictionary["MediaBox"] = new double[] { 0, 0, Unit.DipToPoint(this.Content.PageSize.Width), Unit.DipToPoint(this.Content.PageSize.Height) };
            this.Dictionary["Contents"] = new PdfReference(this.Content);
            this.Dictionary["Resources"] = Resources;
            this.Dictionary["Annots"] = this.Annotations;
            base.WriteTo(writer);
        }
    }
}
