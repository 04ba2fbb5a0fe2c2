/*
 * Draws vertical change bars beside every visible document line that a revision touches.
 * UpdateUIViewPortOverride stores the update context and takes the bar color from the owning
 * RadRichTextBox's track-changes options, or black for any other owner. It stops when no color is
 * set. Otherwise it fixes the bar's X, gathers the affected lines from both passes into one set,
 * and merges vertically touching lines so each run gets a single bar. The helpers read
 * currentContext, currentBrush and lineX, so they work only after the update method has set them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.RichTextEditor;
using System.Drawing;
using Color = Telerik.WinControls.RichTextEditor.UI.Color;

namespace Telerik.WinForms.Documents.UI.Layers.Revisions
{
    public class RevisionChangedLinesDecoration : DecorationUILayerBase
    {
        /// <summary>
        /// A vertical span in control coordinates; End is widened in place while neighbouring line
        /// spans are merged.
        /// </summary>
        class LineRange
        {
            public float Start;
            public float End;

            public LineRange(float start, float end)
            {
                this.Start = start;
                this.End = end;
            }
        }

        /// <summary>
        /// Pulled back from the page's left margin in paged mode; with a 96-unit margin the bar
        /// sits 89.5 units right of the section box's left edge, and Math.Max keeps it at least 1
        /// unit in when the margin is below 7.5.
        /// </summary>
        static readonly float OFFSET = 6.5f;

        UILayerUpdateContext currentContext;
        SolidBrush currentBrush;
        float lineX;

        #region Properties

        public override string Name
        {
            get { return DefaultUILayers.RevisionChangedLinesDecoration; }
        }

        #endregion

        #region Methods
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            this.currentContext = context;

            RadRichTextBox owner = this.currentContext.Presenter.Owner as RadRichTextBox;
            Color? color;
            if (owner != null)
            {
                color = owner.TrackChangesOptions.GetChangedLinesColor();
            }
            else
            {
                color = Colors.Black;
            }

            if (!color.HasValue)
            {
                return;
            }

            // The brush is kept across updates and replaced only when the configured color differs
            // from the one it holds.
            if (this.currentBrush == null || (Telerik.WinControls.RichTextEditor.UI.Color)this.currentBrush.Color != color.Value)
            {
                this.currentBrush = new SolidBrush(color.Value);
            }
            GetLineX();

            // One line can be reported by both passes and by many inlines on it; the set keeps it
            // once.
            HashSet<ParagraphLineInfo> lineInfos = new HashSet<ParagraphLineInfo>();
            GetFormattedParagraphsLines(lineInfos);
            GetLinesWithInlineChanges(lineInfos);

            if (lineInfos.Any())
            {
                CreateLinesForLineInfos(lineInfos);
            }
        }

        private void GetLineX()
        {
            if (this.currentContext.Presenter.Owner.Document.LayoutMode == DocumentLayoutMode.Paged)
            {
                this.lineX = this.currentContext.CurrentSectionBox.ControlBoundingRectangle.Left + Math.Max(1, this.currentContext.CurrentSectionBox.AssociatedSection.ActualPageMargin.Left - OFFSET);
            }
            else
            {
                this.lineX = 0.5f;
            }
        }

        /// <summary>
        /// Walks the visible inline boxes in layout order, keeping currentRangeCount as the number
        /// of revision ranges that enclose the current box. The count is read from the document for
        /// the first box and again whenever a valid new line starts. It is then adjusted as range
        /// start and end markers are passed, so each box is judged by the count in force before its
        /// own marker is applied.
        /// </summary>
        private void GetLinesWithInlineChanges(HashSet<ParagraphLineInfo> lineInfos)
        {
            RadDocument currenDocument = this.currentContext.Presenter.Owner.Document;
            //Keep level of nestedness of the revisions.
            bool hasRangeMarkers = currenDocument.ContainsAnnotationMarkersOfType<RevisionRangeStart>();
            int currentRangeCount = 0;
            bool firstInlineInitialized = false;

            ParagraphLineInfo lastParagraphInfo = null;
            //Iterate only the current visible span.
            foreach (InlineLayoutBox currentLayoutBox in this.currentContext.GetVisibleLayoutBoxes<InlineLayoutBox>())
            {
                Inline currentInline = currentLayoutBox.AssociatedInline;
                if (this.IsValidLineInfo(currentLayoutBox.LineInfo) || firstInlineInitialized == false)
                {
                    if (hasRangeMarkers && lastParagraphInfo != currentLayoutBox.LineInfo)
                    {
                        currentRangeCount = currenDocument.GetContainingAnnotationRanges<RevisionRangeStart>(currentInline, true).Count();
                        lastParagraphInfo = currentLayoutBox.LineInfo;
                    }
                }

                //If the currentLayoutBox is inside Revision, add the current Paragraph line (where the Inline is currently in)
                if (currentInline.Properties.HasRevisions || currentRangeCount > 0)
                {
                    if (this.IsValidLineInfo(currentLayoutBox.LineInfo))
                    {
                        lineInfos.Add(currentLayoutBox.LineInfo);
                    }
                }

                //There are two cases when row is deleted or inserted:
                //  - If we do not have any actual Inlines in the Paragraph (even formatting symbol).
                //  - If all of the Inlines are deleted or inserted.
                TableCell cell = currentInline.Parent.Parent as TableCell;
                // The inline's grandparent is a table cell when its paragraph sits directly in a
                // cell; every line of an inserted or deleted row gets a bar even if its text
                // carries no revision.
                if (cell != null)
                {
                    if (cell.Row.IsDeleted || cell.Row.IsInserted)
                    {
                        if (this.IsValidLineInfo(currentLayoutBox.LineInfo))
                        {
                            lineInfos.Add(currentLayoutBox.LineInfo);
                        }
                    }
                }

                //Draw the line for Paragraph that is split.
                Paragraph paragraph = currentInline.Parent as Paragraph;
                if (paragraph != null && paragraph.HasRevisions && this.IsValidLineInfo(currentLayoutBox.LineInfo))
                {
                    lineInfos.Add(currentLayoutBox.LineInfo);
                }

                if (hasRangeMarkers)
                {
                    if (currentInline is RevisionRangeStart)
                    {
                        // A start marker on the very first box is not counted, since the count for
                        // that box has just been read from the document.
                        if (firstInlineInitialized)
                        {
                            currentRangeCount++;
                        }
                    }
                    else if (currentInline is RevisionRangeEnd)
                    {
                        currentRangeCount--;
                    }
                }

                firstInlineInitialized = true;
            }
        }

        /// <summary>
        /// Lines with zero height or no first inline box are skipped because
        /// CreateLinesForLineInfos derives each bar's Y from FirstInlineBox.
        /// </summary>
        private bool IsValidLineInfo( ParagraphLineInfo info)
        {
            return !(info.Height == 0 || info.FirstInlineBox == null);
        }

        /// <summary>
        /// For the first layout box of each visible paragraph with property revisions, marks only
        /// the line holding the paragraph's first inline that is not an annotation marker; a
        /// paragraph with no such inline adds nothing.
        /// </summary>
        private void GetFormattedParagraphsLines(HashSet<ParagraphLineInfo> lineInfos)
        {
            foreach (ParagraphLayoutBox paragraphBox in this.currentContext.GetVisibleLayoutBoxes<ParagraphLayoutBox>(p => p.IsFirstBox && p.AssociatedParagraph.Properties.HasRevisions))
            {
                var firstInline = paragraphBox.AssociatedParagraph.EnumerateChildrenOfType<Inline>().FirstOrDefault(inline => !(inline is AnnotationMarkerBase));
                if (firstInline != null)
                {
                    ParagraphLineInfo info = ((InlineLayoutBox)firstInline.FirstLayoutBox).LineInfo;
                    if (this.IsValidLineInfo(info))
                    {
                        lineInfos.Add(info);
                    }
                }
            }
        }

        /// <summary>
        /// Turns each line into a [Y, Y + Height] span, sorts by start and merges spans whose gap
        /// is at most 0.1; lines at 100–115, 115–130 and 160–175 give bars 100–130 and 160–175. The
        /// input must not be empty, since ranges.First() throws on an empty list; the caller checks
        /// Any first.
        /// </summary>
        private void CreateLinesForLineInfos(IEnumerable<ParagraphLineInfo> lineInfos)
        {
            List<LineRange> ranges = (from info in lineInfos
                                      let firstLineY = DocumentPositionLocationHelper.GetLineY(info.FirstInlineBox)
                                      select new LineRange(firstLineY, firstLineY + info.Height)).ToList();

            ranges.Sort((t1, t2) => t1.Start.CompareTo(t2.Start));

            LineRange lastRange = ranges.First();
            foreach (LineRange range in ranges)
            {
                if (range.Start - lastRange.End > 0.1)
                {
                    CreateLineForRange(lastRange);
                    lastRange = range;
                }
                else
                {
                    // A span that starts inside the merged run may end before it, so the end only
                    // grows.
                    lastRange.End = Math.Max(range.End, lastRange.End);
                }
            }

            CreateLineForRange(lastRange);
        }

        private void CreateLineForRange(LineRange lastRange)
        {
            Line line = new Line();
            line.Stroke = this.currentBrush;
            line.StrokeThickness = 1;
            line.X1 = this.lineX;
            line.X2 = this.lineX;
            line.Y1 = lastRange.Start;
            line.Y2 = lastRange.End;

            this.AddDecorationElement(line);
        }
        #endregion
    }
}
