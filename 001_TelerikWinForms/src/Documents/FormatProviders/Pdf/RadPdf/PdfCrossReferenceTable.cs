/*
 * Builds the cross-reference table that lists where each object begins in the output. AddEntry
 * records the writer's current position, so each call belongs just before its object is written,
 * in object-number order. WriteTo emits the table and keeps its starting position in StreamOffset.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfCrossReferenceTable : PdfItem
    {
        readonly PdfWriter owner;
        readonly List<long> entries;

        public PdfCrossReferenceTable(PdfWriter owner)
        {
            this.owner = owner;
            this.entries = new List<long>();
        }

        public long StreamOffset { get; private set; }

        public int Count
        {
            get
            {
                // Plus one for object 0, the free-list head written first.
                return this.entries.Count + 1;
            }
        }

        public void AddEntry()
        {
            this.entries.Add(this.owner.Position);
        }

        public override void WriteTo(PdfWriter writer)
        {
            this.StreamOffset = writer.Position;

            writer.WriteRawLine("xref");
            writer.WriteRawLine("0 " + this.Count);
            writer.WriteRawLine("0000000000 65535 f");

            foreach(long entry in this.entries)
            {
                // Example: an offset of 1234 is written as "0000001234 00000 n".
                writer.WriteRawLine(entry.ToString("0000000000") + " 00000 n");
            }
        }

        public long LastEntry
        {
            get
            {
                // Offset of the most recently added entry; throws when none were added.
                return this.entries[this.entries.Count - 1];
            }
        }
    }
}
