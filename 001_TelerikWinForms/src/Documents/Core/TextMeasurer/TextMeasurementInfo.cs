/*
 * Holds the result of measuring text: its size and the offset of its baseline.
 */
using Telerik.WinControls.RichTextEditor.UI;
using SysDraw = System.Drawing;
namespace Telerik.WinForms.Documents.Core.TextMeasurer
{
    public class TextMeasurementInfo
    {
        /// <summary>
        /// Builds a new instance on every read, so callers can change it.
        /// </summary>
        public static TextMeasurementInfo Empty
        {
            get
            {
                return new TextMeasurementInfo();
            }
        }
        public Size Size { get; set; }
        public double BaselineOffset { get; set; }
    }
}
