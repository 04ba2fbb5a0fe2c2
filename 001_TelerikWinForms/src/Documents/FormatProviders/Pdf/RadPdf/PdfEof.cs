/*
 * Ends the output by passing "%EOF" to the writer's WriteComment.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfEof : PdfItem
    {
        public override void WriteTo(PdfWriter writer)
        {
            writer.WriteComment("%EOF");
        }
    }
}
