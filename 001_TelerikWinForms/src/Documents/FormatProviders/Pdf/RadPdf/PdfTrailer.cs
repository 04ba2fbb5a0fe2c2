/*
 * Writes the trailer: the dictionary pointing at the catalog and document information, the object
 * count and file ID, then startxref and the cross-reference table's offset.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfTrailer : PdfDictionary
    {
        private PdfDocumentInformation documentInformation;
        private PdfCatalog catalog;
        private PdfCrossReferenceTable crossReferenceTable;

        public PdfTrailer(PdfDocumentInformation documentInformation, PdfCatalog catalog, PdfCrossReferenceTable crossReferenceTable)
        {
            this.documentInformation = documentInformation;
            this.catalog = catalog;
            this.crossReferenceTable = crossReferenceTable;
        }

        public override void WriteTo(PdfWriter writer)
        {
            // ID holds a pair of 16-byte strings.
            this["ID"] = new byte[][]
            {
                new byte[] { 0xDA, 0x05, 0x79, 0x39, 0x78, 0xC2, 0x54, 0xAB, 0xEA, 0x12, 0x93, 0xE2, 0x99, 0x3C, 0x60, 0x37 },
                new byte[] { 0xA0, 0x98, 0x00, 0xA8, 0x2D, 0x38, 0x7C, 0x3D, 0x02, 0x8D, 0xA2, 0x1E, 0x70, 0xA6, 0x0D, 0x6A }
            };
            this["Info"] = new PdfReference(documentInformation);
            this["Root"] = new PdfReference(catalog);
            // Size takes the table's Count, so all objects must be registered in the table before
            // the trailer is written.
            this["Size"] = crossReferenceTable.Count;

            writer.WriteRawLine("trailer");

            base.WriteTo(writer);

            writer.WriteRawLine("startxref");

            // The offset must already be recorded when this runs, so the cross-reference table is
            // written before the trailer.
            writer.WriteObject(crossReferenceTable.StreamOffset);
            writer.WriteRawLine();
        }
    }
}
