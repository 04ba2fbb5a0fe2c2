/*
 * Gathers the metrics of one laid-out line of a paragraph. While the line is built, callers pass
 * each box's baseline offset and descent to the Update methods, which keep the largest, and a
 * second pair keeps only the values that affect line spacing. The baseline offset and height are
 * then worked out on each read from the paragraph's LineSpacingType and LineSpacing. The line
 * bottom is computed once and cached.
 */
using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    public class ParagraphLineInfo
    {
        private float lineSpacingDescent;
        private float lineSpacingBaselineOffset;
        private float baselineOffset;
        /// <summary>
        /// Lazy cache for GetLineBottom. Updates made after the first call do not change it, and
        /// CopyPropertiesFrom does not copy it.
        /// </summary>
        private double? lineBottom;

        public Paragraph Paragraph
        {
            get;
            private set;
        }

        public int IndexInParagraph { get; internal set; }

        public bool HasOverflowCharacter { get; internal set; }

        public float BaselineOffset
        {
            get
            {
                return this.CalculateBaselineOffset();
            }
        }

        private float Descent
        {
            get;
            set;
        }

        public float Height
        {
            get
            {
                return (float)this.CalculateLineHeight();
            }
        }

        public float Width { get; internal set; }

        public int WordCount { get; internal set; }

        public int LastWordIndex { get; internal set; }

        public float FloatingBoxSpacingBefore { get; internal set; }

        public bool IsLineSplitByFloatingBox { get; internal set; }

        public InlineLayoutBox FirstInlineBox { get; set; }

        public float TralingExtraSpaceWidth { get; internal set; }

        public ParagraphLineInfo(Paragraph paragraph)
        {
            this.Paragraph = paragraph;
            // -1 means no word has been recorded on the line yet.
            this.LastWordIndex = -1;
        }

        public ParagraphLineInfo(ParagraphLineInfo paragraphLineInfo): this(paragraphLineInfo.Paragraph)
        {
            this.CopyPropertiesFrom(paragraphLineInfo);
        }

        /// <summary>
        /// Keeps the largest descent seen; values that affect line spacing also raise the spacing
        /// descent used by the Auto height formula.
        /// </summary>
        public void UpdateDescent(float value, bool affectsLineSpacing)
        {
            this.Descent = Math.Max(this.Descent, value);
            if (affectsLineSpacing)
            {
                this.lineSpacingDescent = Math.Max(this.lineSpacingDescent, value);
            }
        }

        public void UpdateBaselineOffset(float value, bool affectsLineSpacing)
        {
            this.baselineOffset = Math.Max(this.baselineOffset, value);
            if (affectsLineSpacing)
            {
                this.lineSpacingBaselineOffset = Math.Max(this.lineSpacingBaselineOffset, value);
            }
        }

        private float CalculateBaselineOffset()
        {
            // Exact: LineSpacing 18 with descent 4 gives 14. AtLeast: offset 12 and descent 4 sum
            // to 16, under LineSpacing 20, so the offset grows to 20-4 = 16. Auto and other types
            // return the stored maximum.
            switch (this.Paragraph.LineSpacingType)
            {
                case LineSpacingType.Exact:
                    return (float)(this.Paragraph.LineSpacing - this.Descent);
                case LineSpacingType.AtLeast:
                    if (this.baselineOffset + this.Descent < this.Paragraph.LineSpacing)
                    {//If the line height is less than the defined line spacing, increase the baseline offset
                        return (float)(this.Paragraph.LineSpacing - this.Descent);
                    }
                    return this.baselineOffset;
            }
            return this.baselineOffset;
        }

        private double CalculateLineHeight()
        {
            double lineHeightWithoutSpacing = this.baselineOffset + this.Descent;
            // An empty line (offset and descent both 0) has height 0 even under Exact or AtLeast
            // spacing.
            if (lineHeightWithoutSpacing == 0)
            {
                return 0;
            }

            switch (this.Paragraph.LineSpacingType)
            {
                case LineSpacingType.Auto:
                    // Auto treats LineSpacing as a multiplier on the spacing metrics. With offset
                    // 12, descent 4, both affecting spacing, and LineSpacing 1.5, the height is 16
                    // + 16*0.5 = 24.
                    return lineHeightWithoutSpacing + (this.lineSpacingDescent + this.lineSpacingBaselineOffset) * (this.Paragraph.LineSpacing - 1);
                case LineSpacingType.AtLeast:
                    return Math.Max(lineHeightWithoutSpacing, this.Paragraph.LineSpacing);
                case LineSpacingType.Exact:
                    return this.Paragraph.LineSpacing;
            }
            return lineHeightWithoutSpacing;
        }

        internal double GetLineBottom()
        {
            if (!this.lineBottom.HasValue)
            {
                // Needs FirstInlineBox to be set; the first result is kept for every later call.
                this.lineBottom = DocumentPositionLocationHelper.GetLineY(this.FirstInlineBox) + this.CalculateLineHeight();
            }
            return this.lineBottom.Value;
        }

        /// <summary>
        /// Copies every metric, including the private maximums, so the copy reports the same
        /// baseline and height; the cached line bottom is not copied, so the copy works out its
        /// own.
        /// </summary>
        internal void CopyPropertiesFrom(ParagraphLineInfo paragraphLineInfo)
        {
            this.lineSpacingDescent = paragraphLineInfo.lineSpacingDescent;
            this.lineSpacingBaselineOffset = paragraphLineInfo.lineSpacingBaselineOffset;
            this.baselineOffset = paragraphLineInfo.baselineOffset;
            this.Paragraph = paragraphLineInfo.Paragraph;
            this.IndexInParagraph = paragraphLineInfo.IndexInParagraph;
            this.HasOverflowCharacter = paragraphLineInfo.HasOverflowCharacter;
            this.Descent = paragraphLineInfo.Descent;
            this.Width = paragraphLineInfo.Width;
            this.WordCount = paragraphLineInfo.WordCount;
            this.LastWordIndex = paragraphLineInfo.LastWordIndex;
            this.FloatingBoxSpacingBefore = paragraphLineInfo.FloatingBoxSpacingBefore;
            this.IsLineSplitByFloatingBox = paragraphLineInfo.IsLineSplitByFloatingBox;
            this.FirstInlineBox = paragraphLineInfo.FirstInlineBox;
            this.TralingExtraSpaceWidth = paragraphLineInfo.TralingExtraSpaceWidth;
        }
    }
}
