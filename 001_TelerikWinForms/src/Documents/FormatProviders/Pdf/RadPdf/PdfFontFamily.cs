/*
 * Holds a font family name with its bold and italic flags and the names derived from them.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfFontFamily
    {
        public PdfFontFamily(string fontFamily, bool isBold, bool isItalic)
        {
            this.Name = fontFamily;
            // Example: bold and italic give "BoldItalic", and for family Arial FullName becomes
            // "Arial,BoldItalic"; with neither flag FullName is just the family name.
            this.FontModifiers = (isBold ? "Bold" : "") + (isItalic ? "Italic" : "");
            this.FullName = fontFamily + (isBold || isItalic ? "," + this.FontModifiers : "");
            this.IsBold = isBold;
            this.IsItalic = isItalic;
        }

        public string Name { get; private set; }
        public string FontModifiers { get; private set; }
        public string FullName { get; private set; }
        public bool IsBold { get; private set; }
        public bool IsItalic { get; private set; }
    }
}
