/*
 * Measures character widths and kerning corrections for one PDF font family and caches each width
 * per character. The constructor turns the family's bold and italic flags into font properties
 * once, and every measurement after that uses them. Widths are measured at font size 100 with a
 * shared text measurer, and both widths and kerning are multiplied by 10.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Core.TextMeasurer;
using Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts
{
    internal class FontMetrics
    {
        /// <summary>
        /// Scale factor for widths and kerning; with measurement at size 100, multiplying by 10
        /// gives the value at size 1000.
        /// </summary>
        private const int FontSizeCoefitient = 10;
        /// <summary>
        /// One measurer shared by every instance.
        /// </summary>
        private static readonly RadTextMeasurer textMeasurer = new RadTextMeasurer();

        private readonly FontProperties fontProperties;
        /// <summary>
        /// Cache of measured widths keyed by character; a character is measured only on its first
        /// request.
        /// </summary>
        private readonly Dictionary<char, double> widths;

        public FontMetrics(PdfFontFamily fontFamily)
        {
            this.widths = new Dictionary<char, double>();

            var fontStyle = fontFamily.IsItalic ? Telerik.WinControls.RichTextEditor.UI.FontStyles.Italic : Telerik.WinControls.RichTextEditor.UI.FontStyles.Normal;
            var fontWeight = fontFamily.IsBold ? Telerik.WinControls.RichTextEditor.UI.FontWeights.Bold : Telerik.WinControls.RichTextEditor.UI.FontWeights.Normal;
            var radFontFamily = new Telerik.WinControls.RichTextEditor.UI.FontFamily(fontFamily.Name);

            this.fontProperties = new FontProperties(radFontFamily, fontStyle, fontWeight);
        }

        internal int GetCharWidth(char character)
        {
            if (!widths.ContainsKey(character))
            {
                int width = MeasureChar(character);
                widths.Add(character, width);
            }

            // The cache holds whole numbers stored as doubles, so this cast loses nothing.
            return (int)widths[character];
        }

        internal double CalculateKerning(string pair)
        {
            var error = RadTextMeasurer.GetPairWidthKerningError(pair, fontProperties);

            // Negated and scaled by the same factor, so an error of 0.5 yields -5.
            return -FontSizeCoefitient * error;
        }

        private int MeasureChar(char character)
        {
            // Measured at size 100 without a substring position; a width of 55.57 becomes
            // (int)555.7 = 555, so fractions are truncated.
            var measurement = textMeasurer.MeasureText(new TextProperties(character.ToString(), 100d, Telerik.WinForms.Documents.Core.TextMeasurer.SubStringPosition.None), this.fontProperties);
            double measuredWidth = measurement.Size.Width;

            return (int)(measuredWidth * FontSizeCoefitient);
        }
    }
}
