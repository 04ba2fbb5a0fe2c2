/*
 * Formats a color as a PDF color operator, scaling each 0–255 channel to 0–1 with at most four
 * decimals; for example R=255, G=128, B=0 gives "1 0.502 0 rg".
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using System.Globalization;


namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    public class PdfFormatHelper
    {
        public static string FormatColorHighlight(Telerik.WinControls.RichTextEditor.UI.Color color)
        {
            return String.Format(CultureInfo.InvariantCulture, "{0:0.####} {1:0.####} {2:0.####} rg", color.R / 255.0, color.G / 255.0, color.B / 255.0);
        }

        public static string FormatColorNonHighlight(Telerik.WinControls.RichTextEditor.UI.Color color)
        {
            // Uppercase RG sets the stroking color, where the lowercase rg above sets the fill
            // color.
            return String.Format(CultureInfo.InvariantCulture, "{0:0.####} {1:0.####} {2:0.####} RG", color.R / 255.0, color.G / 255.0, color.B / 255.0);
        }
    }
}
