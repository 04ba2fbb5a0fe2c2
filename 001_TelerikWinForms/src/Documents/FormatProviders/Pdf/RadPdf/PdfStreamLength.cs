/*
 * Indirect object holding a byte count, written as a plain invariant-culture number; Bytes must be
 * set before the object is written.
 */
using System.Globalization;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfStreamLength : PdfObject
    {
        public long Bytes
        {
            get;
            set;
        }

        public PdfStreamLength()
        {
        }

        protected override void WriteToCore(PdfWriter writer)
        {
            writer.WriteRawLine(Bytes.ToString(CultureInfo.InvariantCulture));
        }
    }
}
