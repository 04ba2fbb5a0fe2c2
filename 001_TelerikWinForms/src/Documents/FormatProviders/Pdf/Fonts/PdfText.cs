/*
 * Holds a text string, its location and the font key (family, style and weight) used to draw it.
 */
using Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts
{
    internal class PdfText
    {
        public PdfText(string fontFamily, Telerik.WinControls.RichTextEditor.UI.FontWeight weight, Telerik.WinControls.RichTextEditor.UI.FontStyle style, string text, Telerik.WinControls.RichTextEditor.UI.Point location)
        {
            // PdfFontKey takes style before weight, the reverse of this constructor's parameter
            // order.
            this.Key = new PdfFontKey(fontFamily, style, weight);
            this.Text = text;
            this.Location = location;
        }
        /// <summary>
        /// Unpacks the key and rebuilds an equal key through the main constructor.
        /// </summary>
        public PdfText(PdfFontKey key, string text, Telerik.WinControls.RichTextEditor.UI.Point location):this(key.FontFamily, key.FontWeight, key.FontStyle, text, location)
        {
        }

        public PdfFontKey Key { get; private set; }

        public string Text { get; private set; }

        public Telerik.WinControls.RichTextEditor.UI.Point Location { get; private set; }
    }
}
