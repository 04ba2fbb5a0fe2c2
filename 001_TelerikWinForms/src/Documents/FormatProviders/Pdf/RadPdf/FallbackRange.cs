using System.Collections.Generic;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    /// <summary>
    /// A range of characters the PDF exporter draws with a fallback font when the text's own font
    /// has no glyph for them (the font commonly installed with Windows that covers the range).
    /// </summary>
    internal class FallbackRange
    {
        private static readonly List<FallbackRange> Ranges = new List<FallbackRange>
        {
            new FallbackRange('\u0590', '\u05FF', "Arial"),            // Hebrew
            new FallbackRange('\u0600', '\u06FF', "Arial"),            // Arabic
            new FallbackRange('\u0750', '\u077F', "Arial"),            // Arabic supplement
            new FallbackRange('\u0900', '\u097F', "Mangal"),           // Devanagari
            new FallbackRange('\u0E00', '\u0E7F', "Tahoma"),           // Thai
            new FallbackRange('\u10A0', '\u10FF', "Sylfaen"),          // Georgian
            new FallbackRange('\u0530', '\u058F', "Sylfaen"),          // Armenian
            new FallbackRange('\u2000', '\u2BFF', "Segoe UI Symbol"),  // punctuation, arrows, symbols
            new FallbackRange('\u3040', '\u30FF', "MS Gothic"),        // Hiragana, Katakana
            new FallbackRange('\u3000', '\u303F', "MS Gothic"),        // CJK punctuation
            new FallbackRange('\u4E00', '\u9FFF', "SimSun"),           // CJK ideographs
            new FallbackRange('\u3400', '\u4DBF', "SimSun"),           // CJK extension A
            new FallbackRange('\uAC00', '\uD7AF', "Malgun Gothic"),    // Hangul syllables
            new FallbackRange('\u1100', '\u11FF', "Malgun Gothic"),    // Hangul jamo
            new FallbackRange('\uFB50', '\uFDFF', "Arial"),            // Arabic presentation forms A
            new FallbackRange('\uFE70', '\uFEFF', "Arial"),            // Arabic presentation forms B
            new FallbackRange('\uFF00', '\uFFEF', "MS Gothic"),        // half- and full-width forms
        };

        private static readonly FallbackRange defaultRange = new FallbackRange('\u0000', '\uFFFF', "Arial Unicode MS");

        private readonly char first;
        private readonly char last;
        private readonly string fontFamily;

        public FallbackRange(char first, char last, string fontFamily)
        {
            this.first = first;
            this.last = last;
            this.fontFamily = fontFamily;
        }

        /// <summary>The range for characters no other range covers.</summary>
        public static FallbackRange DefaultRange
        {
            get { return defaultRange; }
        }

        /// <summary>The range the character falls in, or null.</summary>
        public static FallbackRange GetFallbackRange(char ch)
        {
            foreach (FallbackRange range in Ranges)
            {
                if (range.Contains(ch))
                {
                    return range;
                }
            }

            return null;
        }

        public bool Contains(char ch)
        {
            return ch >= this.first && ch <= this.last;
        }

        public string GetFallbackFontFamily(char ch)
        {
            return this.fontFamily;
        }
    }
}
