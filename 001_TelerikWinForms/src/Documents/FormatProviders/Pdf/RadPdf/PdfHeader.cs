/*
 * Writes the file header: the version comment, then a comment line of characters above 127, which
 * marks the file as containing binary data.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    internal class PdfHeader : PdfItem
    {
        public override void WriteTo(PdfWriter writer)
        {
            writer.WriteComment("PDF-1.7");
            writer.WriteComment("úûüý");
        }
    }
}
