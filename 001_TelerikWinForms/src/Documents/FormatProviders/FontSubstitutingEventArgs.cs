/*
 * Event data for a font substitution: the original font name is fixed, while handlers may replace
 * SubstitutionFontFamily to choose the family used instead.
 */
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.FormatProviders
{
    public class FontSubstitutingEventArgs : System.EventArgs
    {
        public string OriginalFontName { get; private set; }

        public Telerik.WinControls.RichTextEditor.UI.FontFamily SubstitutionFontFamily { get; set; }

        public FontSubstitutingEventArgs(string originalFontName, Telerik.WinControls.RichTextEditor.UI.FontFamily substitutionFontFamily)
        {
            this.OriginalFontName = originalFontName;
            this.SubstitutionFontFamily = substitutionFontFamily;
        }
    }
}
