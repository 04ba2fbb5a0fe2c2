/*
 * Identifies a font by family name, style and weight with value equality. A key built fresh for
 * each lookup, as BuildDrawingString does, therefore matches one stored earlier for the same font.
 * The constructors take these three values from a text item, a span, an embedded font family or a
 * bare name.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfFontKey
    {
        public PdfFontKey(PdfText text) : this(text.Key.FontFamily, text.Key.FontStyle, text.Key.FontWeight)
        {
        }

        public PdfFontKey(Span span) : this(span.FontFamily.Source, span.FontStyle, span.FontWeight)
        {
        }

        /// <summary>
        /// Builds a key with normal style and weight, so a lookup made with it never matches bold
        /// or italic entries.
        /// </summary>
        /// <summary>The key of an embedded font family: its name with its bold and italic flags.</summary>
        public PdfFontKey(PdfFontFamily fontFamily)
            : this(fontFamily.Name, fontFamily.IsItalic ? FontStyles.Italic : FontStyles.Normal, fontFamily.IsBold ? FontWeights.Bold : FontWeights.Normal)
        {
        }

        /// <summary>
        /// Uses normal style and weight, so it never equals a bold or italic key of the same
        /// family.
        /// </summary>
        public PdfFontKey(string fontFamily) : this(fontFamily, FontStyles.Normal, FontWeights.Normal)
        {
        }

        public PdfFontKey(string fontFamily, FontStyle style, FontWeight weight)
        {
            this.FontFamily = fontFamily;
            this.FontWeight = weight;
            this.FontStyle = style;
        }

        public string FontFamily { get; set; }
        public FontWeight FontWeight { get; set; }
        public FontStyle FontStyle { get; set; }

        public bool Equals(PdfFontKey k)
        {
            // Family names compare ordinally and case-sensitively; two keys are equal only when
            // all three values match.
            return this.FontFamily == k.FontFamily
                && this.FontWeight == k.FontWeight
                && this.FontStyle == k.FontStyle;
        }

        public override int GetHashCode()
        {
            // Hashes the same three values Equals compares, so equal keys give equal hash codes.
            return TelerikHelper.GetCombinedHashCode(this.FontFamily, this.FontWeight, this.FontStyle);
        }

        public override bool Equals(object obj)
        {
            if(obj is PdfFontKey)
                return this.Equals((PdfFontKey)obj);
            return false;
        }
    }
}
