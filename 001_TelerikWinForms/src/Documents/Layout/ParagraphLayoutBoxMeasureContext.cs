/*
 * Carries the running state used while measuring one paragraph box into lines, and lets that state
 * be saved and rolled back for two separate line-break rules. A snapshot is a new context that
 * holds every property, the box's CurrentY and LineCount, and separate line and segment info
 * objects built from the current ones. Restoring writes those values back into the box and into
 * the info objects that were current at save time, so measuring resumes from the saved point.
 */
namespace Telerik.WinForms.Documents.Layout
{
    internal class ParagraphLayoutBoxMeasureContext
    {
        /// <summary>
        /// These hold the latest snapshot for each rule. Each snapshot also stores both fields as
        /// they were when it was taken, so a restore steps both fields back to those earlier
        /// values.
        /// </summary>
        ParagraphLayoutBoxMeasureContext previousStateForNoLineBreaksAfterRule;
        ParagraphLayoutBoxMeasureContext previousStateForNoLineBreaksBeforeRule;

        /// <summary>
        /// These are set only on snapshot instances by SaveState and read only by RestoreState; on
        /// the live context they keep their defaults.
        /// </summary>
        float savedParagraphCurrentY;
        int savedParagraphLineCount;
        ParagraphLineInfo savedParagraphLineInfo;
        ParagraphLineSegmentInfo savedParagraphLineSegmentInfo;

        /// <summary>
        /// This is a public field, unlike the other state, but CopyPropertiesFrom copies it too, so
        /// it is saved and restored with the rest.
        /// </summary>
        public float currentX;

        public ParagraphLayoutBoxMeasureContext(ParagraphLayoutBox plb)
        {
            this.AssociatedParagraphBox = plb;
            // CorrectFlow starts true; on a snapshot, CopyPropertiesFrom overwrites it right after
            // construction.
            this.CorrectFlow = true;
        }

        public ParagraphLayoutBox AssociatedParagraphBox { get; private set; }

        public InlineLayoutBox TrailingNoLineBreakAfterCharacterGroupStart { get; set; }

        public InlineLayoutBox LastPossibleLineBreakBeforeGroupStart { get; set; }

        public InlineLayoutBox CurrentInlineBox { get; set; }

        public InlineLayoutBox CurrentLineStartBox { get; set; }

        public InlineLayoutBox CurrentLineEndBox { get; set; }

        public ParagraphLineInfo ParagraphLineInfo { get; set; }

        public ParagraphLineSegmentInfo ParagraphLineSegmentInfo { get; set; }

        public bool CorrectFlow { get; set; }

        public int InlineBoxIndexInLine { get; set; }

        public int InlineBoxIndexInSegment { get; set; }

        public bool PreviousIsSingleSymbolSpan { get; set; }

        public int FormattingSymbolsBefore { get; set; }

        public int CharsWithNoWidthNotAdded { get; set; }
        
        public bool PreviousIsLineBreak { get; set; }

        public bool PreviousIsPageBreak { get; set; }

        public bool PreviousIsFirstEnterAfterPageBreak { get; set; }

        public bool ShouldBeMarkedAsStartOfLineSegment { get; set; }

        public bool LineContainsNonSplittableOnly { get; set; }

        public float StartSpaceCharsOffset { get; set; }

        public float LineAvailableWidth { get; set; }

        public int ChildIndex { get; set; }
        
        /// <summary>
        /// Clears only the per-segment counters; line-level state such as InlineBoxIndexInLine,
        /// currentX and the current line boxes is left unchanged.
        /// </summary>
        public void ResetLineSegmentVariables()
        {
            this.FormattingSymbolsBefore = 0;
            this.CharsWithNoWidthNotAdded = 0;
            this.InlineBoxIndexInSegment = 0;
            this.PreviousIsSingleSymbolSpan = false;
        }

		public void SaveStateForNoLineBreaksAfterRule()
		{
			this.previousStateForNoLineBreaksAfterRule = this.SaveState();
		}

		public void SaveStateForNoLineBreaksBeforeRule()
		{
			this.previousStateForNoLineBreaksBeforeRule = this.SaveState();
		}

		/// <summary>
		/// Must follow the matching save; with no snapshot the field is null and RestoreState
		/// dereferences it.
		/// </summary>
		public void RestorePreviousStateForNoLineBreaksAfterRule()
		{
			this.RestoreState(previousStateForNoLineBreaksAfterRule);
		}

		public void RestorePreviousStateForNoLineBreaksBeforeRule()
		{
			this.RestoreState(previousStateForNoLineBreaksBeforeRule);
		}

		private ParagraphLayoutBoxMeasureContext SaveState()
		{
			// The snapshot is tied to the same paragraph box, and CopyPropertiesFrom copies
			// references, so it shares the live ParagraphLineInfo and ParagraphLineSegmentInfo
			// objects.
			var result = new ParagraphLayoutBoxMeasureContext(this.AssociatedParagraphBox);
			result.CopyPropertiesFrom(this);

			result.savedParagraphCurrentY = this.AssociatedParagraphBox.CurrentY;
			result.savedParagraphLineCount = this.AssociatedParagraphBox.LineCount;

			// Because those objects are shared, their values are kept in separate objects built
			// from them. Both infos must be non-null here, since the segment info constructor
			// reads from its argument.
			result.savedParagraphLineInfo = new ParagraphLineInfo(this.ParagraphLineInfo);
			result.savedParagraphLineSegmentInfo = new ParagraphLineSegmentInfo(this.ParagraphLineSegmentInfo);

			return result;
		}
		
		private void RestoreState(ParagraphLayoutBoxMeasureContext stateToRestore)
		{	
			// The box's position and line count are rolled back first; then the context fields,
			// which points ParagraphLineInfo and ParagraphLineSegmentInfo back at the objects
			// current at save time.
			this.AssociatedParagraphBox.CurrentY = stateToRestore.savedParagraphCurrentY;
			this.AssociatedParagraphBox.LineCount = stateToRestore.savedParagraphLineCount;

			this.CopyPropertiesFrom(stateToRestore);

			// The saved values are written into those objects in place, so anything else holding
			// them also sees the rolled-back values.
			this.ParagraphLineInfo.CopyPropertiesFrom(stateToRestore.savedParagraphLineInfo);
			this.ParagraphLineSegmentInfo.CopyPropertiesFrom(stateToRestore.savedParagraphLineSegmentInfo);
		}

		private void CopyPropertiesFrom(ParagraphLayoutBoxMeasureContext context)
		{
			this.currentX = context.currentX;
			this.TrailingNoLineBreakAfterCharacterGroupStart = context.TrailingNoLineBreakAfterCharacterGroupStart;
			this.LastPossibleLineBreakBeforeGroupStart = context.LastPossibleLineBreakBeforeGroupStart;		
			this.CurrentInlineBox = context.CurrentInlineBox;
			this.CurrentLineStartBox = context.CurrentLineStartBox;
			this.CurrentLineEndBox = context.CurrentLineEndBox;   
			this.ParagraphLineInfo = context.ParagraphLineInfo;
			this.ParagraphLineSegmentInfo = context.ParagraphLineSegmentInfo;
			this.CorrectFlow = context.CorrectFlow;
			this.InlineBoxIndexInLine = context.InlineBoxIndexInLine;
			this.InlineBoxIndexInSegment = context.InlineBoxIndexInSegment;
			this.PreviousIsSingleSymbolSpan = context.PreviousIsSingleSymbolSpan;
			this.FormattingSymbolsBefore = context.FormattingSymbolsBefore;
			this.CharsWithNoWidthNotAdded = context.CharsWithNoWidthNotAdded;
			this.PreviousIsLineBreak = context.PreviousIsLineBreak;
			this.PreviousIsPageBreak = context.PreviousIsPageBreak;
            this.PreviousIsFirstEnterAfterPageBreak = context.PreviousIsFirstEnterAfterPageBreak;
            this.ShouldBeMarkedAsStartOfLineSegment = context.ShouldBeMarkedAsStartOfLineSegment;
			this.LineContainsNonSplittableOnly = context.LineContainsNonSplittableOnly;
			this.StartSpaceCharsOffset = context.StartSpaceCharsOffset;
			this.LineAvailableWidth = context.LineAvailableWidth;
			this.ChildIndex = context.ChildIndex;
			this.previousStateForNoLineBreaksAfterRule = context.previousStateForNoLineBreaksAfterRule;
			this.previousStateForNoLineBreaksBeforeRule = context.previousStateForNoLineBreaksBeforeRule;
		}
	}
}
