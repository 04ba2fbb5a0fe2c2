/*
 * Writes the ToUnicode CMap stream for a Type0 font, mapping each used glyph id back to its
 * Unicode value so text can be extracted from the PDF. It reads the font's UsedCharacters table at
 * write time, so it must be written after all text has marked its characters.
 */
using System.Globalization;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfToUnicodeMap : PdfStream
    {
        public PdfType0Font Font
        {
            get;
            private set;
        }

        public PdfToUnicodeMap(PdfType0Font font)
        {
            this.Font = font;
        }

        protected override void WriteContents(PdfWriter writer)
        {
            writer.WriteRawLine("/CIDInit /ProcSet findresource begin");
            writer.WriteRawLine("12 dict begin");
            writer.WriteRawLine("begincmap");
            writer.WriteRawLine("/CIDSystemInfo << /Registry (Adobe)/Ordering (UCS)/Supplement 0>> def");
            writer.WriteRawLine("/CMapName /Adobe-Identity-UCS def /CMapType 2 def");
            writer.WriteRawLine("1 begincodespacerange");
            writer.WriteRawLine("<0000><FFFF>");
            writer.WriteRawLine("endcodespacerange");
            // The entry count must precede the entries, so a first pass over the same table counts
            // them.
            var count = 0;
            for (int i = 0; i < Font.UsedCharacters.Length; i++)
            {
                if (Font.UsedCharacters[i])
                    count++;
            }
            writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, "{0} beginbfrange", count));
            for (int i = 0; i < Font.UsedCharacters.Length; i++)
            {
                if (Font.UsedCharacters[i])
                {
                    ushort first;
                    Font.GlyphManager.TryGetGlyphId(new PdfFontKey(Font.FontFamily), i, out first);
                    // Each entry is a one-code range from glyph id to character; for example 'A'
                    // (0x41) with glyph id 36 writes <0024><0024><0041>.
                    writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, "<{0:X4}><{0:X4}><{1:X4}>", first, i));
                }
            }

            writer.WriteRawLine("endbfrange");
            writer.WriteRaw("endcmap CMapName currentdict /CMap defineresource pop end end");
        }
    }
}
