/*
 * Inclusive integer range that tests whether a value lies between its two bounds.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts
{
    internal class Range
    {
        public Range()
        {
            this.RangeStart = this.RangeEnd = 0;
        }

        public Range(int start, int end)
        {
            this.RangeStart = start;
            this.RangeEnd = end;
        }

        public int RangeStart { get; private set; }

        public int RangeEnd { get; private set; }

        public bool IsInRange(int value)
        {
            // Both ends are inclusive: Range(32, 126) contains 32 and 126, and the default range
            // contains only 0.
            return value >= this.RangeStart && value <= this.RangeEnd;
        }
    }
}
