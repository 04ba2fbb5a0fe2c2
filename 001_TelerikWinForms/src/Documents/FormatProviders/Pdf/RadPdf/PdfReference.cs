/*
 * Writes an indirect reference to another PDF object as its id, generation 0 and R; the target
 * cannot be null.
 */
using System;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfReference : PdfItem
    {
        public PdfObject Target { get; private set; }

        public PdfReference(PdfObject target)
        {
            if (target == null)
                throw new ArgumentNullException("Argument target cannot be null.");
            this.Target = target;
        }

        public override void WriteTo(PdfWriter writer)
        {
            // The id is obtained from the target through the writer at write time.
            writer.WriteRaw(Target.GetId(writer) + " 0 R");
        }
    }
}
