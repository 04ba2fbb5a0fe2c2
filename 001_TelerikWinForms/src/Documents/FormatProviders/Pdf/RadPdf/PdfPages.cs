/*
 * Builds the page tree root; Count and Kids are placeholders until writing, when they are rebuilt
 * from the current Pages list so pages added later are included.
 */
using System.Collections.Generic;
using System.Linq;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfPages : PdfDictionaryObject
    {
        public List<PdfPage> Pages
        {
            get;
            private set;
        }

        public PdfPages()
        {
            this.Dictionary["Type"] = new PdfName("Pages");
            this.Dictionary["Kids"] = new object[0];
            this.Dictionary["Count"] = 0;
            this.Pages = new List<PdfPage>();
        }

        protected override void WriteToCore(PdfWriter writer)
        {
            this.Dictionary["Count"] = this.Pages.Count;
            // Each page appears as an indirect reference, in list order.
            this.Dictionary["Kids"] = this.Pages.Select(p => new PdfReference(p)).ToArray();
            base.WriteToCore(writer);
        }
    }
}
