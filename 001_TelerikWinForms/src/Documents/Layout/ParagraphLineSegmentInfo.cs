using System;
using System.Linq;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// Measuring state of one line segment: its start position, width, trailing gap and word,
    /// character and annotation counts.
    /// </summary>
    public class ParagraphLineSegmentInfo
    {
        /// <summary>
        /// Kept unchanged from construction so IsStartSegment can compare StartX against it after
        /// StartX is moved.
        /// </summary>
        readonly float segmentRtlStartX;
        
        public ParagraphLineSegmentInfo(Paragraph paragraph, float segmentStartX)
        {
            // -1 marks that no gap has been set yet; TotalWidth then returns Width - 1.
            this.Gap = -1;
            this.Paragraph = paragraph;
            this.segmentRtlStartX = segmentStartX;
            this.StartX = segmentStartX;
        }

        /// <summary>
        /// Copy constructor used for measuring snapshots; the original start position is passed
        /// through so IsStartSegment gives the same result on the copy.
        /// </summary>
        internal ParagraphLineSegmentInfo(ParagraphLineSegmentInfo paragraphLineSegmentInfo) : this(paragraphLineSegmentInfo.Paragraph, paragraphLineSegmentInfo.segmentRtlStartX)
        {           
            this.CopyPropertiesFrom(paragraphLineSegmentInfo);
        }

        public Paragraph Paragraph { get; private set; }

        /// <summary>
        /// Gets the StartX where the content of the segment without the leading whitespaces starts.
        /// </summary>
        public float StartX { get; internal set; }

        /// <summary>
        /// Gets the amount of space the content of the paragraph needs to be moved to the left in order to remove leading whitespaces.
        /// </summary>
        public float ArrangeDelta { get; internal set; }

        /// <summary>
        /// Gets the final X position where the layout boxes should be positioned. The space taken by leading whitespaces is removed.
        /// </summary>
        public float ArrangeStartX
        {
            get
            {
                // For example, StartX 40 with ArrangeDelta 10 gives ArrangeStartX 30.
                return this.StartX - this.ArrangeDelta;
            }
        }

        /// <summary>
        /// Gets the width of a segment without the Gap at the end of it if there is any.
        /// </summary>
        public float Width { get; internal set; }

        public int WordCount { get; internal set; }

        public int CharactersCount { get; internal set; }

        public int LastWordIndex { get; internal set; }

        /// <summary>
        /// Index of the last word in the current segment.
        /// </summary>
        public int LastWordIndexInSegment { get; internal set; }

        /// <summary>
        /// Gets the gap at the end of segment (if there is any)
        /// </summary>
        public float Gap { get; internal set; }

        public int AnnotationsCount { get; internal set; }

        public int AnnotationsCountNotAdded { get; internal set; }

        public int SingleSymbolGapsCount { get; set; }

        /// <summary>
        /// Gets a value indicating whether this segment is at the start of a line, e.g. it start at the very left.
        /// </summary>
        /// <remarks>
        /// The value could be false only for RTL locales where segments start from the right.
        /// </remarks>
        public bool IsStartSegment
        {
            get
            {
                // Exact float comparison; any change to StartX, even a tiny one, makes this false.
                return this.StartX == this.segmentRtlStartX;
            }
        }

        /// <summary>
        /// Gets the WIDTH of a segment INCLUDING the <see cref="Gap"/>.
        /// </summary>
        public float TotalWidth
        {
            get
            {
                return this.Width + this.Gap;
            }
        }

        /// <summary>
        /// Does not copy segmentRtlStartX, which is readonly, so IsStartSegment on the target keeps
        /// comparing against its own original start.
        /// </summary>
        internal void CopyPropertiesFrom(ParagraphLineSegmentInfo paragraphLineSegmentInfo)
        {
            this.Paragraph = paragraphLineSegmentInfo.Paragraph;
            this.StartX = paragraphLineSegmentInfo.StartX;
            this.ArrangeDelta = paragraphLineSegmentInfo.ArrangeDelta;
            this.Width = paragraphLineSegmentInfo.Width;
            this.WordCount = paragraphLineSegmentInfo.WordCount;
            this.CharactersCount = paragraphLineSegmentInfo.CharactersCount;
            this.LastWordIndex = paragraphLineSegmentInfo.LastWordIndex;
            this.LastWordIndexInSegment = paragraphLineSegmentInfo.LastWordIndexInSegment;
            this.Gap = paragraphLineSegmentInfo.Gap;
            this.SingleSymbolGapsCount = paragraphLineSegmentInfo.SingleSymbolGapsCount;
            this.AnnotationsCount = paragraphLineSegmentInfo.AnnotationsCount;
            this.AnnotationsCountNotAdded = paragraphLineSegmentInfo.AnnotationsCountNotAdded;
        }
    }
}
