using System;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Core;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.Cache;
using System.Linq;
using System.Globalization;
using ModelPoint = Telerik.WinForms.Documents.Model.PointF;
using ModelSize = Telerik.WinForms.Documents.Model.SizeF;
using ModelRectangle = Telerik.WinForms.Documents.Model.RectangleF;

namespace Telerik.WinForms.Documents.Layout
{
    public class ParagraphLayoutBox : LayoutBox
    {
        /// <summary>
        /// Tiny but non-zero width. Tabs get it while they are measured, before their tab stop is
        /// known, and it is the lower limit of every computed tab width, so a tab never ends up
        /// with zero or negative width.
        /// </summary>
        const float MinTabWidth = 0.000000001f;

        /// <summary>
        /// Stored on the Paragraph model and not on this box, so every fragment of the same
        /// paragraph shares one value. Only the first box writes it (during measure).
        /// ShouldMergeLongWords and SetArrangeDeltas read it.
        /// </summary>
        private ModelSize PreviousMeasureSize
        {
            get
            {
                return this.AssociatedParagraph.PreviousMeasureSize;
            }
            set
            {
                this.AssociatedParagraph.PreviousMeasureSize = value;
            }
        }

        /// <summary>
        /// Set to true after MergeLongWords has run during measure, and set to false by
        /// InvalidateLongWordsFragmentation. While it is true, long words are merged again only
        /// when the available width changes.
        /// </summary>
        bool isLongWordsFragmentationValid;
        /// <summary>
        /// Caches the floating-block and note-marker children of this box. OnInvalidateMeasure
        /// clears it, so GetChildFloatingBoxes and GetChildNoteBoxes always reflect the children as
        /// of the last measure.
        /// </summary>
        readonly ParagraphBoxChildrenCache cache;

        /// <summary>
        /// Reset to 1 at the start of each measure and incremented for each wrapped line; the value
        /// before the increment becomes the new line's IndexInParagraph. Justify alignment compares
        /// IndexInParagraph with LineCount - 1 to find the last line.
        /// </summary>
        public int LineCount { get; internal set; }

        /// <summary>
        /// The paragraph is drawn only when its background colour has a non-zero alpha, so a fully
        /// transparent background produces no visual.
        /// </summary>
        public override bool HasVisualRepresentation
        {
            get
            {
                Color background = this.AssociatedParagraph.Background;
                return background.A != 0;
            }
        }

        protected override bool CanCreateLayoutBoxesFromContent
        {
            get { return true; }
        }

        public Paragraph AssociatedParagraph
        {
            get { return (Paragraph)this.AssociatedDocumentElement; }
        }

        internal float ActualSpacingBefore { get; set; }
        internal float ActualSpacingAfter { get; set; }

        /// <summary>
        /// Recomputed at each measure: true when the parent container reports at least one
        /// floating-block rectangle that affects this paragraph.
        /// </summary>
        internal bool IsLayoutAffectedByFloatingBlocks { get; private set; }

        /// <summary>
        /// Set at the end of measure when the last processed box was the Enter that directly
        /// follows a page break, meaning the fragment ends with the break and its paragraph mark.
        /// </summary>
        internal bool EndsWithPageBreakAndEnter { get; set; }

        /// <summary>
        /// Running vertical offset used during measure. It starts at 0, is increased by
        /// ActualSpacingBefore, then by each completed line's height, and ends at the fragment's
        /// total height.
        /// </summary>
        internal float CurrentY
        {
            get { return this.currentY; }
            set { this.currentY = value; }
        }

        /// <summary>
        /// Rebuilt on every measure. Only lines that received at least one inline box are added,
        /// through AddLineInfoIfIsNotEmpty.
        /// </summary>
        readonly List<ParagraphLineInfo> lineInfos = new List<ParagraphLineInfo>();
        internal IEnumerable<ParagraphLineInfo> LineInfos
        {
            get { return this.lineInfos; }
        }

        /// <summary>
        /// The children cache is bound to this instance, so each fragment keeps its own cache of
        /// floating and note boxes.
        /// </summary>
        public ParagraphLayoutBox( DocumentElement associatedDocumentElement, DocumentStructureCollection collection, bool isFragment )
            : base( associatedDocumentElement, collection, isFragment )
        {
            this.cache = new ParagraphBoxChildrenCache( this );
            this.TreeLevel = 5;
        }

        public ParagraphLayoutBox( DocumentElement associatedDocumentElement, DocumentStructureCollection collection )
            : this( associatedDocumentElement, collection, false )
        {
        }

        /// <summary>
        /// Creates a fragment of the same paragraph (isFragment is true) that shares the document
        /// element and structure collection. Paragraph splitting uses it during measure and when
        /// content is tokenized at "\r\n".
        /// </summary>
        public override LayoutElement CreateLayoutElement()
        {
            return new ParagraphLayoutBox(this.AssociatedDocumentElement, this.DocumentCollection, true);
        }

        /// <summary>
        /// Forces the next measure to call MergeLongWords again, whatever the width.
        /// </summary>
        public void InvalidateLongWordsFragmentation()
        {
            this.isLongWordsFragmentationValid = false;
        }

        /// <summary>
        /// Returns true when merging has never run or was invalidated. Otherwise it returns true
        /// only when the stored width differs from the new one. Example: previous 400 and now 300
        /// gives true; previous 400 and now 400 gives false; an empty previous size gives false.
        /// </summary>
        private bool ShouldMergeLongWords( ModelSize availableSize )
        {
            if ( this.isLongWordsFragmentationValid )
            {
                if ( !this.PreviousMeasureSize.Equals( ModelSize.Empty ) )
                {
                    return this.PreviousMeasureSize.Width != availableSize.Width;
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// Span boxes report their text size and other inline boxes report DesiredSize. A tab is
        /// temporarily forced to MinTabWidth, because its real width depends on the tab stop and
        /// the content after it, which CalculateFinalTabStopWidth resolves later.
        /// </summary>
        private ModelSize GetInlineBoxDesiredSize(InlineLayoutBox inlineBox, float currentX)
        {
            SpanLayoutBox spanBox = inlineBox as SpanLayoutBox;
            if (spanBox != null)
            {
                ModelSize size = spanBox.DesiredTextSize;
                FormattingSymbolLayoutBox formattingSymbolBox = inlineBox as FormattingSymbolLayoutBox;
                if (formattingSymbolBox != null &&
                    formattingSymbolBox.FormattingSymbol == FormattingSymbols.Tab)
                {
                    ////calculate the width of tab using the actual tab stops
                    float width = MinTabWidth;
                    // The explicit width is stored on the box itself, so later reads of the tab's
                    // DesiredSize during placement use this placeholder until the final tab width
                    // overwrites it.
                    formattingSymbolBox.SetExplicitDesiredWidth(width);
                    return new ModelSize(width, size.Height);
                }
                return size;
            }
            else
            {
                return inlineBox.DesiredSize;
            }
        }

        /// <summary>
        /// Builds the smallest unit that is never broken between boxes: the current box plus any
        /// directly following siblings that continue the same word. These are non-single-symbol
        /// spans that are not formatting symbols, or annotation markers, and the run stops at a
        /// floating block. The shared list is cleared and refilled. Widths are summed and the
        /// largest height is kept. Example: boxes 30 wide, an annotation 0 wide, and 20 wide give a
        /// group 50 wide.
        /// </summary>
        private ModelSize GetCurrentGroupSize(InlineLayoutBox currentInlineBox, LinkedList<InlineLayoutBox> currentGroupInlines, ModelSize measureSize, float currentX)
        {
            ModelSize size = this.GetInlineBoxDesiredSize(currentInlineBox, currentX);
            float width = size.Width;
            float height = size.Height;
            currentGroupInlines.Clear();
            currentGroupInlines.AddLast(currentInlineBox);
            SpanLayoutBox spanBox = currentInlineBox as SpanLayoutBox;
            if(spanBox != null && !spanBox.IsSingleSymbolBox && !spanBox.IsFormattingSymbol)
            {
                // Extension happens only when the starting box is itself a multi-symbol,
                // non-formatting span. Single-symbol boxes and formatting symbols always form a
                // group of one.
                InlineLayoutBox nextBox = DocumentStructureCollection.GetNextSibling(spanBox) as InlineLayoutBox;
                while(nextBox != null && !nextBox.IsFormattingSymbol && !(nextBox is FloatingBlockLayoutBox) &&
                    ((nextBox as SpanLayoutBox) is SpanLayoutBox && !(nextBox as SpanLayoutBox).IsSingleSymbolBox || (nextBox is AnnotationMarkerLayoutBox)))
                {
                    // The following boxes are reached only through the group and not through the
                    // main loop's own Measure call, so they are re-parented and measured here
                    // before their size is read.
                    nextBox.SetParent(this);
                    nextBox.Measure(measureSize);
                    ModelSize nextSize = this.GetInlineBoxDesiredSize(nextBox, currentX);
                    width += nextSize.Width;
                    height = System.Math.Max(height, nextSize.Height);
                    currentGroupInlines.AddLast(nextBox);
                    nextBox = DocumentStructureCollection.GetNextSibling(nextBox) as InlineLayoutBox;
                }
            }

            return new ModelSize(width, height);
        }

        /// <summary>
        /// Non-formatting boxes are never tabs. The cast assumes that every formatting-symbol box
        /// is a FormattingSymbolLayoutBox.
        /// </summary>
        private static bool IsTab(InlineLayoutBox inlineBox)
        {
            if (inlineBox.IsFormattingSymbol)
            {
                return (inlineBox as FormattingSymbolLayoutBox).FormattingSymbol == FormattingSymbols.Tab;
            }
            return false;
        }

        /// <summary>
        /// Same check as IsTab, for the paragraph Enter symbol. Placement uses it so the paragraph
        /// mark is never counted as content after a pending tab, and page-break handling uses it to
        /// keep the Enter that follows a break.
        /// </summary>
        private static bool IsEnter(InlineLayoutBox inlineBox)
        {
            if (inlineBox.IsFormattingSymbol)
            {
                return (inlineBox as FormattingSymbolLayoutBox).FormattingSymbol == FormattingSymbols.Enter;
            }
            return false;
        }

        /// <summary>
        /// Gives the pending tab its final width once the boxes after it on the line are known.
        /// Left uses the full distance to the stop, Center subtracts half the following width,
        /// Right subtracts all of it, and Decimal subtracts the width up to the decimal point.
        /// Example: a stop at 200, a tab at x 50 and a left margin of 20 give a desired width of
        /// 130; a right tab followed by 40 of text gets 90. Nothing happens when there is no
        /// pending tab.
        /// </summary>
        private void CalculateFinalTabStopWidth( 
            InlineLayoutBox lastTab, TabStopLayoutInfo lastTabLayoutInfo, List<InlineLayoutBox> boxesInLineAfterLastTab, 
            float lastTabCurrentX, float lineAvailableWidth, ref float currentX, bool isLineEnd = false)
        {
            if (lastTab == null)
            {
                return;
            }

            // Tab stop positions include the paragraph's left margin, while lastTabCurrentX is
            // measured from the content start, so the margin is added before the two are compared.
            float desiredTabCurrentX = lastTabCurrentX + this.AssociatedParagraph.LeftMargin;
            float desiredTabWidth = (float)lastTabLayoutInfo.TabStop.Position - desiredTabCurrentX;

            float realTabWidth = MinTabWidth;

            // When the line ends, trailing boxes without end-of-line width are excluded, so they
            // do not pull a center or right tab to the left.
            float actualBoxesWithForwardFlowWidth = this.CalculateBoxesWidth(boxesInLineAfterLastTab, isLineEnd);
            switch (lastTabLayoutInfo.TabStop.TabStopType)
            {
                case TabStopType.Left:
                    realTabWidth = desiredTabWidth;
                    break;
                // Example: desired 130 and 40 of following text give 130 - 20 = 110, which centres
                // that text on the stop.
                case TabStopType.Center:

                    realTabWidth = Math.Max(MinTabWidth, desiredTabWidth - actualBoxesWithForwardFlowWidth / 2);
                    break;
                // Example: desired 130 and 40 of following text give 90, so the text ends exactly
                // at the stop. If the text is wider than the desired width, the MinTabWidth floor
                // applies.
                case TabStopType.Right:

                    realTabWidth = Math.Max(MinTabWidth, desiredTabWidth - actualBoxesWithForwardFlowWidth);
                    break;
                // Scans the following span boxes: digits and culture group separators mark the
                // start of a number. The first other character after digits, or a decimal
                // separator, ends the scan; the text before it in that box is measured and
                // hasSeparator is set. Example: for "12.50" the prefix "12" is measured, so the
                // '.' lines up with the stop.
                case TabStopType.Decimal:
                    bool hasDigits = false;
                    bool hasSeparator = false;
                    float inlinesWidth = 0.0f;

                    // Boxes that come entirely before the separator add their full width at the
                    // end of each iteration. The box that contains the separator adds only its
                    // measured prefix.
                    foreach (InlineLayoutBox inlineBox in boxesInLineAfterLastTab)
                    {
                        SpanLayoutBox spanLayoutBox = inlineBox as SpanLayoutBox;
                        if (spanLayoutBox != null)
                        {
                            for (int i = 0; i < spanLayoutBox.Text.Length; ++i)
                            {
                                char symbol = spanLayoutBox.Text[i];

                                if (char.IsDigit(symbol) || NumberSeparatorHelper.CharacterIsGroupSeparator(symbol))
                                {
                                    hasDigits = true;
                                }
                                else if (hasDigits || NumberSeparatorHelper.CharacterIsDecimalSeparator(symbol))
                                {
                                    // Substring(0, i) is everything in this span before the
                                    // separator character, and it is measured with the span's own
                                    // formatting, so the result matches the width that is actually
                                    // rendered.
                                    String textBeforeSeparator = inlineBox.Text.Substring(0, i);
                                    if (!String.IsNullOrEmpty(textBeforeSeparator))
                                    {
                                        inlinesWidth +=
                                            RadTextMeasurer.Measure(textBeforeSeparator,
                                                spanLayoutBox.AssociatedSpan,
                                                Core.TextMeasurer.SubStringPosition.None).Size.Width;
                                    }

                                    hasSeparator = true;
                                    break;
                                }
                            }
                        }
                        else
                        {
                            // A non-span box after digits have been seen ends the number, so the
                            // scan stops there.
                            if (hasDigits)
                            {
                                break;
                            }
                        }

                        if (!hasSeparator)
                        {
                            inlinesWidth += GetInlineBoxDesiredSize(inlineBox, -1).Width;
                        }
                    }

                    // Example: desired 130 and "12" measuring 14 give a tab width of 116.
                    realTabWidth = Math.Max(MinTabWidth, desiredTabWidth - inlinesWidth);

                    break;
            }


            // At the end of a line, the tab shrinks so that the tab plus the following text fits
            // the line. Example: line width 300, tab at 150, text 100 wide and tab 80 give 300 -
            // 330 = -30, so the tab becomes 50 (never less than MinTabWidth).
            if (isLineEnd)
            {
                float lineEndSpace = lineAvailableWidth - (lastTabCurrentX + actualBoxesWithForwardFlowWidth + realTabWidth);
                if (lineEndSpace < 0)
                {
                    realTabWidth = Math.Max(MinTabWidth, realTabWidth + lineEndSpace);
                }
            }

            ((FormattingSymbolLayoutBox)lastTab).SetExplicitDesiredWidth(realTabWidth);

            // Boxes that follow a non-left tab have already advanced currentX with the tab counted
            // at its placeholder width, so the real width is added now. A left tab is resolved at
            // once with no following boxes, and its width is added by the caller's normal advance
            // by DesiredSize.
            if (lastTabLayoutInfo.TabStop.TabStopType != TabStopType.Left || boxesInLineAfterLastTab.Count > 0)
            {
                currentX = this.AddXFollowFlowMode(currentX, realTabWidth);
            }
        }

        /// <summary>
        /// Sums the desired widths from the last box backward. At a line end, trailing boxes that
        /// report no width at the end of a line are skipped until the first box that does, and
        /// every box before that point is counted.
        /// </summary>
        private float CalculateBoxesWidth(List<InlineLayoutBox> inlinesList, bool isLineEnd)
        {
            bool foundLineBreak = false;
            float width = 0.0f;
            for (int i = inlinesList.Count - 1; i >= 0; --i)
            {
                InlineLayoutBox inlineBox = inlinesList[i];
                // The foundLineBreak flag stops the skipping at the first box with end-of-line
                // width, so a zero-width box in the middle of the run still counts.
                if (isLineEnd && !foundLineBreak)
                {
                    if (!inlineBox.HasWidthAtTheEndOfLine)
                    {
                        continue;
                    }
                    else
                    {
                        foundLineBreak = true;
                    }
                }

                width += this.GetInlineBoxDesiredSize(inlineBox, -1).Width;
            }
            return width;
        }

        /// <summary>
        /// A line is recorded only when at least one box was placed on it, so a fresh, unused line
        /// info is never added.
        /// </summary>
        private void AddLineInfoIfIsNotEmpty(ParagraphLineInfo lineInfo)
        {
            if (lineInfo.FirstInlineBox != null)
            {
                this.lineInfos.Add(lineInfo);
            }
        }

        /// <summary>
        /// Lays out the children into lines and returns the size used: the total height and,
        /// outside paged layout, the widest line. Each loop iteration takes the group at
        /// CurrentInlineBox and places it, retries it on a new line, shifts it past a float, or
        /// ends the fragment. A retry uses continue without advancing CurrentInlineBox, so the same
        /// group is measured again under the new state. Every exit from the loop falls through to
        /// the tail code, so the push onto EnumerationStack is always popped.
        /// </summary>
        protected override ModelSize MeasureOverride( ModelSize availableSize )
        {
            this.lineInfos.Clear();
            ModelSize originalAvailableSize = availableSize;
            // Line-start X is 0 for left-to-right text and the full width for right-to-left text,
            // because RTL lines are filled from the right edge leftward. The original width is
            // captured before it is clamped to at least 1.
            Func<float> GetCurrentXDefaultValue = () => this.GetInitialX(originalAvailableSize.Width);

            ParagraphLayoutBoxMeasureContext context = new ParagraphLayoutBoxMeasureContext(this);
            // Tracks the tab that is still waiting for its final width, together with the boxes
            // placed after it on the current line and its start X.
            List<InlineLayoutBox> boxesInLineAfterLastTab = new List<InlineLayoutBox>();

            InlineLayoutBox lastTab = null;
            TabStopLayoutInfo lastTabLayoutInfo = null;
            float lastTabCurrentX = GetCurrentXDefaultValue();

            // Called after every tab resolution and on every new line, so a pending tab never
            // carries over to another line.
            Action resetLastTabParameters = () =>
            {
                lastTab = null;
                lastTabLayoutInfo = null;
                lastTabCurrentX = GetCurrentXDefaultValue();
                boxesInLineAfterLastTab.Clear();
            };

            // Clears the note markers this paragraph registered in the previous pass. The markers
            // that are actually placed in this pass are registered again as their groups are
            // placed.
            this.UnregisterFootnoteBoxesForParagraph();

            // A width of at least 1 keeps the line arithmetic positive when the container reports
            // zero or negative width.
            availableSize.Width = Math.Max(availableSize.Width, 1.0f);
            context.currentX = GetCurrentXDefaultValue();
            float beginningX = context.currentX;
            // Only the first fragment gets the first-line indent, including the bullet width for
            // list items. Continuation fragments start at the hanging indent, like every wrapped
            // line.
            if (this.IsFirstBox)
            {
                // When the first box of a list paragraph is measured, its document list's
                // shouldParagraphsMeasureBeInvalidated flag is set.
                if (this.AssociatedParagraph.IsInList)
                {
                    DocumentList documentList = this.GetRootDocument().ListManager.GetDocumentListById(this.AssociatedParagraph.ListId);
                    if (documentList != null)
                    {
                        documentList.shouldParagraphsMeasureBeInvalidated = true;
                    }
                }
                float firstLineIndent = this.GetFirstLineIndent();
                context.currentX = this.AddXFollowFlowMode(context.currentX, firstLineIndent);
            }
            else
            {
                context.currentX = this.AddXFollowFlowMode(context.currentX, (float)this.AssociatedParagraph.HangingIndent);
            }

            // Vertical layout always restarts at 0, so the result depends only on this pass.
            // MeasureIsOnFirstLine later relies on currentY equalling ActualSpacingBefore until
            // the first line is completed.
            this.currentY = 0;
            this.LineCount = 1;

            context.ParagraphLineInfo = new ParagraphLineInfo(this.AssociatedParagraph);
            context.ParagraphLineSegmentInfo = new ParagraphLineSegmentInfo(this.AssociatedParagraph, context.currentX);
            // ActualSpacingBefore must be set before it is added here. ActualSpacingAfter is set
            // here too and may later be zeroed when the paragraph has to split.
            ParagraphSpacingsCalculator.SetActualParagraphSpacing(this);
            this.currentY += this.ActualSpacingBefore;

            // Merging runs before any box is measured, so the groups below see merged words. The
            // flag then keeps later passes at the same width from merging again.
            if (this.ShouldMergeLongWords(availableSize))
            {
                this.DocumentCollection.MergeLongWords(this);
                this.isLongWordsFragmentationValid = true;
            }

            // Only the first fragment records the width, because the shared value represents the
            // whole paragraph.
            if (this.IsFirstBox)
            {
                this.PreviousMeasureSize = availableSize;
            }

            // Widest line width seen, updated whenever a segment's width is refreshed. It becomes
            // the reported width outside paged layout.
            float maxDesiredWith = 0;

            if (this.CanCreateLayoutBoxesFromContent)
            {
                // Fragments never rebuild boxes, because the content belongs to the paragraph's
                // first box. Rebuilding happens once, until AreLayoutBoxesCreatedFromContent is
                // cleared.
                if (!this.IsFragment && !this.AreLayoutBoxesCreatedFromContent)
                {
                    this.CreateLayoutBoxesFromContent();
                }

                // Pushed for the duration of the line-building loop and popped after the tail
                // code.
                this.DocumentCollection.EnumerationStack.Push(this);
                this.RecalculateParagraphFontSize();
                context.CurrentInlineBox = DocumentStructureCollection.GetFirstChild(this) as InlineLayoutBox;
                InlineLayoutBox firstBox = context.CurrentInlineBox;
                // Floating blocks do not take part in lines, so the first line starts at the first
                // non-floating child.
                while (firstBox != null && firstBox is FloatingBlockLayoutBox)
                {
                    firstBox = DocumentStructureCollection.GetNextSibling(firstBox) as InlineLayoutBox;
                }

                context.CurrentLineStartBox = firstBox;
                context.CurrentLineEndBox = firstBox;

                LinkedList<InlineLayoutBox> currentGroupInlines = new LinkedList<InlineLayoutBox>();
                // Justify and Distribute are handled alike here: both allow overflow characters to
                // hang past the line end.
                bool justifyLine = this.AssociatedParagraph.TextAlignment == RadTextAlignment.Justify || this.AssociatedParagraph.TextAlignment == RadTextAlignment.Distribute;
                context.LineAvailableWidth = availableSize.Width;

                // Computed once per measure. Each rectangle is already inflated by the float's
                // margins and sorted by X.
                List<ModelRectangle> floatingBoxesRectangles = new List<ModelRectangle>(this.GetFloatingBoxesRectangles());
                this.IsLayoutAffectedByFloatingBlocks = floatingBoxesRectangles.Count > 0;

                // Evaluated at most once, and only when an Enter directly follows a page break,
                // because walking up to the document is only needed in that case.
                Lazy<bool> isAssociatedParagraphLastInDocument = new Lazy<bool>(this.IsAssociatedParagraphLastInDocument);

                // Runs until the children run out or a break creates a new fragment; the remaining
                // boxes then belong to the next fragment.
                while (context.CurrentInlineBox != null)
                {
                    // An Enter right after a page break stays on the break's line, unless this is
                    // the document's final paragraph.
                    bool isTheFirstEnterAfterPageBreak = context.PreviousIsPageBreak && 
                        IsEnter(context.CurrentInlineBox) && !isAssociatedParagraphLastInDocument.Value;
                    // Any other box after a page break, or any box after that kept Enter, ends
                    // this fragment. The box becomes CurrentLineStartBox, and the tail code
                    // creates the fragment from it.
                    if (context.PreviousIsFirstEnterAfterPageBreak || (context.PreviousIsPageBreak && !isTheFirstEnterAfterPageBreak))
                    {
                        context.CurrentLineStartBox = context.CurrentInlineBox;
                        break;
                    }

                    // Inline boxes are measured without a width limit. Wrapping is decided here
                    // from their natural widths.
                    ModelSize measureSize = Telerik.WinForms.Documents.Model.RadDocument.MAX_DOCUMENT_SIZE;
                    context.CurrentInlineBox.SetParent(this);
                    // A floating block gets a private line and segment info so it never adds to a
                    // text line's width, height or word counts.
                    if (context.CurrentInlineBox is FloatingBlockLayoutBox)
                    {
                        context.CurrentInlineBox.LineInfo = new ParagraphLineInfo(this.AssociatedParagraph);
                        context.CurrentInlineBox.LineSegmentInfo = new ParagraphLineSegmentInfo(this.AssociatedParagraph, GetCurrentXDefaultValue());
                        context.CurrentInlineBox = DocumentStructureCollection.GetNextSibling(context.CurrentInlineBox) as InlineLayoutBox;
                        continue;
                    }

                    // Measures the current box, starts a new segment when a float shift asked for
                    // one, and returns the whole group's size.
                    ModelSize currentGroupSize = this.MeasureCurrentGroupSize(context, measureSize, GetCurrentXDefaultValue, currentGroupInlines);

                    float currentGroupWidth = currentGroupSize.Width;
                    // Overshoots below 0.01 are float rounding noise and are clamped so the group
                    // still fits exactly.
                    if (currentGroupWidth > context.LineAvailableWidth && currentGroupWidth - context.LineAvailableWidth < 0.01)
                    {
                        currentGroupWidth = context.LineAvailableWidth;
                    }

                    float currentGroupHeight = currentGroupSize.Height;

                    float currentLineStartX = beginningX;

                    context.LineContainsNonSplittableOnly = false;
                    // Only span boxes report a direction. For any other box the returned value is
                    // null, and the previous CorrectFlow value is kept.
                    bool? isInlineBoxAgainstFlow = ParagraphLayoutBox.IsInlineBoxAgainstFlow(this.AssociatedParagraph, context.CurrentInlineBox);

                    context.CorrectFlow = isInlineBoxAgainstFlow.HasValue ? !isInlineBoxAgainstFlow.Value : context.CorrectFlow;

                    float availableWidth;
                    // Free width to the current position: for LTR, the distance to the right edge;
                    // for RTL, currentX itself, because X counts down toward 0.
                    if (!this.IsRtl)
                    {
                        availableWidth = context.LineAvailableWidth - context.currentX;
                    }
                    else
                    {
                        availableWidth = context.currentX;
                    }

                    // The group does not fit even at the start of an empty line, and it did not
                    // begin a new segment next to a float, so it must be cut. Wrapping would only
                    // produce another line it cannot fit.
                    if (context.CurrentLineStartBox == context.CurrentInlineBox && currentGroupWidth > availableWidth && !context.CurrentInlineBox.IsStartOfLineSegment)
                    {
                        InlineLayoutBox firstBoxThatDoesntFit = context.CurrentInlineBox;
                        currentGroupWidth = 0;

                        // Example: available width 100 and group boxes 40, 50 and 30. The first
                        // two fit with 90 in total; the 30-wide box is the first that does not fit
                        // and is offered the remaining 10.
                        LinkedList<InlineLayoutBox> splittableBoxes = new LinkedList<InlineLayoutBox>(currentGroupInlines);
                        currentGroupInlines.Clear();

                        // Each box's own DesiredSize is used here, so a tab counts at its
                        // placeholder width.
                        foreach (InlineLayoutBox box in splittableBoxes)
                        {
                            if ((currentGroupWidth + box.DesiredSize.Width) > availableWidth)
                            {
                                firstBoxThatDoesntFit = box;
                                break;
                            }

                            currentGroupWidth += box.DesiredSize.Width;
                            currentGroupInlines.AddLast(box);
                        }

                        // CreateNewFragment cuts the box to the remaining width. The second
                        // argument is true when nothing fit before it, presumably so the cut
                        // accepts at least some content. If a fragment is produced, the shortened
                        // box is measured again and joins the line.
                        if (firstBoxThatDoesntFit.IsSplittable)
                        {
                            firstBoxThatDoesntFit.CallOnElementStructureChanging();
                            // The structure-changing and structure-changed calls wrap the split,
                            // so that listeners see one atomic edit even when no fragment is
                            // produced.
                            LayoutBox newBox = firstBoxThatDoesntFit.CreateNewFragment(availableWidth - currentGroupWidth, currentGroupWidth == 0);
                            if (newBox != null)
                            {
                                this.ChildLayoutBoxes.AddLeafChildBox(firstBoxThatDoesntFit, newBox);
                                firstBoxThatDoesntFit.Measure(measureSize);
                                currentGroupWidth += firstBoxThatDoesntFit.DesiredSize.Width;
                                currentGroupInlines.AddLast(firstBoxThatDoesntFit);
                            }

                            firstBoxThatDoesntFit.CallOnElementStructureChanged(false);
                        }

                        // When nothing fits, the original box is placed anyway and fills the free
                        // width, so the loop always makes progress.
                        if (currentGroupInlines.Count == 0)
                        {
                            currentGroupInlines.AddLast(context.CurrentInlineBox);
                            currentGroupWidth = availableWidth;
                        }

                        // A single span with one position cannot be split further, so it takes the
                        // whole line and is placed unconditionally through
                        // LineContainsNonSplittableOnly.
                        if (currentGroupInlines.Count == 1 && context.CurrentInlineBox is SpanLayoutBox && context.CurrentInlineBox.PositionsCountInBox == 1)
                        {
                            currentGroupWidth = availableWidth;
                            context.LineContainsNonSplittableOnly = true;
                        }
                    }

                    // If the group would overlap a float, currentX jumps past the float and the
                    // segment gap records the distance. The next pass then starts a new line
                    // segment there and measures the same group again.
                    if (floatingBoxesRectangles.Count > 0)
                    {
                        float floatingBoxSpacing;
                        bool intersects = this.IntersectWithFloatingBoxes(
                            context.currentX,
                            this.currentY,
                            currentGroupWidth,
                            Math.Max(context.ParagraphLineInfo.Height, currentGroupHeight),
                            floatingBoxesRectangles,
                            out floatingBoxSpacing,
                            out context.currentX);

                        // IntersectWithFloatingBoxes reports an intersection only when the X shift
                        // is larger than 0.5, so near-touching floats do not split the line.
                        if (intersects)
                        {
                            context.ParagraphLineInfo.IsLineSplitByFloatingBox = true;
                            context.ParagraphLineSegmentInfo.Gap = floatingBoxSpacing;
                            context.ShouldBeMarkedAsStartOfLineSegment = true;
                            continue;
                        }
                    }

                    // The current line start is the paragraph's initial X (0, or the width for
                    // RTL), not the indent, so indents count as used space.
                    bool currentGroupFits = CanFitOnLine(context.currentX, currentGroupWidth, currentLineStartX, context.LineAvailableWidth);

                    //special case - tabs that do not fit when context is "against flow" shift the line segment start
                    if(!currentGroupFits)
                    {
                        // Only against-flow tabs are affected. StartSpaceCharsOffset moves the
                        // segment's start so the run is shifted by the width that overflowed,
                        // leftward for LTR and rightward for RTL.
                        bool? inlineAgainstFlow = isInlineBoxAgainstFlow;
                        if (inlineAgainstFlow.GetValueOrDefault() && inlineAgainstFlow.HasValue
                            && context.CurrentInlineBox.IsFormattingSymbol
                            && (context.CurrentInlineBox as FormattingSymbolLayoutBox).FormattingSymbol == FormattingSymbols.Tab)
                        {
                            context.StartSpaceCharsOffset += currentGroupWidth * (this.IsRtl ? 1 : -1);
                        }
                    }

                    // Any non-formatting box cancels the accumulated tab offset, so only a
                    // trailing run of tabs and symbols affects the wrap.
                    if (!context.CurrentInlineBox.IsFormattingSymbol)
                    {
                        context.StartSpaceCharsOffset = 0;
                    }

                    // A box without end-of-line width may always hang past the edge. With
                    // justification, a single no-break-before overflow character may also hang,
                    // but only once per line.
                    bool isOverflowCharacter = !context.CurrentInlineBox.HasWidthAtTheEndOfLine 
                        || (justifyLine && !context.ParagraphLineInfo.HasOverflowCharacter
                        && this.GroupIsOverflowCharacter(currentGroupInlines));

                    // Placed when the line holds only a non-splittable item, or when no forced
                    // break precedes the group and it either fits or is an in-flow overflow
                    // character.
                    bool placeOnCurrentLine =
                        context.LineContainsNonSplittableOnly ||
                        (!context.PreviousIsLineBreak && !(context.PreviousIsPageBreak && !isTheFirstEnterAfterPageBreak) && !context.PreviousIsFirstEnterAfterPageBreak &&
                        (currentGroupFits || (!isInlineBoxAgainstFlow.GetValueOrDefault() && isInlineBoxAgainstFlow.HasValue && isOverflowCharacter)));

                    if (placeOnCurrentLine)
                    {
                        // A group placed despite not fitting marks the line.
                        // InitAlignmentParameters then justifies the line even if it is the
                        // paragraph's last, and the overflowing box is left out of the word and
                        // character counts.
                        bool currentGroupOverflowsLine = !context.LineContainsNonSplittableOnly && !currentGroupFits && isOverflowCharacter && context.CurrentInlineBox.HasWidthAtTheEndOfLine;
                        if(currentGroupOverflowsLine)
                        {
                            context.ParagraphLineInfo.HasOverflowCharacter = true;
                        }

                        // Rollback points are saved before the group is placed, so a later rule
                        // violation can undo the line back to this group.
                        this.SaveMeasureContextStatesForLineBreakingRules(context, currentGroupInlines);
                        foreach (InlineLayoutBox inlineBox in currentGroupInlines)
                        {
                            // Note markers register with the section as they land in this
                            // fragment, which complements the unregistering at the start of
                            // measure.
                            NoteStartMarkerLayoutBox noteBox = inlineBox as NoteStartMarkerLayoutBox;
                            if (noteBox != null)
                            {
                                this.RegisterFootnoteBox(noteBox);
                            }

                            // A new tab first resolves any earlier pending tab, whose following
                            // boxes are the ones collected so far, and then looks up its own tab
                            // stop at the absolute position. Left tabs depend only on their
                            // position, so they are resolved at once. Center, right and decimal
                            // tabs wait for the next tab, the line end or the paragraph end.
                            if (IsTab(inlineBox))
                            {
                                this.CalculateFinalTabStopWidth(lastTab, lastTabLayoutInfo, boxesInLineAfterLastTab, lastTabCurrentX, context.LineAvailableWidth, ref context.currentX);
                                resetLastTabParameters();

                                ////Get Actual tab position here and update the tab symbol
                                lastTabLayoutInfo = this.AssociatedParagraph.GetActualTabStops().GetTabStopLayoutInfoByTabPosition(context.currentX + this.AssociatedParagraph.LeftMargin);
                                lastTab = inlineBox;
                                FormattingSymbolLayoutBox changedBox = inlineBox as FormattingSymbolLayoutBox;
                                changedBox.TabStop = lastTabLayoutInfo.TabStop;
                                lastTabCurrentX = context.currentX;

                                // The second call sees an empty following list, which was cleared
                                // by the reset just before, so a left tab gets exactly the
                                // distance to its stop.
                                if (lastTabLayoutInfo.TabStop.TabStopType == TabStopType.Left)
                                {
                                    this.CalculateFinalTabStopWidth(lastTab, lastTabLayoutInfo, boxesInLineAfterLastTab, lastTabCurrentX, context.LineAvailableWidth, ref context.currentX);
                                    resetLastTabParameters();
                                }
                            }
                            else if (lastTab != null && !IsEnter(inlineBox))
                            {
                                // Collected for alignment of the pending tab. The Enter is
                                // excluded so the paragraph mark does not count toward center,
                                // right or decimal alignment.
                                boxesInLineAfterLastTab.Add(inlineBox);
                            }

                            // Moves in the line direction by the box's current desired width. For
                            // a tab just resolved, this is its final explicit width.
                            context.currentX = this.AddXFollowFlowMode(context.currentX, inlineBox.DesiredSize.Width);
                            inlineBox.LineInfo = context.ParagraphLineInfo;
                            if (context.ParagraphLineInfo.FirstInlineBox == null)
                            {
                                context.ParagraphLineInfo.FirstInlineBox = inlineBox;
                            }

                            inlineBox.LineSegmentInfo = context.ParagraphLineSegmentInfo;
                            SpanLayoutBox lastSpanLayoutBox = inlineBox as SpanLayoutBox;

                            bool isAnnotationMarker = inlineBox is AnnotationMarkerLayoutBox;

                            if (!isAnnotationMarker)
                            {

                                // Line width is recomputed after every non-annotation box, so
                                // trailing symbols are included. Segment width is updated below
                                // only when the box counts at the line end.
                                context.ParagraphLineInfo.Width = this.GetCurrLineWidth(context.currentX, availableSize.Width, context.LineAvailableWidth);

                                // Formatting symbols are counted but not treated as words. The
                                // count decides whether the next single-symbol span adds a
                                // justification gap.
                                if (inlineBox.IsFormattingSymbol)
                                {
                                    context.FormattingSymbolsBefore++;
                                }
                                else if (!currentGroupOverflowsLine)
                                {
                                    // all non annotation content
                                    context.ParagraphLineInfo.WordCount++;
                                    context.ParagraphLineInfo.LastWordIndex = context.InlineBoxIndexInLine;
                                    context.ParagraphLineSegmentInfo.WordCount++;
                                    context.ParagraphLineSegmentInfo.LastWordIndex = context.InlineBoxIndexInLine;
                                    context.ParagraphLineSegmentInfo.LastWordIndexInSegment = context.InlineBoxIndexInSegment;

                                    // A single-symbol span gets a gap before it when no formatting
                                    // symbol precedes it, it is not first on the line, and it
                                    // comes after the annotations still pending in the segment.
                                    bool shouldAddGap = context.FormattingSymbolsBefore == 0 && context.InlineBoxIndexInLine > 0 &&
                                                        context.InlineBoxIndexInSegment > context.ParagraphLineSegmentInfo.AnnotationsCountNotAdded &&
                                                        lastSpanLayoutBox != null && lastSpanLayoutBox.IsSingleSymbolBox;
                                    // A gap is also added after a previous single-symbol span, so
                                    // runs of single symbols are spread one by one during
                                    // justification.
                                    bool addSingleSymbolSpace = context.PreviousIsSingleSymbolSpan || shouldAddGap;
                                    if (addSingleSymbolSpace)
                                    {
                                        context.ParagraphLineSegmentInfo.SingleSymbolGapsCount++;
                                    }

                                    // Stored on the span for arrange, which adds the justification
                                    // space before it.
                                    if (lastSpanLayoutBox != null)
                                    {
                                        lastSpanLayoutBox.ShouldAddGapBefore = addSingleSymbolSpace;
                                    }

                                    context.FormattingSymbolsBefore = 0;

                                }

                                // Positions of boxes without end-of-line width are held back and
                                // added only when a later box with width arrives. Trailing
                                // zero-width positions therefore never inflate the segment's
                                // character count; pending annotations are committed at the same
                                // time.
                                if (inlineBox.HasWidthAtTheEndOfLine && !currentGroupOverflowsLine)
                                {
                                    context.ParagraphLineSegmentInfo.CharactersCount += context.CharsWithNoWidthNotAdded;
                                    context.ParagraphLineSegmentInfo.CharactersCount += inlineBox.PositionsCountInBox;

                                    context.CharsWithNoWidthNotAdded = 0;
                                    context.ParagraphLineSegmentInfo.AnnotationsCount += context.ParagraphLineSegmentInfo.AnnotationsCountNotAdded;
                                    context.ParagraphLineSegmentInfo.AnnotationsCountNotAdded = 0;
                                }
                                else
                                {
                                    // Reached for zero-width boxes and for overflowing groups.
                                    // Their positions wait in CharsWithNoWidthNotAdded and are
                                    // dropped if the line ends first.
                                    context.CharsWithNoWidthNotAdded += inlineBox.PositionsCountInBox;
                                }

                                // Segment width follows only boxes that count at the line end, or
                                // fitting against-flow spans. LTR measures from the segment start
                                // to the line width; RTL measures from the start X down to
                                // currentX.
                                if ((inlineBox.HasWidthAtTheEndOfLine && !currentGroupOverflowsLine) || (currentGroupFits && isInlineBoxAgainstFlow.GetValueOrDefault() && isInlineBoxAgainstFlow.HasValue))
                                {
                                    context.ParagraphLineSegmentInfo.Width = (!this.IsRtl ? context.ParagraphLineInfo.Width - context.ParagraphLineSegmentInfo.StartX : context.ParagraphLineSegmentInfo.StartX - context.currentX);
                                    maxDesiredWith = Math.Max(maxDesiredWith, context.ParagraphLineInfo.Width);
                                }
                            }
                            else
                            {
                                context.ParagraphLineSegmentInfo.AnnotationsCountNotAdded++;
                            }

                            // Formatting symbols do not affect baseline or descent. The exception
                            // is a formatting span while no word is on the line yet, so a line
                            // that holds only a paragraph mark still gets a height.
                            if (!(inlineBox is FormattingSymbolLayoutBox) || (lastSpanLayoutBox != null && lastSpanLayoutBox.IsFormattingSymbol && context.ParagraphLineInfo.LastWordIndex == -1))
                            {
                                float inlineHeight = lastSpanLayoutBox == null ? inlineBox.DesiredSize.Height : lastSpanLayoutBox.DesiredTextSize.Height;

                                float descent = inlineHeight - inlineBox.BaselineOffset;
                                context.ParagraphLineInfo.UpdateDescent(descent, lastSpanLayoutBox != null);
                                
                                float baselineOffset = inlineBox.BaselineOffset;
                                // Subscript spans report the baseline without the subscript shift,
                                // so the lowered text does not push the line's baseline down.
                                if (lastSpanLayoutBox != null && lastSpanLayoutBox.AssociatedSpan.BaselineAlignment == BaselineAlignment.Subscript)
                                {
                                    baselineOffset = lastSpanLayoutBox.MeasurementInfo.BaselineOffsetWithoutSubscript;
                                }
                                context.ParagraphLineInfo.UpdateBaselineOffset(baselineOffset, lastSpanLayoutBox != null);
                            }

                            // For list items, the first child also raises the line baseline to
                            // match the bullet, so text and bullet share one baseline.
                            if (this.AssociatedParagraph.IsInList && this.ChildLayoutBoxes.First == inlineBox)
                            {
                                float offset = this.GetRootDocument().ListManager.GetListItemBoxMeasurementInfo(this.AssociatedParagraph).BaselineOffset;
                                context.ParagraphLineInfo.UpdateBaselineOffset(offset, false);
                            }

                            context.InlineBoxIndexInLine++;
                            context.InlineBoxIndexInSegment++;
                            // CurrentInlineBox ends on the group's last box, so the sibling step
                            // after the loop continues right after the whole group.
                            context.CurrentInlineBox = inlineBox;
                            context.CurrentInlineBox.SetParent(this);
                            context.CurrentInlineBox.ChildIndex = context.ChildIndex++;

                            // annotations should not break the logic associated with previous symbol.
                            if (!isAnnotationMarker)
                            {
                                context.PreviousIsSingleSymbolSpan = lastSpanLayoutBox != null && lastSpanLayoutBox.IsSingleSymbolBox;
                            }

                            // These flags describe the last placed box. The next iteration uses
                            // them to force a wrap or to end the fragment.
                            context.PreviousIsFirstEnterAfterPageBreak = isTheFirstEnterAfterPageBreak;
                            context.PreviousIsLineBreak = this.IsLineBreak(inlineBox);
                            context.PreviousIsPageBreak = this.IsValidPageBreak(inlineBox);
                        }

                        // CurrentLineEndBox tracks the last placed box. The first-line split below
                        // starts the next fragment right after it.
                        context.CurrentLineEndBox = context.CurrentInlineBox;
                        context.CurrentInlineBox = DocumentStructureCollection.GetNextSibling(context.CurrentInlineBox) as InlineLayoutBox;
                        continue;
                    }

                    // The group failed at the very start of a line with no forced break pending,
                    // so wrapping to another line would not help. The only option is to drop below
                    // a float, or to split.
                    if (context.CurrentLineStartBox == context.CurrentInlineBox && !context.PreviousIsLineBreak &&
                        !context.PreviousIsPageBreak && !context.PreviousIsFirstEnterAfterPageBreak)
                    {
                        // Finds the first Y below every float that overlaps this line band. The
                        // difference is the extra vertical space the line must skip.
                        float newY = this.FindNextLineY(this.currentY, currentGroupHeight, floatingBoxesRectangles);
                        float floaringBoxInterlineSpacing = newY - this.currentY;

                        // A null answer is treated as "cannot grow". The paragraph then ends its
                        // fragment here and loses its spacing after.
                        bool? canGrowVertically = this.CanGrowVertically(floaringBoxInterlineSpacing);
                        if (!canGrowVertically.HasValue || !canGrowVertically.Value)
                        {
                            this.ActualSpacingAfter = 0;

                            // Past the first line, the fragment starts at the failing line. On the
                            // very first line, that line stays here and the fragment begins after
                            // it, unless nothing or only the last child (the paragraph end symbol)
                            // follows.
                            if (!this.MeasureIsOnFirstLine())
                            {
                                this.CreateNewFragment(context.CurrentLineStartBox);
                                context.ParagraphLineInfo = new ParagraphLineInfo(this.AssociatedParagraph);
                                context.ParagraphLineSegmentInfo = new ParagraphLineSegmentInfo(this.AssociatedParagraph, GetCurrentXDefaultValue());
                                context.ResetLineSegmentVariables();
                                break;
                            }
                            else
                            {
                                // Splitting after the end box keeps at least one line in this box,
                                // so a line that cannot fit anywhere cannot cause endless
                                // re-splitting.
                                LayoutBox nextSibling = DocumentStructureCollection.GetNextSibling(context.CurrentLineEndBox);
                                if (nextSibling == null || DocumentStructureCollection.GetLastChild(this) == nextSibling)
                                {
                                    break;
                                }

                                this.CreateNewFragment(nextSibling);
                                break;
                            }
                        }
                        else
                        {
                            // Moved down past the floats: the pending tab is dropped, X returns to
                            // line start, and the same group is tried again at the new Y.
                            resetLastTabParameters();
                            this.currentY = newY;
                            context.currentX = GetCurrentXDefaultValue();
                            context.ParagraphLineSegmentInfo.StartX = context.currentX;
                            context.ParagraphLineInfo.FloatingBoxSpacingBefore = floaringBoxInterlineSpacing;
                            continue;
                        }
                    }
                    // The line would end right after a character that must not end a line. State
                    // is restored to just before that group, and PreviousIsLineBreak forces that
                    // group onto the next line. The check that the group does not start the line
                    // prevents an endless retry.
                    if (context.TrailingNoLineBreakAfterCharacterGroupStart != null && 
                        context.TrailingNoLineBreakAfterCharacterGroupStart != context.CurrentLineStartBox)
                    {
                        context.RestorePreviousStateForNoLineBreaksAfterRule();
                        context.PreviousIsLineBreak = true;
                        continue;
                    }
                    else if (this.GroupStartsWithNoLineBreakBeforeCharacter(currentGroupInlines) &&
                        context.LastPossibleLineBreakBeforeGroupStart != null &&
                        context.LastPossibleLineBreakBeforeGroupStart != context.CurrentLineStartBox)
                    {
                        // The group starts with a character that must not begin a line, so the
                        // break moves back to the last allowed point before it. That point is
                        // cleared, so the same rollback cannot repeat.
                        context.RestorePreviousStateForNoLineBreaksBeforeRule();
                        context.LastPossibleLineBreakBeforeGroupStart = null;
                        context.PreviousIsLineBreak = true;
                        continue;
                    }
                    else
                    {
                        ////On line wrap apply ident for the first word
                        context.ParagraphLineSegmentInfo.StartX += context.StartSpaceCharsOffset;
                        
                        // Before wrapping, the finished line's height must fit. If it does not,
                        // the paragraph splits, with the same first-line rule as above.
                        bool? canGrowInCurrentPage = this.CanGrowVertically(context.ParagraphLineInfo.Height);
                        if (!canGrowInCurrentPage.HasValue || !canGrowInCurrentPage.Value)
                        {
                            this.ActualSpacingAfter = 0;
                            if (!this.MeasureIsOnFirstLine())
                            {
                                this.CreateNewFragment(context.CurrentLineStartBox);
                                context.ParagraphLineInfo = new ParagraphLineInfo(this.AssociatedParagraph);
                                context.ParagraphLineSegmentInfo = new ParagraphLineSegmentInfo(this.AssociatedParagraph, GetCurrentXDefaultValue());
                                context.ResetLineSegmentVariables();
                                break;
                            }
                            else
                            {
                                LayoutBox nextSibling = DocumentStructureCollection.GetNextSibling(context.CurrentLineEndBox);
                                if (nextSibling == null || DocumentStructureCollection.GetLastChild(this) == nextSibling)
                                {
                                    break;
                                }

                                this.CreateNewFragment(nextSibling);
                                break;
                            }

                        }

                        // The pending tab is resolved as a line end, so trailing zero-width boxes
                        // are excluded and the tab shrinks to fit.
                        this.CalculateFinalTabStopWidth(lastTab, lastTabLayoutInfo, boxesInLineAfterLastTab, lastTabCurrentX, context.LineAvailableWidth, ref context.currentX, true);
                        resetLastTabParameters();

                        // The group that failed becomes the first box of the next line. The
                        // continue below retries it there.
                        context.CurrentLineStartBox = context.CurrentInlineBox;
                        context.LastPossibleLineBreakBeforeGroupStart = null;
                        context.InlineBoxIndexInLine = 0;
                        context.currentX = GetCurrentXDefaultValue();
                        // Y advances by the finished line's height before that line is recorded.
                        // The new line begins at the hanging indent.
                        this.currentY += context.ParagraphLineInfo.Height;

                        this.AddLineInfoIfIsNotEmpty(context.ParagraphLineInfo);

                        // Restores the full width for the new line and its fresh line and segment
                        // infos.
                        context.LineAvailableWidth = availableSize.Width;
                        context.currentX = this.AddXFollowFlowMode(context.currentX, (float)this.AssociatedParagraph.HangingIndent);
                        context.ParagraphLineInfo = new ParagraphLineInfo(this.AssociatedParagraph);
                        context.ParagraphLineSegmentInfo = new ParagraphLineSegmentInfo(this.AssociatedParagraph, context.currentX);
                        context.ResetLineSegmentVariables();
                        // IndexInParagraph takes the count before the increment, so lines are
                        // numbered from 0 and the last line equals LineCount - 1.
                        context.ParagraphLineInfo.IndexInParagraph = this.LineCount++;

                        context.PreviousIsPageBreak = false;
                        context.PreviousIsFirstEnterAfterPageBreak = false;
                        context.PreviousIsLineBreak = false;

                        continue; //// line height should be measured before we place it on a new line
                    }
                }

                // Resolves any tab still pending on the last line, as a line end.
                this.CalculateFinalTabStopWidth(lastTab, lastTabLayoutInfo, boxesInLineAfterLastTab, lastTabCurrentX, context.LineAvailableWidth, ref context.currentX, true);

                // Records the distance from the end of the last segment to any float on its right.
                this.CalculateLastSegmentGap(context.ParagraphLineSegmentInfo, context.ParagraphLineInfo, floatingBoxesRectangles);
                context.ParagraphLineSegmentInfo.StartX += context.StartSpaceCharsOffset;

                // The last line is split off when it follows a page break, or when it does not fit
                // and the container cannot grow. A line of zero height never triggers this, and
                // neither does a kept Enter after a break.
                if (!context.PreviousIsFirstEnterAfterPageBreak && context.ParagraphLineInfo.Height > 0 && (context.PreviousIsPageBreak || !this.CanGrowVertically(context.ParagraphLineInfo.Height).GetValueOrDefault()))
                {
                    this.ActualSpacingAfter = 0;
                    if (context.PreviousIsPageBreak || !this.MeasureIsOnFirstLine())
                    {
                        // After a page break, or past the first line, the fragment starts at the
                        // current line's start box.
                        this.CreateNewFragment(context.CurrentLineStartBox);
                        // For a page break, the line that ends with the break stays in this
                        // fragment, so its height and info are kept before they are replaced.
                        if (context.PreviousIsPageBreak && !context.PreviousIsFirstEnterAfterPageBreak)
                        {
                            this.currentY += context.ParagraphLineInfo.Height;
                            this.AddLineInfoIfIsNotEmpty(context.ParagraphLineInfo);
                        }

                        context.ParagraphLineInfo = new ParagraphLineInfo(this.AssociatedParagraph);
                        context.ParagraphLineSegmentInfo = new ParagraphLineSegmentInfo(this.AssociatedParagraph, GetCurrentXDefaultValue());
                        context.ResetLineSegmentVariables();
                    }
                    else
                    {
                        // On the first line without a page break, splitting after the line's end
                        // box keeps the line here, with the same exceptions for the last child.
                        LayoutBox nextSibling = DocumentStructureCollection.GetNextSibling(context.CurrentLineEndBox);
                        if (nextSibling != null && DocumentStructureCollection.GetLastChild(this) != nextSibling)
                        {
                            this.CreateNewFragment(nextSibling);
                        }
                    }
                }

                // Balances the push before the loop. Every path through the loop reaches this
                // point.
                this.DocumentCollection.EnumerationStack.Pop();
                // Adds the height of the line still open and the spacing after, which is 0 if the
                // paragraph had to split.
                this.currentY += context.ParagraphLineInfo.Height;
                this.currentY += this.ActualSpacingAfter;
                this.AddLineInfoIfIsNotEmpty(context.ParagraphLineInfo);

                availableSize.Height = this.currentY;

                // Outside paged layout the paragraph reports the width of its widest line. In
                // paged layout it keeps the full available width.
                if(this.GetRootDocument().LayoutMode != DocumentLayoutMode.Paged)
                {
                    availableSize.Width = maxDesiredWith;
                }

                // Records whether the fragment ended on a page break followed by its kept Enter.
                this.EndsWithPageBreakAndEnter = context.PreviousIsFirstEnterAfterPageBreak;
            }

            return availableSize;
        }

        /// <summary>
        /// Measures the group that starts at the current box. It also consumes the request to start
        /// a new segment: the box is marked, and a fresh segment begins at currentX. Valid page and
        /// section breaks take the width of their break label, drawn in the default break font.
        /// </summary>
        private ModelSize MeasureCurrentGroupSize( 
            ParagraphLayoutBoxMeasureContext context, ModelSize measureSize, Func<float> GetCurrentXDefaultValue, 
            LinkedList<InlineLayoutBox> currentGroupInlines)
        {
            bool isValidPageBreak = false;
            FormattingSymbolLayoutBox fsBox = context.CurrentInlineBox as FormattingSymbolLayoutBox;
            if (fsBox != null)
            {
                // Explicit sizes left from an earlier pass are cleared before measuring, so the
                // box's own Measure does not see stale values. They are set again below.
                if (this.IsValidPageBreak(context.CurrentInlineBox) || fsBox.IsSectionBreak)
                {
                    isValidPageBreak = true;
                    fsBox.ClearExplicitDesiredSettings();
                }
            }

            // Measured unconstrained, like the group's other boxes in GetCurrentGroupSize.
            context.CurrentInlineBox.Measure(measureSize);

            // The request flag is reset here, so each float shift starts exactly one segment.
            context.CurrentInlineBox.IsStartOfLineSegment = context.ShouldBeMarkedAsStartOfLineSegment;
            context.ShouldBeMarkedAsStartOfLineSegment = false;

            if (context.CurrentInlineBox.IsStartOfLineSegment)
            {
                context.ParagraphLineSegmentInfo = new ParagraphLineSegmentInfo(this.AssociatedParagraph, GetCurrentXDefaultValue());
                context.ParagraphLineSegmentInfo.StartX = context.currentX;
                context.ResetLineSegmentVariables();
            }

            // For a break symbol this is a group of one, because formatting symbols never extend a
            // group.
            ModelSize currentGroupSize = this.GetCurrentGroupSize(context.CurrentInlineBox, currentGroupInlines, measureSize, context.currentX);

            // The break label is measured and fixed as the box's explicit width and font. Its
            // width is then added to the group and its text height may raise the group height.
            if (isValidPageBreak)
            {
                string breakText = BreaksUIHelper.GetBreakText(fsBox);
                ModelSize breakTextSize = RadTextMeasurer.Measure(
                    breakText,
                    Telerik.WinForms.Documents.Model.RadDocument.DefaultBreakFontSize,
                    Telerik.WinForms.Documents.Model.RadDocument.DefaultBreakFontFamily,
                    Telerik.WinControls.RichTextEditor.UI.FontWeights.Normal,
                    Telerik.WinControls.RichTextEditor.UI.FontStyles.Normal).Size;
                fsBox.SetExplicitDesiredSettings(
                    breakTextSize.Width,
                    Telerik.WinForms.Documents.Model.RadDocument.DefaultBreakFontSize,
                    Telerik.WinForms.Documents.Model.RadDocument.DefaultBreakFontFamily);
                currentGroupSize.Width += breakTextSize.Width;
                currentGroupSize.Height = Math.Max(
                    currentGroupSize.Height, 
                    fsBox.DesiredTextSize.Height);
            }

            return currentGroupSize;
        }

        /// <summary>
        /// True only when the paragraph sits directly in a section that is the document's last
        /// section and is that section's last block. Paragraphs whose parent is not a section give
        /// false.
        /// </summary>
        private bool IsAssociatedParagraphLastInDocument()
        {
            Paragraph paragraph = this.AssociatedParagraph;
            Section section = paragraph.Parent as Section;
            if(section == null)
            {
                return false;
            }

            // Assumes a section's parent is always the document.
            RadDocument document = (RadDocument)section.Parent;
            if (document.Sections.Last != section)
            {
                return false;
            }

            return section.Blocks.Last == paragraph;
        }

        /// <summary>
        /// True when no line has been completed yet (Y is still at the spacing before) and this box
        /// is the first child of its parent, so the paragraph is at the top of its container.
        /// </summary>
        private bool MeasureIsOnFirstLine()
        {
            if (this.currentY == this.ActualSpacingBefore)
            {
                return this.Parent.ChildLayoutBoxes.First == this;
            }
            return false;
        }

        /// <summary>
        /// Only a group of exactly one span with one character can be an overflow character.
        /// </summary>
        private bool GroupIsOverflowCharacter(LinkedList<InlineLayoutBox> currentGroupInlines)
        {
            if (currentGroupInlines.Count != 1)
            {
                return false;
            }

            SpanLayoutBox spanLayoutBox = currentGroupInlines.First() as SpanLayoutBox;
            return this.SpanIsOverflowCharacter(spanLayoutBox);
        }

        /// <summary>
        /// The single character must be in both the no-break-before rule and the overflow rule, and
        /// line-breaking rules must be enabled for the paragraph. Any missing rule or document
        /// gives false.
        /// </summary>
        private bool SpanIsOverflowCharacter(SpanLayoutBox spanLayoutBox)
        {
            if(spanLayoutBox == null)
            {
                return false;
            }

            // Boxes whose text is not exactly one character are never overflow characters.
            if (spanLayoutBox.Text.Length != 1)
            {
                return false;
            }

            RadDocument radDocument = this.GetRootDocument();
            // Without a document, or with rules disabled for the paragraph, no rule applies.
            if (radDocument == null || !this.AssociatedParagraph.IsLineBreakingRuleEnabled)
            {
                return false;
            }

            LineBreakingRule startRule = radDocument.GetLineBreakingRule(LineBreakingRuleType.NoLineBreaksBefore);
            if (startRule == null)
            {
                return false;
            }

            char currentCharacter = spanLayoutBox.Text[0];
            if (!startRule.CharacterSatisfiesRule(currentCharacter))
            {
                return false;
            }

            // A character that passes the no-break-before test still needs the overflow rule to
            // hang past the edge.
            LineBreakingRule overflowRule = radDocument.GetLineBreakingRule(LineBreakingRuleType.OverflowRule);
            if (overflowRule == null)
            {
                return false;
            }

            return overflowRule.CharacterSatisfiesRule(currentCharacter);
        }

        /// <summary>
        /// Stores two rollback points on the context before a group is placed. One is for a group
        /// ending with a no-break-after character; it is cleared once a later group with
        /// end-of-line width arrives. The other marks each group that may legally start a line.
        /// </summary>
        private void SaveMeasureContextStatesForLineBreakingRules(ParagraphLayoutBoxMeasureContext context, LinkedList<InlineLayoutBox> currentGroupInlines)
        {
            // Only the first group of a run of no-break-after groups sets the start, because later
            // such groups keep overwriting it.
            if (this.GroupEndsWithNoLineBreakAfterCharacter(currentGroupInlines))
            {
                context.SaveStateForNoLineBreaksAfterRule();
                context.TrailingNoLineBreakAfterCharacterGroupStart = context.CurrentInlineBox;
            }
            else if (currentGroupInlines.Any((box) => box.HasWidthAtTheEndOfLine))
            {
                context.TrailingNoLineBreakAfterCharacterGroupStart = null;
            }

            // Groups made only of zero-width boxes are not valid break points, so they never
            // become rollback targets.
            if (!this.GroupStartsWithNoLineBreakBeforeCharacter(currentGroupInlines) &&
                currentGroupInlines.Any((box) => box.HasWidthAtTheEndOfLine))
            {
                context.SaveStateForNoLineBreaksBeforeRule();
                context.LastPossibleLineBreakBeforeGroupStart = context.CurrentInlineBox;
            }
        }

        /// <summary>
        /// Checks the first character of the group's first span with text against the document's
        /// no-break-before rule. It returns false when rules are disabled, the rule is absent, or
        /// no span has text.
        /// </summary>
        private bool GroupStartsWithNoLineBreakBeforeCharacter(LinkedList<InlineLayoutBox> currentGroupInlines)
        {
            RadDocument radDocument = this.GetRootDocument();
            if(radDocument == null || !this.AssociatedParagraph.IsLineBreakingRuleEnabled)
            {
                return false;
            }

            LineBreakingRule rule = radDocument.GetLineBreakingRule(LineBreakingRuleType.NoLineBreaksBefore);
            if(rule == null)
            {
                return false;
            }

            // Empty span boxes are skipped, so they never decide whether a line may begin.
            SpanLayoutBox spanLayoutBox = currentGroupInlines.FirstOrDefault(box => box is SpanLayoutBox && ((SpanLayoutBox)box).Text.Length > 0) as SpanLayoutBox;
            if(spanLayoutBox == null)
            {
                return false;
            }

            // Only the first span box with text in the group counts: an empty span box (merging
            // table cells leaves one) has no first character, and reading it threw.
            char first = spanLayoutBox.Text[0];
            return rule.CharacterSatisfiesRule(first);
        }

        /// <summary>
        /// Mirror of the start check: the last character of the group's last span with text is
        /// tested against the no-break-after rule.
        /// </summary>
        private bool GroupEndsWithNoLineBreakAfterCharacter(LinkedList<InlineLayoutBox> currentGroupInlines)
        {
            RadDocument radDocument = this.GetRootDocument();
            if (radDocument == null || !this.AssociatedParagraph.IsLineBreakingRuleEnabled)
            {
                return false;
            }

            LineBreakingRule rule = radDocument.GetLineBreakingRule(LineBreakingRuleType.NoLineBreaksAfter);
            if (rule == null)
            {
                return false;
            }

            // As above, the last span box with text counts.
            SpanLayoutBox spanLayoutBox = currentGroupInlines.LastOrDefault(box => box is SpanLayoutBox && ((SpanLayoutBox)box).Text.Length > 0) as SpanLayoutBox;
            if (spanLayoutBox == null)
            {
                return false;
            }

            // The last character is taken from the last non-empty span found by the search above.
            char last = spanLayoutBox.Text[spanLayoutBox.Text.Length - 1];
            return rule.CharacterSatisfiesRule(last);
        }

        /// <summary>
        /// Registers the note marker with the section box that currently contains this paragraph.
        /// </summary>
        private void RegisterFootnoteBox( NoteStartMarkerLayoutBox noteBox )
        {
            SectionLayoutBox sectionBox = this.GetCurrentSectionBox();
            sectionBox.RegisterFootnoteBox( noteBox );
        }

        /// <summary>
        /// Reads the cached note markers of this paragraph; the cache is cleared whenever measure
        /// is invalidated.
        /// </summary>
        private void UnregisterFootnoteBoxesForParagraph()
        {
            SectionLayoutBox sectionBox = this.GetCurrentSectionBox();
            foreach ( NoteStartMarkerLayoutBox noteBox in this.GetChildNoteBoxes() )
            {
                sectionBox.UnregisterFootnoteBox( noteBox );
            }
        }

        /// <summary>
        /// A negative first-line indent is ignored here. List paragraphs add the bullet width, but
        /// never less than 24. Example: FirstLineIndent -10 and bullet 15 give 0 + 24 = 24; indent
        /// 10 and bullet 30 give 40.
        /// </summary>
        private float GetFirstLineIndent()
        {
            float firstLineIndent = Math.Max(0, (float)this.AssociatedParagraph.FirstLineIndent);
            if (this.AssociatedParagraph.IsInList)
            {
                ModelSize bulletSize = this.GetRootDocument().ListManager.GetListItemSize(this.AssociatedParagraph);
                float bulletWidth = bulletSize.Width;
                firstLineIndent += Math.Max(bulletWidth, 24f);
            }

            return firstLineIndent;
        }

        /// <summary>
        /// RTL lines start at the right edge and LTR lines at 0.
        /// </summary>
        private float GetInitialX(float availableWidth)
        {
            return this.IsRtl ? availableWidth : 0;
        }

        /// <summary>
        /// LTR: width is currentX minus any width not available to the line. RTL: width is the
        /// distance from the line's right edge down to currentX. Example: width 500 with both
        /// widths equal; LTR at x 120 gives 120, RTL at x 380 gives 120.
        /// </summary>
        private float GetCurrLineWidth(float currentX, float totalAvailableWidth, float lineAvailableWidth)
        {
            float width = this.IsRtl ? lineAvailableWidth - currentX : currentX - (totalAvailableWidth - lineAvailableWidth);
            return width;
        }

        /// <summary>
        /// Moves X forward in the paragraph's flow direction: right for LTR, left for RTL.
        /// </summary>
        private float AddXFollowFlowMode(float currentX, float width)
        {
            float newCurrentX = this.IsRtl ? currentX - width : currentX + width;
            return newCurrentX;
        }

        private bool CanFitOnLine(float currentX, float currentGroupWidth, float currentLineStartX, float lineAvailableWidth)
        {
            float spaceLeft;
            if (this.IsRtl)
            {
                spaceLeft = currentX - currentGroupWidth - (lineAvailableWidth - currentLineStartX);
            }
            else
            {
                spaceLeft = lineAvailableWidth - ((currentX - currentLineStartX) + currentGroupWidth);
            }

            // Rounding to two decimals absorbs tiny float errors, so exact fits are not rejected.
            return Math.Round(spaceLeft, 2) >= 0;
        }

        /// <summary>
        /// Follows the paragraph's own direction. Individual spans may still run against it.
        /// </summary>
        internal bool IsRtl
        {
            get
            {
                return this.AssociatedParagraph.FlowDirection == FlowDirection.RightToLeft;
            }
        }

        /// <summary>
        /// Probes from the end of the segment with a very wide band at the line's Y and height. If
        /// a float lies in that band, the segment's gap becomes the distance to it.
        /// </summary>
        private void CalculateLastSegmentGap(ParagraphLineSegmentInfo paragraphLineSegmentInfo, ParagraphLineInfo paragraphLineInfo, IEnumerable<ModelRectangle> floatingRectangles)
        {
            float currentX = paragraphLineSegmentInfo.StartX + paragraphLineSegmentInfo.Width;
            if (this.IsRtl)
            {
                currentX = paragraphLineSegmentInfo.StartX - paragraphLineSegmentInfo.Width;
            }

            float gap = 0, newCurrentX = 0;
            // MAX_MARGIN is the probe width, so any float to the side of the segment on this line
            // is found.
            bool intersects = this.IntersectWithFloatingBoxes(currentX, this.currentY, (float)DocumentDefaultSettings.MAX_MARGIN, paragraphLineInfo.Height, floatingRectangles, out gap, out newCurrentX);
            if (intersects)
            {
                paragraphLineSegmentInfo.Gap = gap;
            }
        }

        /// <summary>
        /// The parent container, which must implement IBlockContainerLayoutBox, gives the float's
        /// rectangle relative to this paragraph.
        /// </summary>
        private ModelRectangle GetFloatingBoxLayoutRect(FloatingBlockLayoutBox floatingBox)
        {
            return (this.Parent as IBlockContainerLayoutBox).GetFloatingBoxLayoutRect(floatingBox, this);
        }

        /// <summary>
        /// Splitting is skipped while the parent suspends fragmentation, so the measure loop can
        /// call it without checking.
        /// </summary>
        public override void CreateNewFragment(LayoutBox currentLineStartNode)
        {
            if (this.IsFragmentationSuspended())
            {
                return;
            }
            base.CreateNewFragment(currentLineStartNode);
        }

        /// <summary>
        /// Casts the parent to the block-container interface; the parent is expected to implement
        /// it.
        /// </summary>
        private bool IsFragmentationSuspended()
        {
            return ((IBlockContainerLayoutBox)this.Parent).IsFragmentationSuspended();
        }

        private IEnumerable<FloatingBlockLayoutBox> GetFloatingBoxesAffectingLayout()
        {
            return ((IBlockContainerLayoutBox)this.Parent).GetFloatingBlocksAffectingLayout(this);
        }

        /// <summary>
        /// Each float rectangle is inflated by the float's margins on all sides, so text keeps its
        /// distance. The list is sorted by left edge. Example: rect X 100, width 50, with left and
        /// right margins 5 becomes X 95, width 60.
        /// </summary>
        private IEnumerable<ModelRectangle> GetFloatingBoxesRectangles()
        {
            IEnumerable<FloatingBlockLayoutBox> floatingLayoutBoxes = this.GetFloatingBoxesAffectingLayout();
            List<ModelRectangle> rectangles = null;
            if (floatingLayoutBoxes != null)
            {
                rectangles = new List<ModelRectangle>();
                foreach (FloatingBlockLayoutBox floatingBox in floatingLayoutBoxes)
                {
                    ModelRectangle rect = this.GetFloatingBoxLayoutRect(floatingBox);
                    // EffectiveMargin is applied to every rectangle before it is stored.
                    Thickness margin = floatingBox.AssociatedFloatingBlock.EffectiveMargin;
                    rect.X -= (float)margin.Left;
                    rect.Y -= (float)margin.Top;
                    rect.Width += (float)(margin.Left + margin.Right);
                    rect.Height += (float)(margin.Top + margin.Bottom);
                    rectangles.Add(rect);
                }

                // Sorting by X makes the intersection search find the leftmost overlapping float
                // first.
                rectangles.Sort((rect1, rect2) => rect1.X.CompareTo(rect2.X));
            }

            return rectangles;
        }

        /// <summary>
        /// Only the first box does this work. It re-parents the first layout box of the paragraph's
        /// first span and of its last inline to this box. A paragraph with no inlines gets its end
        /// symbol first, so the last span exists.
        /// </summary>
        private void RecalculateParagraphFontSize()
        {
            if (this.IsFirstBox)
            {
                Paragraph paragraph = this.AssociatedParagraph;

                Span firstSpan = paragraph.Inlines.First as Span;
                Span lastSpan = (Span)paragraph.Inlines.Last;

                if (firstSpan != null)
                {
                    firstSpan.FirstLayoutBox.SetParent(this);
                }

                // A null last inline means the paragraph is empty. The end symbol is created, and
                // its span is read back as the last inline.
                if (lastSpan == null)
                {
                    AddParagrphEndFormattingSymbol(null, this);
                    lastSpan = (Span)paragraph.Inlines.Last;
                }

                lastSpan.FirstLayoutBox.SetParent(this);
            }
        }

        /// <summary>
        /// A page-break symbol counts as a real page break only in paged layout (or with no
        /// document) and not inside a table cell. Elsewhere IsLineBreak treats it as a line break.
        /// </summary>
        private bool IsValidPageBreak(InlineLayoutBox inlineBox)
        {
            if (!inlineBox.IsFormattingSymbol)
            {
                return false;
            }

            RadDocument radDocument = this.GetRootDocument();
            // A missing document does not disqualify the break; only a non-paged layout mode does.
            if (radDocument != null && radDocument.LayoutMode != DocumentLayoutMode.Paged)
            {
                return false;
            }

            FormattingSymbolLayoutBox formattingSymbolBox = inlineBox as FormattingSymbolLayoutBox;
            if (formattingSymbolBox.FormattingSymbol == FormattingSymbols.PageBreak)
            {
                // Page breaks inside table cells cannot break the page.
                return !(this.Parent is TableCellLayoutBox);
            }

            return false;
        }

        /// <summary>
        /// Explicit line breaks count, and so do page breaks that are not valid page breaks, so
        /// they still end the line.
        /// </summary>
        private bool IsLineBreak(InlineLayoutBox inlineBox)
        {
            if (!inlineBox.IsFormattingSymbol)
            {
                return false;
            }

            FormattingSymbolLayoutBox formattingSymbolBox = inlineBox as FormattingSymbolLayoutBox;
            if (formattingSymbolBox.FormattingSymbol == FormattingSymbols.LineBreak)
            {
                return true;
            }
            else if (formattingSymbolBox.FormattingSymbol == FormattingSymbols.PageBreak)
            {
                // In non-paged layout or in a table cell, a page break degrades to a line break.
                return !this.IsValidPageBreak(inlineBox);
            }

            return false;
        }

        /// <summary>
        /// Walks forward through the siblings that belong to the old paragraph's document element,
        /// starting at the given box, and re-parents each one to the new paragraph box created by a
        /// split.
        /// </summary>
        private static void UpdateParentOfAssociatedBoxes(ParagraphLayoutBox paragraph, ParagraphLayoutBox newParagraph, InlineLayoutBox inlineBox)
        {
            InlineLayoutBox current = inlineBox;

            while (current != null)
            {
                current.SetParent(newParagraph);
                // Only boxes of the same document element are visited, so the walk stops at the
                // end of the old paragraph's content.
                current = (InlineLayoutBox)DocumentStructureCollection.GetNextSiblingForDocumentElement(current, paragraph.AssociatedDocumentElement);
            }
        }

        /// <summary>
        /// Walks the children in order and detects new lines and segments by reference change of
        /// their LineInfo and LineSegmentInfo. At each boundary the deferred runs and annotations
        /// are flushed and Y advances. Each segment sets its start X and alignment spacing. In-flow
        /// boxes are arranged at once; against-flow runs are stacked and later placed from the
        /// run's start X.
        /// </summary>
        protected override ModelSize ArrangeOverride(ModelSize finalSize)
        {
            // For RTL, the deltas must be set before any segment's ArrangeStartX is used.
            if (this.IsRtl)
            {
                this.SetArrangeDeltas(finalSize);
            }

            float beforeSpacing = this.ActualSpacingBefore;
            float offsetY = 0;
            ParagraphLineInfo currentLineInfo = new ParagraphLineInfo(this.AssociatedParagraph);
            ParagraphLineSegmentInfo segmentInfo = null;

            float additionalSpace = 0, offsetX = 0, characterSpacing = 0;
            int index = 0;

            // Start X of the current deferred run, or -1 when no run is open. It is reset after
            // every flush.
            float neutralElementsStartX = -1;

            // Two stacks of deferred boxes whose direction differs from the paragraph. Decimal
            // spans in an LTR paragraph go to the flow stack, and all other against-flow boxes go
            // to the neutral stack.
            Stack<ElementArrangeInfo> neutralFlowArrangeStack = new Stack<ElementArrangeInfo>();
            Stack<ElementArrangeInfo> flowArrangeStack = new Stack<ElementArrangeInfo>();
            // Annotation markers in flow are not arranged on their own. They wait here and are
            // placed at the X of the next arranged box.
            Queue<AnnotationMarkerLayoutBox> annotationsQueue = new Queue<AnnotationMarkerLayoutBox>();
            // Starts as in-flow and changes only on span boxes, because other boxes report no
            // direction.
            bool shouldFlipFlow = true;
            bool isLastWordInSegment = false;

            foreach (InlineLayoutBox inlineBox in this.ChildLayoutBoxes)
            {
                FloatingBlockLayoutBox floatingBox = inlineBox as FloatingBlockLayoutBox;
                if (floatingBox != null)
                {
                    this.ArrangeFloatingBlock(floatingBox, offsetX, beforeSpacing, offsetY);
                    continue;
                }

                // The first child always differs from the initial empty line info, so the first
                // boundary also flushes and starts the first line.
                if (currentLineInfo != inlineBox.LineInfo)
                {
                    this.ArrangeElementsAgainstParagraphFlow(flowArrangeStack, neutralFlowArrangeStack, neutralElementsStartX, beforeSpacing);
                    neutralElementsStartX = -1;
                    this.ArrangeInline(null, additionalSpace, characterSpacing, offsetX, beforeSpacing, offsetY, isLastWordInSegment, annotationsQueue);
                    index = 0;
                    // Y moves down by the previous line's height plus any space the new line
                    // skipped to clear floats.
                    beforeSpacing += currentLineInfo.Height;
                    beforeSpacing += inlineBox.LineInfo.FloatingBoxSpacingBefore;
                    currentLineInfo = inlineBox.LineInfo;
                }

                // Each segment change flushes the open run, clears the last-word flag, and
                // recomputes start X and alignment spacing.
                if (segmentInfo != inlineBox.LineSegmentInfo)
                {
                    this.ArrangeElementsAgainstParagraphFlow(flowArrangeStack, neutralFlowArrangeStack, neutralElementsStartX, beforeSpacing);
                    neutralElementsStartX = -1;
                    this.ArrangeInline(null, additionalSpace, characterSpacing, offsetX, beforeSpacing, offsetY, isLastWordInSegment, annotationsQueue);
                    isLastWordInSegment = false;

                    segmentInfo = inlineBox.LineSegmentInfo;
                    // A Gap of -1 is replaced by the space between the segment and the paragraph
                    // edge: on the right for LTR, and the segment's left remainder for RTL.
                    if (segmentInfo.Gap == -1)
                    {
                        segmentInfo.Gap = !this.IsRtl ? (finalSize.Width - (segmentInfo.ArrangeStartX + segmentInfo.Width)) : (segmentInfo.ArrangeStartX - segmentInfo.Width);
                    }

                    // ArrangeStartX is the segment's start; InitAlignmentParameters may shift it
                    // for center or right alignment.
                    offsetX = segmentInfo.ArrangeStartX;
                    this.InitAlignmentParameters(currentLineInfo, segmentInfo, ref additionalSpace, ref offsetX, ref characterSpacing);
                }
                // Vertical offset that puts this box's baseline on the line's baseline.
                offsetY = currentLineInfo.BaselineOffset - inlineBox.BaselineOffset;

                bool? isInlineBoxAgainstFlow = ParagraphLayoutBox.IsInlineBoxAgainstFlow(this.AssociatedParagraph, inlineBox);
                // Only spans change the flow state. Other boxes inherit the state of the previous
                // span.
                shouldFlipFlow = isInlineBoxAgainstFlow.HasValue ? !isInlineBoxAgainstFlow.Value : shouldFlipFlow;

                SpanLayoutBox span = inlineBox as SpanLayoutBox;

                // Justification space added before single-symbol spans chosen during measure, in
                // the flow direction.
                if (span != null && span.ShouldAddGapBefore)
                {
                    offsetX = this.AddXFollowFlowMode(offsetX, additionalSpace);
                }

                // No justification space follows the segment's last word, and its last character
                // gets no spacing.
                if (index == segmentInfo.LastWordIndex)
                {
                    additionalSpace = 0;
                    isLastWordInSegment = true;
                }

                AnnotationMarkerLayoutBox annotationLayoutBox;

                // In an LTR paragraph, decimal spans inside an against-flow run go to their own
                // stack, so the digits of a number keep their order when the surrounding run is
                // reversed.
                if (span != null && span.IsDecimal && !this.IsRtl && !shouldFlipFlow)
                {
                    if (neutralElementsStartX == -1)
                    {
                        neutralElementsStartX = offsetX;
                    }

                    flowArrangeStack.Push(new ElementArrangeInfo(inlineBox, additionalSpace, characterSpacing, isLastWordInSegment));
                }
                else if (!shouldFlipFlow || (this.IsRtl && span != null && span.IsDecimal))
                {
                    // Moves any pending decimals onto the neutral stack before the next
                    // against-flow box, keeping the number's internal order within the reversed
                    // run.
                    this.AddNeutralBoxesToFlow(flowArrangeStack, neutralFlowArrangeStack);

                    if (neutralElementsStartX == -1)
                    {
                        neutralElementsStartX = offsetX;
                    }

                    // The box is only recorded here. Its position comes later, when the run is
                    // flushed from neutralElementsStartX.
                    neutralFlowArrangeStack.Push(new ElementArrangeInfo(inlineBox, additionalSpace, characterSpacing, isLastWordInSegment));
                }
                else
                {
                    // An in-flow box closes any deferred run, which is placed first, and is then
                    // arranged at the current X.
                    this.ArrangeElementsAgainstParagraphFlow(flowArrangeStack, neutralFlowArrangeStack, neutralElementsStartX, beforeSpacing);
                    neutralElementsStartX = -1;
                    // Annotation markers wait for the next box. ArrangeInline places every queued
                    // marker at the same X before that box.
                    annotationLayoutBox = inlineBox as AnnotationMarkerLayoutBox;
                    if (annotationLayoutBox != null)
                    {
                        annotationsQueue.Enqueue(annotationLayoutBox);
                    }
                    else
                    {
                        this.ArrangeInline(
                            inlineBox,
                            additionalSpace,
                            characterSpacing,
                            offsetX,
                            beforeSpacing,
                            offsetY,
                            isLastWordInSegment,
                            annotationsQueue);
                    }
                }

                // X advances for every box, deferred or not, so the position after a run is
                // correct once the run is placed from its start.
                ModelSize sizeForArrange = this.GetInlineSizeForArrange(inlineBox, additionalSpace, characterSpacing, isLastWordInSegment);

                float width = sizeForArrange.Width;
                offsetX = this.AddXFollowFlowMode(offsetX, width);

                index++;
            }

            // Flushes the final run and any trailing annotations, which the end-of-children
            // boundary would otherwise miss.
            this.ArrangeElementsAgainstParagraphFlow(flowArrangeStack, neutralFlowArrangeStack, neutralElementsStartX, beforeSpacing);
            this.ArrangeInline(null, additionalSpace, characterSpacing, offsetX, beforeSpacing, offsetY, isLastWordInSegment, annotationsQueue);
            return finalSize;
        }

        /// <summary>
        /// In RTL non-paged layout, each segment's ArrangeDelta becomes the amount by which the
        /// final width is smaller than the measured width, never negative. Example: measured 500
        /// and final 420 give 80. In paged layout nothing is set.
        /// </summary>
        private void SetArrangeDeltas(ModelSize finalSize)
        {
            RadDocument radDocument = this.GetRootDocument();
            if (radDocument.LayoutMode != DocumentLayoutMode.Paged)
            {
                // Math.Max keeps the delta at 0 when the final width is at least as large as the
                // measured width.
                float delta = Math.Max(0, this.PreviousMeasureSize.Width - finalSize.Width);

                ParagraphLineSegmentInfo segmentInfo = null;
                foreach (InlineLayoutBox inlineBox in this.ChildLayoutBoxes)
                {
                    if (segmentInfo != inlineBox.LineSegmentInfo)
                    {
                        if (segmentInfo != null)
                        {
                            segmentInfo.ArrangeDelta = delta;
                        }
                        segmentInfo = inlineBox.LineSegmentInfo;
                    }
                }

                segmentInfo.ArrangeDelta = delta;
            }
        }

        /// <summary>
        /// Places queued annotation markers, then the element, all at the same X. The first marker
        /// receives the line's spacing and later markers get none. When markers were queued, the
        /// element gets no additional space. With a null element, only the queue is flushed.
        /// </summary>
        private void ArrangeInline(InlineLayoutBox element, float additionalSpace, float characterSpacing, float offsetX, float linePosition, float offsetY, bool isLastWordInSegment, Queue<AnnotationMarkerLayoutBox> annotationsQueue)
        {
            if (annotationsQueue.Count > 0)
            {
                AnnotationMarkerLayoutBox annotationMarker = annotationsQueue.Dequeue();
                this.ArrangeInline(
                    annotationMarker,
                    additionalSpace,
                    characterSpacing,
                    offsetX,
                    linePosition,
                    offsetY,
                    isLastWordInSegment);
                // Any further markers use zero spacing, so only one marker takes the spacing.
                while (annotationsQueue.Count > 0)
                {
                    annotationMarker = annotationsQueue.Dequeue();
                    this.ArrangeInline(
                        annotationMarker,
                        0,
                        0,
                        offsetX,
                        linePosition,
                        offsetY,
                        isLastWordInSegment);
                }
                // A null element happens at flushes, where only the pending annotations are
                // placed.
                if (element != null)
                {
                    this.ArrangeInline(
                        element,
                        0,
                        characterSpacing,
                        offsetX,
                        linePosition,
                        offsetY,
                        isLastWordInSegment);
                }
            }
            else if (element != null)
            {
                this.ArrangeInline(
                    element,
                    additionalSpace,
                    characterSpacing,
                    offsetX,
                    linePosition,
                    offsetY,
                    isLastWordInSegment);
            }
        }

        /// <summary>
        /// Computes the box's arranged size and final rectangle. For RTL, offsetX is the right
        /// edge, so the box width is subtracted. Annotation markers span the full line height from
        /// the line top.
        /// </summary>
        private void ArrangeInline(InlineLayoutBox element, float additionalSpace, float characterSpacing, float offsetX, float linePosition, float offsetY, bool isLastWordInSegment)
        {
            ModelSize sizeForArrange = this.GetInlineSizeForArrange(element, additionalSpace, characterSpacing, isLastWordInSegment);

            float x = offsetX;

            // Formatting symbols absorb the justification space into their width, so for RTL it is
            // subtracted too and their right edge stays at offsetX.
            if (this.IsRtl)
            {
                x = offsetX - element.DesiredSize.Width;

                if (element.IsFormattingSymbol)
                {
                    x = x - additionalSpace;
                }
            }

            AnnotationMarkerLayoutBox annotationMarkerLayoutBox = element as AnnotationMarkerLayoutBox;
            // Annotation markers with a line info take the line's whole height and ignore the
            // baseline offset.
            if (annotationMarkerLayoutBox != null && annotationMarkerLayoutBox.LineInfo != null)
            {
                sizeForArrange.Height = annotationMarkerLayoutBox.LineInfo.Height;
                offsetY = 0f;
            }

            element.Arrange(new ModelRectangle(new ModelPoint(x, linePosition + offsetY), sizeForArrange));
        }

        /// <summary>
        /// Annotation markers keep their desired size. Formatting symbols gain the justification
        /// space. LTR boxes gain characterSpacing per position, except the last position of the
        /// segment's last word. Example: 5 positions with spacing 0.5 on the last word add 4 × 0.5
        /// = 2.
        /// </summary>
        private ModelSize GetInlineSizeForArrange(InlineLayoutBox element, float additionalSpace, float characterSpacing, bool isLastWordInSegment)
        {
            ModelSize sizeForArrange = element.DesiredSize;
            
            if (element is AnnotationMarkerLayoutBox )
            {
                return sizeForArrange;
            }

            if (element.IsFormattingSymbol)
            {
                // Justification space is assigned to formatting symbols, so spacing between words
                // is realised through the symbol boxes.
                sizeForArrange.Width += additionalSpace;
            }

            if (!element.IsRtl)
            {
                // RTL boxes never receive character spacing here.
                float count = isLastWordInSegment ? element.PositionsCountInBox - 1 : element.PositionsCountInBox;
                sizeForArrange.Width += characterSpacing * count;
            }

            return sizeForArrange;
        }

        /// <summary>
        /// Moves everything from the first stack onto the second, then pops the second and places
        /// each box from the given start X onward. Popping reverses push order, so against-flow
        /// boxes come out in reverse order. Decimal boxes, reversed once by the move and again by
        /// the pops, keep their original order.
        /// </summary>
        private void ArrangeElementsAgainstParagraphFlow(Stack<ElementArrangeInfo> neutralFlowStack, Stack<ElementArrangeInfo> flowStack, float offsetX, float linePosition)
        {
            // The move must happen first so decimals sit above the neutral boxes and are placed
            // first.
            this.AddNeutralBoxesToFlow(neutralFlowStack, flowStack);

            while (flowStack.Count > 0)
            {
                ElementArrangeInfo elementInfo = flowStack.Pop();
                InlineLayoutBox currentSymbol = elementInfo.InlineBox;
                float additionalSpace = elementInfo.AdditionalSpace;

                float offsetY = currentSymbol.LineInfo.BaselineOffset - currentSymbol.BaselineOffset;

                this.ArrangeInline(currentSymbol, additionalSpace, elementInfo.CharacterSpacing, offsetX, linePosition, offsetY, elementInfo.IsLastInSegment);

                offsetX = this.AddXFollowFlowMode(offsetX, currentSymbol.DesiredSize.Width);

                // Formatting symbols also advance by their justification space, matching the width
                // GetInlineSizeForArrange gave them.
                if (currentSymbol.IsFormattingSymbol)
                {
                    offsetX = this.AddXFollowFlowMode(offsetX, additionalSpace);
                }
            }
        }

        /// <summary>
        /// Pops one stack into the other until it is empty, which reverses the order of the moved
        /// entries.
        /// </summary>
        private void AddNeutralBoxesToFlow(Stack<ElementArrangeInfo> neutralFlowStack, Stack<ElementArrangeInfo> flowStack)
        {
            while (neutralFlowStack.Count > 0)
            {
                flowStack.Push(neutralFlowStack.Pop());
            }
        }

        /// <summary>
        /// Returns null for non-span boxes (direction unknown), so callers keep the previous state.
        /// Returns true for spans whose direction differs from the paragraph, and false otherwise.
        /// </summary>
        internal static bool? IsInlineBoxAgainstFlow(Paragraph ownerParagraph, InlineLayoutBox inlineBox)
        {
            SpanLayoutBox spanLayoutBox = inlineBox as SpanLayoutBox;
            if (spanLayoutBox == null)
            {
                // A null result lets callers tell "no direction" apart from "in flow".
                return null;
            }
            if (ownerParagraph.FlowDirection != spanLayoutBox.AssociatedSpan.FlowDirection)
            {
                // Enter, line-break and page-break symbols are never against flow, even when their
                // span's direction differs, because they end the line.
                if (spanLayoutBox.IsFormattingSymbol)
                {
                    switch ((spanLayoutBox as FormattingSymbolLayoutBox).FormattingSymbol)
                    {
                        case FormattingSymbols.Enter:
                        case FormattingSymbols.LineBreak:
                        case FormattingSymbols.PageBreak:
                            return false;
                    }
                }

                return true;
            }
            return false;
        }

        /// <summary>
        /// Floats are placed at the rectangle from their container, independent of the inline X.
        /// The inline position is stored on the float as its anchor in the text.
        /// </summary>
        private void ArrangeFloatingBlock(FloatingBlockLayoutBox floatingBox, float offsetX, float linePosition, float offsetY)
        {
            ModelRectangle clientRectangle = this.GetFloatingBoxLayoutRect(floatingBox);
            floatingBox.InvalidateArrange();
            floatingBox.Arrange(clientRectangle);
            // Records where the float's anchor sits inside the text line.
            floatingBox.InlinePoistion = new ModelPoint(offsetX, linePosition + offsetY);
        }

        /// <summary>
        /// Tests the band at the candidate X against every float and jumps past the first one hit:
        /// to its right edge plus MIN_RECTANGLE_GAP for LTR, or before its left edge for RTL. The
        /// test repeats until the band is clear. The gap holds the distance from the original X to
        /// the first float hit. Example LTR: X 100, width 80 and a float at 150–250 give a gap of
        /// 50 and a new X of 250 + MIN_RECTANGLE_GAP.
        /// </summary>
        private bool IntersectWithFloatingBoxes(
            float offsetX,
            float offsetY,
            float desiredSizeWidth,
            float desiredHeight,
            IEnumerable<ModelRectangle> floatingRectangles,
            out float gap,
            out float newCurrentX)
        {
            bool foundIntersection = true;
            gap = 0;
            bool isRtl = this.IsRtl;
            newCurrentX = offsetX;
            // For RTL the band is tested by its left edge, so it is shifted left by its own width
            // plus the gap before the search.
            if (isRtl)
            {
                newCurrentX -= desiredSizeWidth + DocumentDefaultSettings.MIN_RECTANGLE_GAP;
            }

            // The loop restarts after every hit, because jumping past one float may land on
            // another.
            do
            {
                foundIntersection = false;
                ModelRectangle boundingRect = new ModelRectangle(newCurrentX, offsetY, desiredSizeWidth, desiredHeight);
                foreach (ModelRectangle rect in floatingRectangles)
                {
                    if (rect.IntersectsWith(boundingRect))
                    {
                        // LTR moves to the float's right side plus the gap. RTL moves the band's
                        // left edge so that its right edge sits the gap away from the float's left
                        // side.
                        newCurrentX = isRtl ? rect.Left - DocumentDefaultSettings.MIN_RECTANGLE_GAP - desiredSizeWidth : rect.Right + DocumentDefaultSettings.MIN_RECTANGLE_GAP;
                        if (gap == 0)
                        {
                            // The gap is taken from the first float hit, measured from the
                            // original X toward that float.
                            gap = isRtl ? offsetX - rect.Right : rect.Left - offsetX;
                        }

                        foundIntersection = true;
                        break;
                    }
                }
            }
            while (foundIntersection);

            // Converts the RTL band's left edge back to the right-edge X that RTL layout uses.
            if (isRtl)
            {
                newCurrentX += desiredSizeWidth + DocumentDefaultSettings.MIN_RECTANGLE_GAP;
            }

            // X is clamped to 0 so an RTL shift never goes past the left edge.
            newCurrentX = Math.Max(0, newCurrentX);
            // A shift of 0.5 or less counts as no intersection, so rounding noise does not split
            // the line.
            bool difference = Math.Abs(newCurrentX - offsetX) > 0.5f;
            return difference;
        }

        /// <summary>
        /// Moves Y below every float that vertically overlaps the band from Y to Y plus the line
        /// height, repeating until none overlaps. Only vertical overlap is tested. Example: Y 100,
        /// height 20 and a float spanning 90–160 give 160 + MIN_RECTANGLE_GAP.
        /// </summary>
        private float FindNextLineY(float currentY, float lineHeight, IEnumerable<ModelRectangle> floatingRectangles)
        {
            float relatedLineEnd = currentY + lineHeight;
            bool iteration = true;
            do
            {
                iteration = false;

                foreach (ModelRectangle rect in floatingRectangles)
                {
                    // Two cases of overlap: the line's top lies inside the float, or the float's
                    // top lies inside the line band.
                    if ((rect.Top <= currentY && currentY <= rect.Bottom) ||
                        (currentY <= rect.Top && rect.Top <= relatedLineEnd))
                    {
                        currentY = rect.Bottom + DocumentDefaultSettings.MIN_RECTANGLE_GAP;
                        relatedLineEnd = currentY + lineHeight;
                        iteration = true;
                        break;
                    }
                }
            }
            while (iteration);

            return currentY;
        }

        /// <summary>
        /// Sets the segment's start X and the spacing per gap from the free space, which is
        /// TotalWidth minus Width. Left adds nothing, Center shifts by half the free space, Right
        /// shifts by all of it. Justify and Distribute spread the free space over the gaps except
        /// on the paragraph's last line, unless that line has an overflow character.
        /// </summary>
        private void InitAlignmentParameters(ParagraphLineInfo lineInfo, ParagraphLineSegmentInfo lineSegmentInfo, ref float additionalSpace, ref float offsetX, ref float characterSpacing)
        {
            RadTextAlignment textAlignment = this.AssociatedParagraph.TextAlignment;
            float totalWidth = lineSegmentInfo.TotalWidth;
            switch (textAlignment)
            {
                case RadTextAlignment.Left:
                    additionalSpace = 0;
                    break;
                case RadTextAlignment.Center:
                    additionalSpace = 0;
                    // Example: total 300, used 200: the start moves 50 in the flow direction.
                    offsetX = this.AddXFollowFlowMode(lineSegmentInfo.ArrangeStartX, (totalWidth - lineSegmentInfo.Width) / 2);
                    break;
                case RadTextAlignment.Right:
                    additionalSpace = 0;
                    // Example: total 300, used 200: the start moves 100, so the text ends at the
                    // segment's edge.
                    offsetX = this.AddXFollowFlowMode(lineSegmentInfo.ArrangeStartX, totalWidth - lineSegmentInfo.Width);
                    break;
                case RadTextAlignment.Justify:
                case RadTextAlignment.Distribute:
                    // The last line is left unjustified unless an overflow character hangs past
                    // its end, in which case it is stretched like any other line.
                    if (lineInfo.IndexInParagraph == this.LineCount - 1 && !lineInfo.HasOverflowCharacter)
                    {
                        additionalSpace = 0;
                    }
                    else
                    {
                        // Gap count from the segment's counters: last word index + 1 - word count,
                        // plus single-symbol gaps, minus annotations. Example: index 4, 3 words, 0
                        // gaps and 0 annotations give 2 gaps; free space 20 then gives 10 per gap.
                        int wordCount = lineSegmentInfo.LastWordIndexInSegment + 1 - lineSegmentInfo.WordCount + lineSegmentInfo.SingleSymbolGapsCount - lineSegmentInfo.AnnotationsCount;
                        additionalSpace = (totalWidth - lineSegmentInfo.Width) / wordCount;
                    }
                    break;
            }

            // Division by a gap count of zero gives infinity, which is reset to 0 so no space is
            // added.
            if (float.IsInfinity(additionalSpace))
            {
                additionalSpace = 0;
            }
        }

        /// <summary>
        /// Tokenizes every span that has no boxes from its content yet, replacing each span's first
        /// placeholder box. Then it appends the paragraph-end symbol and marks this paragraph as
        /// built. The last inline, whether a span or null, decides how the end symbol is created.
        /// </summary>
        protected void CreateLayoutBoxesFromContent()
        {
            Span lastSpan = null;
            foreach (Inline inline in ((Paragraph)this.AssociatedDocumentElement).Inlines)
            {
                Span span = inline as Span;
                if (span != null)
                {
                    if (!span.AreLayoutBoxesCreatedFromContent)
                    {
                        // replaceFirstBox is true, so the span's first layout box is always
                        // replaced by the box for its first word.
                        this.CreateLayoutBoxesFromContent((SpanLayoutBox)span.FirstLayoutBox, span, span.Text, true);
                    }
                }
                lastSpan = span;
            }

            // Adds the end symbol after the content, based on the last inline. The function
            // returns at once if the last child is already a paragraph symbol.
            AddParagrphEndFormattingSymbol(lastSpan, this);
            this.AreLayoutBoxesCreatedFromContent = true;
        }

        /// <summary>
        /// Splits text into words with their direction and creates one box per word. The first box
        /// replaces startingBox and later boxes follow it. A direction change moves boxes onto new
        /// spans. A "\r\n" word makes the following box start a new paragraph fragment that carries
        /// list membership. Spans passed through are marked as built.
        /// </summary>
        internal void CreateLayoutBoxesFromContent(SpanLayoutBox startingBox, Span span, string text, bool replaceFirstBox = true)
        {
            ParagraphLayoutBox currentParagraph = this;
            LayoutElementCollection collection = this.ChildLayoutBoxes;
            Span currentSpan = span;

            FlowDirection lastSpanFlow = span.FlowDirection;
            bool currentFlow = currentSpan.FlowDirection == FlowDirection.RightToLeft;

            // The tokenizer returns words with their own direction, decimal flag and single-symbol
            // flag, starting from the span's direction.
            IList<TextTokenizer.WordItem> words = TextTokenizer.GetWordsFromText(text, currentFlow, true);

            bool createNewParagraph = false;

            SpanLayoutBox box = null;

            bool isFirstWord = true;
            bool createNewBox = true;
            bool directionChangeOccured = false;
            foreach (TextTokenizer.WordItem word in words)
            {
                // A single plain word that should not replace the box reuses startingBox with the
                // new text, so no box is created or replaced.
                if (!replaceFirstBox && words.Count == 1 && !SpanLayoutBox.ContainsFormattingSymbol(words[0].Word))
                {
                    //// no need to create new Layout Box
                    box = startingBox;
                    startingBox.Text = text;
                    createNewBox = false;
                }
                else
                {
                    // A break span always produces a formatting-symbol box of its break type,
                    // whatever the text.
                    if (currentSpan.IsBreak)
                    {
                        box = new FormattingSymbolLayoutBox(currentSpan, currentParagraph.DocumentCollection, Break.GetFormattingSymbolForBreakType(((Break)currentSpan).BreakType));
                    }
                    else
                    {
                        box = SpanLayoutBox.CreateSpanLayoutBox(currentSpan, currentParagraph.DocumentCollection, word.Word);
                    }

                    // The first created box takes startingBox's place in the structure and becomes
                    // the anchor for the following boxes.
                    if (isFirstWord)
                    {
                        DocumentStructureCollection.ReplaceLayoutBox(startingBox, box);
                        startingBox = box;
                        createNewBox = false;
                    }
                }

                box.IsDecimal = word.IsDecimal;
                box.IsSingleSymbolBox = word.IsSingleSymbol;

                // Later boxes are inserted after the previous one, which keeps word order. Without
                // an anchor they are appended to the collection.
                if (createNewBox)
                {
                    if (startingBox == null)
                    {
                        collection.Add(box);
                    }
                    else
                    {
                        currentParagraph.DocumentCollection.AddLeafSiblingAfter(startingBox, box);
                        if (isFirstWord)
                        {
                            startingBox.Remove();
                        }

                        startingBox = box;
                    }
                }

                // Resets the flag so every word after the first is inserted as a new box.
                createNewBox = true;

                // Spaces never change direction. A box whose direction differs from the current
                // run is moved onto a new span, unless it is already its span's first box. Only
                // changes inside the original span are remembered.
                if (word.IsRtl != currentFlow && word.Word != FormattingSymbolLayoutBox.SPACE)
                {
                    currentFlow = word.IsRtl;
                    // A span's first box already starts the span, so there is nothing to split.
                    if (box.AssociatedDocumentElement.FirstLayoutBox != box)
                    {
                        bool isAssociatedWithNewSpan = Span.AssociateBoxWithANewSpan((Span)box.AssociatedDocumentElement, box);
                        directionChangeOccured = directionChangeOccured || (span == currentSpan && isAssociatedWithNewSpan);
                    }
                }

                currentSpan = (Span)box.AssociatedDocumentElement;
                currentSpan.AreLayoutBoxesCreatedFromContent = true;
                // Enter and space words keep the direction of the span around them.
                if (word.Word != FormattingSymbolLayoutBox.ENTER && word.Word != FormattingSymbolLayoutBox.SPACE)
                {
                    currentSpan.FlowDirection = word.IsRtl ? FlowDirection.RightToLeft : FlowDirection.LeftToRight;
                }

                // Set by the previous word being "\r\n", so the split happens at the box that
                // follows the paragraph break.
                if (createNewParagraph)
                {
                    ParagraphLayoutBox newParagraph = (ParagraphLayoutBox)currentParagraph.CreateLayoutElement();
                    Paragraph.AssociateBoxWithANewParagraph((Paragraph)currentParagraph.AssociatedDocumentElement, newParagraph, false);

                    // Moves this box and everything after it from the current paragraph box into
                    // the new one. The box then gets its own span in the new paragraph.
                    this.DocumentCollection.SplitContainer(currentParagraph, box, newParagraph);

                    Span.AssociateBoxWithANewSpan((Span)box.AssociatedDocumentElement, box);
                    currentSpan = (Span)box.AssociatedDocumentElement;

                    // Boxes moved by the split are re-parented to the new paragraph box.
                    UpdateParentOfAssociatedBoxes(currentParagraph, newParagraph, box);

                    // The new paragraph joins the same list at the same level as the paragraph it
                    // was split from.
                    if (currentParagraph.AssociatedParagraph.IsInList)
                    {
                        DocumentList documentList = this.GetRootDocument().ListManager.GetDocumentListById(currentParagraph.AssociatedParagraph.ListId);
                        if (documentList != null)
                        {
                            documentList.AddParagraphInternal(newParagraph.AssociatedParagraph, currentParagraph.AssociatedParagraph.ListLevel);
                        }
                    }

                    newParagraph.InvalidateLayoutAfterEdit();
                    currentParagraph.InvalidateMeasureUpToTheRoot();

                    currentParagraph = newParagraph;
                    collection = currentParagraph.ChildLayoutBoxes;
                    createNewParagraph = false;
                }

                // Marks the split for the next word; this box stays in the current paragraph.
                if (word.Word == "\r\n")
                {
                    createNewParagraph = true;
                }

                isFirstWord = false;
            }

            // If the text ended in a direction other than the original span's, the next box of the
            // same span (unless it is the Enter) moves to a new span, which gets back the original
            // direction. The remaining text keeps its direction.
            if (directionChangeOccured && lastSpanFlow != currentSpan.FlowDirection)
            {
                var next = DocumentStructureCollection.GetNextSiblingForDocumentElement(box, currentSpan) as SpanLayoutBox;
                if (next != null)
                {
                    // The paragraph's Enter keeps its span, so the paragraph mark does not get a
                    // span of its own.
                    if (!next.IsFormattingSymbol || (next as FormattingSymbolLayoutBox).FormattingSymbol != FormattingSymbols.Enter)
                    {
                        Span.AssociateBoxWithANewSpan(currentSpan, next);
                        currentSpan = (Span)next.AssociatedDocumentElement;
                        currentSpan.AreLayoutBoxesCreatedFromContent = true;
                        currentSpan.FlowDirection = span.FlowDirection;
                    }
                }
            }

            // Text ending in "\r\n" splits after the last created box. Whether the new paragraph
            // gets the next-paragraph style depends on ShouldApplyNextParagraphStyle.
            if (createNewParagraph)
            {
                ParagraphLayoutBox newParagraph = (ParagraphLayoutBox)currentParagraph.CreateLayoutElement();

                Paragraph.AssociateBoxWithANewParagraph(
                    (Paragraph)currentParagraph.AssociatedDocumentElement, 
                    newParagraph,
                    this.ShouldApplyNextParagraphStyle(box));

                // The box that follows the last created box starts the new paragraph. It gets a
                // new span only when it is a span box.
                InlineLayoutBox nextLayout = (InlineLayoutBox)DocumentStructureCollection.GetNextSibling(box);
                box = nextLayout as SpanLayoutBox;

                this.DocumentCollection.SplitContainer(currentParagraph, nextLayout, newParagraph);

                if (box != null)
                {
                    Span.AssociateBoxWithANewSpan((Span)box.AssociatedDocumentElement, box);
                }

                UpdateParentOfAssociatedBoxes(currentParagraph, newParagraph, nextLayout);
                if (currentParagraph.AssociatedParagraph.IsInList)
                {
                    this.GetRootDocument().ListManager.GetDocumentListById(currentParagraph.AssociatedParagraph.ListId).AddParagraphInternal(newParagraph.AssociatedParagraph, currentParagraph.AssociatedParagraph.ListLevel);
                }

                newParagraph.InvalidateLayoutAfterEdit();
                currentParagraph.InvalidateMeasureUpToTheRoot();
            }
        }

        /// <summary>
        /// Inside a document, the answer depends only on whether the caret's current span box is a
        /// paragraph symbol. Outside a document, the given box's own paragraph-symbol flag is used.
        /// </summary>
        private bool ShouldApplyNextParagraphStyle(SpanLayoutBox spanBox)
        {
            bool isSpanParagraphSymbol = spanBox.IsParagraphSymbol;
            RadDocument rootDocument = spanBox.GetRootDocument();
            if (rootDocument != null)
            {
                isSpanParagraphSymbol = false;
                SpanLayoutBox currentSpanBox = rootDocument.CaretPosition.GetCurrentSpanBox();
                if (currentSpanBox != null)
                {
                    isSpanParagraphSymbol = currentSpanBox.IsParagraphSymbol;
                }
            }
            return isSpanParagraphSymbol;
        }

        /// <summary>
        /// Appends the paragraph mark unless the last child is already one, so repeated calls add
        /// nothing. With no span, or with a hyperlink span, a new "\r\n" span is created: it copies
        /// the hyperlink's properties without its hyperlink style, plus the paragraph symbol
        /// properties. Otherwise an Enter box is built over the given span.
        /// </summary>
        internal static void AddParagrphEndFormattingSymbol(Span span, ParagraphLayoutBox paragraph)
        {
            SpanLayoutBox lastLeaf = DocumentStructureCollection.GetLastChild(paragraph) as SpanLayoutBox;
            // Only a paragraph symbol counts here. Any other last child still gets a mark after
            // it.
            if (lastLeaf != null && lastLeaf.IsParagraphSymbol)
            {
                return;
            }

            FormattingSymbolLayoutBox formattingBox = null;
            // A hyperlink span is not used for the mark, so the paragraph end does not become part
            // of the link.
            if (span == null || span.IsHyperlinkInternal)
            {
                if (span == null)
                {
                    span = new Span("\r\n");
                }
                else
                {
                    Span copySpan = span;
                    span = new Span("\r\n");
                    span.CopyPropertiesFrom(copySpan);
                    span.RemoveHyperlinkStyle();
                }
                span.Parent = paragraph.AssociatedParagraph;
                // The new span takes the paragraph's symbol formatting, which overrides properties
                // copied from the hyperlink span.
                span.Properties.CopyPropertiesFrom(paragraph.AssociatedParagraph.ParagraphProperties.ParagraphSymbolProperties);

                formattingBox = (FormattingSymbolLayoutBox)span.FirstLayoutBox;
            }
            else
            {
                // An ordinary last span hosts the Enter symbol directly, so the mark shares its
                // formatting.
                formattingBox = new FormattingSymbolLayoutBox(
                    span,
                    paragraph.DocumentCollection,
                    FormattingSymbols.Enter);
            }

            paragraph.ChildLayoutBoxes.Add(formattingBox);
        }

        public override PositionHandler GetPositionHandler()
        {
            return new ParagraphPositionHandler(this);
        }

        /// <summary>
        /// Clearing the cache with every measure invalidation keeps the float and note lookups
        /// consistent with the children.
        /// </summary>
        protected override void OnInvalidateMeasure()
        {
            base.OnInvalidateMeasure();
            this.cache.Invalidate();
        }

        /// <summary>
        /// Served from the children cache, which is rebuilt after any measure invalidation.
        /// </summary>
        internal IEnumerable<FloatingBlockLayoutBox> GetChildFloatingBoxes()
        {
            return this.cache.GetFloatingBlockLayoutBoxes();
        }

        internal IEnumerable<NoteStartMarkerLayoutBox> GetChildNoteBoxes()
        {
            return this.cache.GetNoteLayoutBoxes();
        }

        /// <summary>
        /// Holds a deferred box together with the spacing values and last-in-segment flag in effect
        /// when it was reached, because it is arranged later, when its run is flushed.
        /// </summary>
        class ElementArrangeInfo
        {
            InlineLayoutBox box;
            float additionalSpace;
            float characterSpacing;
            bool isLastInSegment;

            public ElementArrangeInfo(InlineLayoutBox box, float additionalSpace, float characterSpacing, bool isLastInSegment)
            {
                this.box = box;
                this.additionalSpace = additionalSpace;
                this.characterSpacing = characterSpacing;
                this.isLastInSegment = isLastInSegment;
            }

            public InlineLayoutBox InlineBox
            {
                get { return this.box; }
            }

            public float AdditionalSpace
            {
                get { return this.additionalSpace; }
            }

            public float CharacterSpacing
            {
                get { return this.characterSpacing; }
            }

            public bool IsLastInSegment
            {
                get { return this.isLastInSegment; }
            }
        }

        /// <summary>
        /// Number separators come from the current culture's currency, number and percent formats.
        /// A character matches when it equals one of these as a single-character string.
        /// </summary>
        static class NumberSeparatorHelper
        {
            public static bool CharacterIsGroupSeparator(char character)
            {
                NumberFormatInfo format = CultureInfo.CurrentCulture.NumberFormat;
                return IsSeparatorEqualToCharacter(format.CurrencyGroupSeparator, character)
                    || IsSeparatorEqualToCharacter(format.NumberGroupSeparator, character)
                    || IsSeparatorEqualToCharacter(format.PercentGroupSeparator, character);
            }

            public static bool CharacterIsDecimalSeparator(char character)
            {
                NumberFormatInfo format = CultureInfo.CurrentCulture.NumberFormat;
                return IsSeparatorEqualToCharacter(format.CurrencyDecimalSeparator, character)
                    || IsSeparatorEqualToCharacter(format.NumberDecimalSeparator, character)
                    || IsSeparatorEqualToCharacter(format.PercentDecimalSeparator, character);
            }

            /// <summary>
            /// Separators longer than one character never match, so multi-character separators are
            /// ignored.
            /// </summary>
            static bool IsSeparatorEqualToCharacter(string separator, char character)
            {
                if (separator.Length != 1)
                {
                    return false;
                }

                if (separator[0] == character)
                {
                    return true;
                }

                // A plain space also matches a no-break space separator (code 160), so numbers
                // typed with ordinary spaces are recognised in cultures that group with a no-break
                // space.
                if (character == ' ' && separator[0] == 160)
                {
                    return true;
                }

                return false;
            }
        }
    }
}
