/*
 * Holds the family, style and weight used to measure text as one object; all three are set in the
 * constructor and only readable afterwards.
 */
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Core.TextMeasurer
{
    /// <summary>
    /// The font text is measured in: family, style and weight.
    /// </summary>
    public class FontProperties
    {
        public FontProperties(FontFamily fontFamily, FontStyle fontStyle, FontWeight fontWeight)
        {
            this.FontFamily = fontFamily;
            this.FontStyle = fontStyle;
            this.FontWeight = fontWeight;
        }

        public FontFamily FontFamily { get; private set; }

        public FontStyle FontStyle { get; private set; }

        public FontWeight FontWeight { get; private set; }
    }
}
