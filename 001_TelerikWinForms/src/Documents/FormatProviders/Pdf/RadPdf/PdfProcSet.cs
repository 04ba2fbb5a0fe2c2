/*
 * Writes the procedure set array that page resources point to, naming PDF, Text and three image
 * procedure sets, followed by a line break.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfProcSet : PdfObject
    {
        public PdfName[] ProcSet
        {
            get;
            private set;
        }

        public PdfProcSet()
        {
            this.ProcSet = new PdfName[]
            {
                new PdfName("PDF"),
                new PdfName("Text"),
                new PdfName("ImageB"),
                new PdfName("ImageC"),
                new PdfName("ImageI")
            };
        }

        protected override void WriteToCore(PdfWriter writer)
        {
            writer.WriteObject(this.ProcSet);
            writer.WriteRawLine();
        }
    }
}
