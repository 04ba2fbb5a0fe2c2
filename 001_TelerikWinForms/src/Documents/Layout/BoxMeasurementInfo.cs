using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// The measured size of a layout box's text and the offset of its baseline from the top, with and without
    /// the lowering of subscript text.
    /// </summary>
    public class BoxMeasurementInfo
    {
        public static BoxMeasurementInfo Empty
        {
            get { return new BoxMeasurementInfo(); }
        }

        public BoxMeasurementInfo()
        {
        }

        /// <summary>
        /// A copy of the measurement, to change without touching the original (e.g. a cached one).
        /// </summary>
        public BoxMeasurementInfo(BoxMeasurementInfo other)
        {
            this.Size = other.Size;
            this.BaselineOffset = other.BaselineOffset;
            this.BaselineOffsetWithoutSubscript = other.BaselineOffsetWithoutSubscript;
        }

        public SizeF Size { get; set; }

        public float BaselineOffset { get; set; }

        public float BaselineOffsetWithoutSubscript { get; set; }
    }
}
