/*
 * Caches one PDF Type0 font per font key and records which characters each cached font has been
 * asked to draw. GetFont creates a font the first time a key is requested, then marks every
 * character of the text in that font's UsedCharacters table, so later output can describe only
 * those characters. IsCharacterInFont and FindFallback help pick a font for a character before
 * text is handed to GetFont.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    internal class PdfFontPool
    {
        readonly GlyphManager glyphManager;
        /// <summary>
        /// Keyed by PdfFontKey, so repeated requests with an equal key share one font object and
        /// one used-character table.
        /// </summary>
        readonly Dictionary<PdfFontKey, PdfType0Font> fonts = new Dictionary<PdfFontKey, PdfType0Font>();

        public PdfFontPool(GlyphManager glyphManager)
        {
            this.glyphManager = glyphManager;
        }

        public bool IsCharacterInFont(PdfFontKey key, int unicode)
        {
            // A key without a family can hold no glyphs, so the glyph lookup is skipped and the
            // character counts as missing.
            if (key.FontFamily == null)
                return false;
            ushort glyphId;
            return glyphManager.TryGetGlyphId(key, unicode, out glyphId);
        }

        public string FindFallback(char ch)
        {
            FallbackRange range = FallbackRange.GetFallbackRange(ch);
            if (range == null)
                return FallbackRange.DefaultRange.GetFallbackFontFamily(ch);
            return range.GetFallbackFontFamily(ch);
        }

        internal PdfType0Font GetFont(PdfText text)
        {
            if (!fonts.ContainsKey(text.Key))
                AddFont(text.Key);
            if (text.Text != null)
            {
                var used = fonts[text.Key].UsedCharacters;
                var span = text.Text;
                for (int i = 0; i < span.Length; i++)
                {
                    var ch = span[i];
                    // UsedCharacters has 65536 entries, so any char value indexes it directly;
                    // marking the same character twice is harmless.
                    used[ch] = true;
                }
            }
            return fonts[text.Key];
        }
        void AddFont(PdfFontKey key)
        {
            // Only Bold counts as bold and only Italic as italic; any other weight or style is
            // treated as regular.
            PdfFontFamily fontFamily = new PdfFontFamily(key.FontFamily, key.FontWeight == FontWeights.Bold, key.FontStyle == FontStyles.Italic);
            fonts.Add(key, new PdfType0Font(fontFamily, glyphManager));
        }
    }
}
