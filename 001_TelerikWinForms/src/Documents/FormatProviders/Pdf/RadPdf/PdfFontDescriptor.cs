/*
 * Builds the font descriptor dictionary for a CID font and defines the metric records it reads
 * from. Bounding box, italic angle, cap height and stem width come from a FontData record, chosen
 * by the family's bold and italic flags from the pool's descriptor for the family name. Ascent and
 * Descent come from the font's glyph manager instead. FontDescriptor.Deserialize reads one
 * family's records as consecutive text lines.
 */
using System.Linq;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfFontDescriptor : PdfDictionaryObject
    {
        public PdfFontDescriptor(PdfCidFontType2 type2Font)
        {
            this.CIDFont = type2Font;

            this.Dictionary["Type"] = new PdfName("FontDescriptor");

            this.Dictionary["FontName"] = new PdfName(type2Font.Type0Font.FontName);

            // 4 sets only bit 3, which PDF defines as the Symbolic flag.
            this.Dictionary["Flags"] = 4;

            // An unknown family name falls back to the pool's default entry, so these metrics can
            // belong to a different family than FontName.
            FontDescriptor fontDescriptor = PdfFontDescriptorPool.GetFontDescriptor(this.CIDFont.FontFamily.Name);

            FontData fontData = fontDescriptor[this.CIDFont.FontFamily.IsBold, this.CIDFont.FontFamily.IsItalic];

            this.Dictionary["FontBBox"] = fontData.FontBBox;

            this.Dictionary["ItalicAngle"] = fontData.ItalicAngle;

            this.Dictionary["Ascent"] = this.CIDFont.Type0Font.GlyphManager.GetAscender(this.CIDFont.FontFamily);
            this.Dictionary["Descent"] = this.CIDFont.Type0Font.GlyphManager.GetDescender(this.CIDFont.FontFamily);

            this.Dictionary["CapHeight"] = fontData.CapHeight;
            this.Dictionary["StemV"] = fontData.StemV;
        }

        public PdfCidFontType2 CIDFont { get; private set; }
    }

    class FontData
    {
        public int[] FontBBox { get; private set; }
        public double ItalicAngle { get; private set; }
        public int Ascent { get; private set; }
        public int CapHeight { get; private set; }
        public int Descent { get; private set; }
        public int StemV { get; private set; }
        public int Leading { get; private set; }
        public int CellAscent { get { return this.Ascent; } }
        /// <summary>
        /// Example: Ascent 900, Descent -200 and Leading 50 give 1150.
        /// </summary>
        public int CellSpace { get { return this.Ascent - this.Descent + this.Leading; } }

        /// <summary>
        /// Parses ten semicolon-separated fields: four bounding box integers, then the italic
        /// angle, ascent, cap height, descent, stem width and leading. Only the angle is parsed
        /// with the invariant culture; extra fields are ignored, and fewer than ten throw.
        /// </summary>
        public FontData(string s)
        {
            string[] parts = s.Split(';');
            this.FontBBox = parts.Take(4).Select(j => int.Parse(j)).ToArray();
            this.ItalicAngle = double.Parse(parts[4], System.Globalization.CultureInfo.InvariantCulture);
            this.Ascent = int.Parse(parts[5]);
            this.CapHeight = int.Parse(parts[6]);
            this.Descent = int.Parse(parts[7]);
            this.StemV = int.Parse(parts[8]);
            this.Leading = int.Parse(parts[9]);
        }
    }

    class FontDescriptor
    {
        public string Name;
        public FontData[] FontData;

        public int[] CharMapping { get; private set;}

        public FontDescriptor()
        {
        }

        public FontData this[bool isBold, bool isItalic]
        {
            get
            {
                // Bold sets bit 0 and italic bit 1, so index 0 is regular, 1 bold, 2 italic and 3
                // bold italic, and the records must be stored in that order.
                return this.FontData[(isBold ? 1 : 0) | (isItalic ? 2 : 0)];
            }
        }

        public int this[char c]
        {
            get
            {
                // A character code past the end of the mapping throws.
                return this.CharMapping[(int)c];
            }
        }

        /// <summary>
        /// Reads exactly six lines: the family name, four FontData records in index order, then a
        /// semicolon-separated character mapping.
        /// </summary>
        public static FontDescriptor Deserialize(System.IO.StreamReader reader)
        {
            FontDescriptor fd = new FontDescriptor();
            fd.Name = reader.ReadLine();
            fd.FontData = new FontData[4];
            for (int i = 0; i < 4; i++)
            {
                fd.FontData[i] = new FontData(reader.ReadLine());
            }
            fd.CharMapping = reader.ReadLine().Split(';').Select(j => int.Parse(j)).ToArray();
            return fd;
        }
    }
}
