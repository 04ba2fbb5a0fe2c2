/*
 * Describes a composite Type0 font with Identity-H encoding, so text is written as two-byte codes,
 * with one CIDFontType2 descendant and a ToUnicode map. Both helpers receive this instance and
 * read its family, glyph manager and UsedCharacters table, which the font pool fills as text is
 * drawn.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts;
using System;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfType0Font : PdfDictionaryObject
    {
        public bool[] UsedCharacters { get; private set; }

        public string FontName
        {
            get;
            private set;
        }

        public PdfFontFamily FontFamily
        {
            get;
            private set;
        }

        public PdfToUnicodeMap ToUnicodeMap
        {
            get;
            private set;
        }

        public PdfCidFontType2 CidFontType2
        {
            get;
            private set;
        }

        internal GlyphManager GlyphManager
        {
            get;
            private set;
        }

        public PdfType0Font(PdfFontFamily fontFamily, GlyphManager glyphManager)
        {
            this.FontFamily = fontFamily;
            this.GlyphManager = glyphManager;
            // One flag per 16-bit code unit, 65536 entries, so any char value indexes it directly.
            this.UsedCharacters = new bool[ushort.MaxValue + 1];
            this.FontName = fontFamily.FullName;
            this.CidFontType2 = new PdfCidFontType2(this);
            this.ToUnicodeMap = new PdfToUnicodeMap(this);
            this.Dictionary["Type"] = new PdfName("Font");
            this.Dictionary["Subtype"] = new PdfName("Type0");
            this.Dictionary["BaseFont"] = new PdfName(FontName);
            this.Dictionary["Encoding"] = new PdfName("Identity-H");
            this.Dictionary["DescendantFonts"] = new PdfReference[] { new PdfReference(CidFontType2) };
            this.Dictionary["ToUnicode"] = new PdfReference(ToUnicodeMap);
        }
    }
}
