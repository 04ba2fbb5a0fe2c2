/*
 * Gives the PDF writer its font data for each font family. Widths and kerning are delegated to a
 * FontMetrics object, which is created the first time a family is used and reused on later calls.
 * Glyph ids come from GlyphMappings. Ascender and descender values are read from System.Drawing
 * font metrics and scaled to 1000 units per em.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts
{
    using Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf;

    public class GlyphManager
    {
        /// <summary>
        /// Metrics cache; reuse depends on PdfFontFamily equality, so families that compare equal
        /// share one FontMetrics.
        /// </summary>
        private readonly Dictionary<PdfFontFamily, FontMetrics> precomputedFontDetails;

        private readonly GlyphMappings mappings;

        public GlyphManager()
        {
            this.mappings = new GlyphMappings();
            this.precomputedFontDetails = new Dictionary<PdfFontFamily, FontMetrics>();
        }

        internal int GetCharWidth(char character, PdfFontFamily fontFamily)
        {
            // Must run first, because the indexer below throws KeyNotFoundException for a family
            // that is not yet cached.
            this.EnsureExisting(fontFamily);
            return this.precomputedFontDetails[fontFamily].GetCharWidth(character);
        }

        internal double GerKerningError(string pair, PdfFontFamily fontFamily)
        {
            this.EnsureExisting(fontFamily);
            return this.precomputedFontDetails[fontFamily].CalculateKerning(pair);
        }

        private void EnsureExisting(PdfFontFamily fontFamily)
        {
            if (!this.precomputedFontDetails.ContainsKey(fontFamily))
            {
                var fontMetrics = new FontMetrics(fontFamily);
                this.precomputedFontDetails.Add(fontFamily, fontMetrics);
            }
        }

        internal bool TryGetGlyphId(PdfFontKey key, int unicode, out ushort glyphId)
        {
            return this.mappings.TryGetGlyphId(key, unicode, out glyphId);
        }

        internal double GetAscender(PdfFontFamily fontFamily)
        {
            var font = new System.Drawing.FontFamily(fontFamily.Name);
            // Regular is zero, so the OR yields Regular, Bold, Italic or Bold and Italic according
            // to the two flags.
            var style = System.Drawing.FontStyle.Regular | (fontFamily.IsBold ? System.Drawing.FontStyle.Bold : System.Drawing.FontStyle.Regular) | (fontFamily.IsItalic ? System.Drawing.FontStyle.Italic : System.Drawing.FontStyle.Regular);

            int ascentInFunits = font.GetCellAscent(style);
            int unitsPerEm = font.GetEmHeight(style);

            // Converts font units to a 1000-unit em; for example, an ascent of 1854 in a 2048-unit
            // em gives 905.27.
            return ((double)ascentInFunits / (double)unitsPerEm) * 1000d;
        }

        internal double GetDescender(PdfFontFamily fontFamily)
        {
            var font = new System.Drawing.FontFamily(fontFamily.Name);
            var style = System.Drawing.FontStyle.Regular | (fontFamily.IsBold ? System.Drawing.FontStyle.Bold : System.Drawing.FontStyle.Regular) | (fontFamily.IsItalic ? System.Drawing.FontStyle.Italic : System.Drawing.FontStyle.Regular);

            // GetCellDescent reports the distance below the baseline as a positive number, so the
            // result is positive as well.
            int descentInFunits = font.GetCellDescent(style);
            int unitsPerEm = font.GetEmHeight(style);

            // Uses the same 1000-per-em scaling as the ascender; a descent of 434 in a 2048-unit
            // em gives 211.91.
            return ((double)descentInFunits / (double)unitsPerEm) * 1000d;
        }
    }
}
