/*
 * Builds the geometry of a selection highlight from layout boxes or caret positions. The Add
 * methods turn these into rectangles in control coordinates. AddSegmentToFigure drops rectangles 1
 * unit or thinner and passes the rest to a RectPathBuilder. CloseCurrentFigureAndStartNew turns
 * the builder's figures into closed, filled polyline figures and appends them to the PathGeometry
 * given at construction. Only that method writes to the path, so rectangles added after it runs
 * reach the geometry at its next call. Paragraph selections walk the inline boxes one by one,
 * cutting the selection into per-line runs that are merged before being added.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Selection.PathBuilder;

namespace Telerik.WinForms.Documents.Selection
{
    public class SelectionUiPathBuilder
    {
        /// <summary>
        /// Tolerance for MergeTouchingRectangles: a gap or overlap of up to 1 unit between two
        /// rectangles still counts as touching.
        /// </summary>
        private static readonly float EPS = 1f;

        private PathGeometry path;
        /// <summary>
        /// Collects rectangles between calls to CloseCurrentFigureAndStartNew.
        /// </summary>
        private RectPathBuilder pathBuilder;

        public SelectionUiPathBuilder(PathGeometry path)
        {
            this.path = path;
            this.pathBuilder = new RectPathBuilder();
        }

        public void CloseCurrentFigureAndStartNew()
        {
            // The first point of each figure becomes StartPoint and the rest form one
            // PolyLineSegment; IsClosed joins the last point back to the first. A figure with no
            // points would make First throw.
            foreach (IEnumerable<PointF> figure in pathBuilder.GetFiguresAndStartNew())
            {
                PolyLineSegment lineSegment = new PolyLineSegment();
                PathFigure nextFigure = new PathFigure();
                nextFigure.IsClosed = true;
                nextFigure.IsFilled = true;

                nextFigure.StartPoint = RoundPoint(figure.First()).ToPoint();
                foreach (PointF point in figure.Skip(1))
                {
                    lineSegment.Points.Add(RoundPoint(point).ToPoint());
                }

                nextFigure.Segments.Add(lineSegment);
                path.Figures.Add(nextFigure);
            }
        }

        private PointF RoundPoint(PointF point)
        {
            // Snaps a point to the middle of its pixel with floor plus 0.5: (10.7, 3.2) becomes
            // (10.5, 3.5), and so does (10.0, 3.9).
            return new PointF((float)Math.Floor(point.X) + 0.5f, (float)Math.Floor(point.Y) + 0.5f);
        }

        /// <summary>
        /// Adds the paragraph selection.
        /// </summary>
        /// <param name="paragraphBox">The paragraph box.</param>
        /// <param name="cellBox">The cell box.</param>
        internal void AddParagraphSelectionInCell(ParagraphLayoutBox paragraphBox, TableCellLayoutBox cellBox)
        {
            RectangleF selectRect = new RectangleF();

            var cb1 = paragraphBox.ClippedControlBoundingRectangle;
            var cb2 = cellBox.ClippedControlBoundingRectangle;

            // Takes the cell's clipped left edge and width with the paragraph's clipped top and
            // height. The rectangle therefore spans the whole cell width across the paragraph's
            // rows.
            selectRect.X = cb2.X;
            selectRect.Y = cb1.Y;
            selectRect.Width = cellBox.ClippedControlBoundingRectangle.Width;
            selectRect.Height = cb1.Height;

            this.AddSegmentToFigure(selectRect);
        }

        /// <summary>
        /// Adds the box selection.
        /// </summary>
        /// <param name="box">The box.</param>
        internal void AddBoxSelection(LayoutBox box)
        {
            // Selects the box's whole clipped area, still subject to the size filter in
            // AddSegmentToFigure.
            this.AddSegmentToFigure(box.ClippedControlBoundingRectangle);
        }

        /// <summary>
        /// Adds the paragraph selection.
        /// </summary>
        /// <param name="layoutBox">The layout box.</param>
        public void AddParagraphBoxSelection(ParagraphLayoutBox layoutBox)
        {
            // Runs from the first to the last valid inline child. Passing null positions makes the
            // walk use whole box edges instead of caret locations at both ends.
            var startBox = (InlineLayoutBox)DocumentStructureCollection.GetFirstChild(layoutBox);
            startBox = (InlineLayoutBox)DocumentPosition.GetNextValidPosition(startBox);
            var endBox = (InlineLayoutBox)DocumentStructureCollection.GetLastChild(layoutBox);
            endBox = (InlineLayoutBox)DocumentPosition.GetPreviousValidPosition(endBox);
            AddPositionParagraphSelection(layoutBox, startBox, endBox, null, null);
        }

        /// <summary>
        /// Adds the position paragraph selection.
        /// </summary>
        /// <param name="parentBox">The parent box.</param>
        /// <param name="position">The position.</param>
        /// <param name="endPosition">The end position.</param>
        /// <param name="isFirstSelectionBlock">if set to <c>true</c> [is first selection block].</param>
        public void AddPositionParagraphSelection(ParagraphLayoutBox parentBox, DocumentPosition position, DocumentPosition endPosition, bool isFirstSelectionBlock = true)
        {
            InlineLayoutBox startBox;
            // When isFirstSelectionBlock is false, the selection began in an earlier paragraph, so
            // this paragraph is selected from its first valid inline box. Otherwise it starts at
            // the box under the start caret.
            if (isFirstSelectionBlock)
            {
                startBox = (InlineLayoutBox)position.CurrentPositionHandler.Box;
            }
            else
            {
                startBox = (InlineLayoutBox)DocumentStructureCollection.GetFirstChild(parentBox);

                startBox = (InlineLayoutBox)DocumentPosition.GetNextValidPosition(startBox);
            }

            // The end is always the box under the end caret. Both positions are passed on so the
            // walk can cut its first and last runs at the caret X.
            InlineLayoutBox endBox = (InlineLayoutBox)endPosition.CurrentPositionHandler.Box;

            AddPositionParagraphSelection(parentBox, startBox, endBox, position, endPosition);
        }

        private bool IsDecimal(InlineLayoutBox inlineBox)
        {
            // Boxes that are not spans count as not decimal. A change of this flag between
            // neighbouring boxes starts a new run in the walk.
            SpanLayoutBox span = inlineBox as SpanLayoutBox;
            if (span != null)
            {
                return span.IsDecimal;
            }
            return false;
        }

        /// <summary>
        /// Walks inline boxes from startBox to endBox, keeping one open run: its line, start X, top
        /// Y and width. A run grows box by box. It closes when the line changes, a line segment
        /// starts, the direction or decimal flag changes, the box is a paragraph end in an RTL
        /// paragraph, or the walk is done. Each closed run becomes a rectangle in list. The list is
        /// merged and added when the line changes or the walk ends. After the last box, the loop
        /// runs one more pass on it only to close the last run.
        /// </summary>
        private void AddPositionParagraphSelection(ParagraphLayoutBox parentBox,
                                                     InlineLayoutBox startBox,
                                                     InlineLayoutBox endBox,
                                                     DocumentPosition position,
                                                     DocumentPosition endPosition)
        {
            RectangleF rect = startBox.ControlBoundingRectangle;
            ParagraphLineInfo prevLineInfo = null;
            float prevLineStartY = SelectionUiPathBuilder.GetLineY(startBox);
            float selectedLineWidth = 0;
            bool done = false;
            InlineLayoutBox currBox = startBox;
            // Run X is measured leftwards from the right edge for RTL boxes and rightwards from
            // the left edge for LTR boxes.
            float currLineStartX = currBox.IsRtl ? rect.Right : rect.Left;
            bool prevInlineIsRtl = startBox.IsRtl;
            bool prevInlineIsDecimal = IsDecimal(startBox);
            List<RectangleF> list = new List<RectangleF>();

            while (currBox != null)
            {
                // Floating blocks are neither measured nor allowed to change the run, but the walk
                // still steps past them.
                if (!(currBox is FloatingBlockLayoutBox))
                {

                    rect = currBox.ControlBoundingRectangle;

                    bool isParagraphEndBoxCurrent = IsParagraphEndBox(currBox);
                    // On the first box prevLineInfo is null, so this branch only opens the first
                    // run.
                    if (prevLineInfo != currBox.LineInfo ||
                        done ||
                        currBox.IsStartOfLineSegment ||
                        prevInlineIsRtl != currBox.IsRtl ||
                        prevInlineIsDecimal != IsDecimal(currBox) ||
                        (isParagraphEndBoxCurrent && parentBox.IsRtl))
                    {
                        if (prevLineInfo != null)
                        {
                            // On the final pass over the end box, the last run is cut at the end
                            // caret. A paragraph end box in an RTL paragraph is the exception and
                            // keeps the width it already has.
                            if (done && currBox == endBox && endPosition != null)
                            {
                                if (!isParagraphEndBoxCurrent || !parentBox.IsRtl)
                                {
                                    PointF pt = endPosition.CurrentPositionHandler.Location;
                                    float currX = pt.X;

                                    // When the end handler cannot move back, the caret X is
                                    // replaced by the right edge for an RTL box or the left edge
                                    // for a decimal span. Example: an LTR run starting at 100 with
                                    // the caret at 160 gets width 60.
                                    if (!endPosition.CurrentPositionHandler.CanMoveToPrevious)
                                    {
                                        SpanLayoutBox sb = currBox as SpanLayoutBox;
                                        if (currBox.IsRtl)
                                        {
                                            currX = currBox.IsRtl ? rect.Right : rect.Left;
                                        }
                                        else if (sb != null && sb.IsDecimal)
                                        {
                                            currX = rect.X;
                                        }
                                    }

                                    selectedLineWidth = currBox.IsRtl ?
                                        currLineStartX - currX :
                                        currX - currLineStartX;
                                }
                            }

                            // The first line's rectangle is raised by the paragraph's spacing
                            // before, matching GetLineHeight, which adds the same amount to that
                            // line's height. A top of 50 with spacing 12 gives a rectangle
                            // starting at 38.
                            if (prevLineInfo.IndexInParagraph == 0)
                            {
                                prevLineStartY -= parentBox.ActualSpacingBefore;
                            }

                            // Runs of zero or negative width, such as an end caret left of the
                            // start, add nothing.
                            if (selectedLineWidth > 0)
                            {
                                RectangleF selectRect = AddLineSelection(prevLineInfo,
                                                                         parentBox,
                                                                         currLineStartX,
                                                                         prevLineStartY,
                                                                         selectedLineWidth,
                                                                         prevInlineIsRtl);

                                if (selectRect.Width > 0 && selectRect.Height > 0)
                                {
                                    list.Add(selectRect);

                                }
                            }

                            // Runs stay in list until their line is finished. This lets runs split
                            // only by direction or decimal changes join into one rectangle.
                            if (prevLineInfo != currBox.LineInfo || done)
                            {
                                MergeTouchingRectangles(list);

                                foreach (RectangleF r in list)
                                {
                                    this.AddSegmentToFigure(r);
                                }
                                list.Clear();
                            }
                        }

                        prevLineInfo = currBox.LineInfo;
                        prevInlineIsRtl = currBox.IsRtl;
                        prevInlineIsDecimal = IsDecimal(currBox);

                        // A start box with a caret opens its run at the caret X, so an LTR width
                        // is rect.Right minus that X: caret 120 and right edge 180 give 60. If the
                        // caret cannot move back and the previous sibling has the other direction,
                        // the run starts at the box's own near edge instead. With the same
                        // direction, the edge set before the loop stays.
                        if (currBox == startBox && position != null)
                        {
                            InlineLayoutBox prev = DocumentStructureCollection.GetPreviousSibling(currBox) as InlineLayoutBox;
                            if (prev != null && !position.CurrentPositionHandler.CanMoveToPrevious)
                            {
                                if (!currBox.IsRtl && prev.IsRtl)
                                {
                                    currLineStartX = rect.Left;
                                }
                                else if (currBox.IsRtl && !prev.IsRtl)
                                {
                                    currLineStartX = rect.Right;
                                }
                            }
                            else
                            {
                                PointF pt = position.CurrentPositionHandler.Location;
                                currLineStartX = pt.X;
                            }

                            selectedLineWidth = currBox.IsRtl ?
                                currLineStartX - rect.Left :
                                rect.Right - currLineStartX;
                        }
                        else
                        {
                            // Any other box opens its run at its near edge with its full width.
                            currLineStartX = currBox.IsRtl ? rect.Right : rect.Left;
                            selectedLineWidth = rect.Width;
                        }

                        // Uses the top of the box's line rather than of the box, so boxes of
                        // different heights on one line share one Y.
                        prevLineStartY = SelectionUiPathBuilder.GetLineY(currBox);
                    }
                    else
                    {
                        // Same run: the width stretches to the far edge of this box, measured from
                        // the run's start X in its direction.
                        selectedLineWidth = currBox.IsRtl ?
                            currLineStartX - rect.Left :
                            rect.Right - currLineStartX;
                    }
                }

                // The closing pass ends here, and the run just reopened from the last box is not
                // emitted.
                if (done)
                {
                    return;
                }

                // Moves to the next sibling, advanced to a valid position. done is set when the
                // current box is the end box or there is no next one. currBox then stays put so
                // the next pass closes the run.
                var next = (InlineLayoutBox)DocumentStructureCollection.GetNextSibling(currBox);
                next = (InlineLayoutBox)DocumentPosition.GetNextValidPosition(next);
                done = currBox == endBox || next == null;
                if (!done)
                {
                    currBox = next;
                }
            }
        }

        private bool IsParagraphEndBox(InlineLayoutBox currBox)
        {
            // True only for formatting-symbol spans that are Enter, LineBreak or PageBreak.
            SpanLayoutBox spanBox = currBox as SpanLayoutBox;

            if (spanBox == null)
            {
                return false;
            }

            if (spanBox.IsFormattingSymbol)
            {
                if ((spanBox as FormattingSymbolLayoutBox).FormattingSymbol == FormattingSymbols.Enter) return true;
                if ((spanBox as FormattingSymbolLayoutBox).FormattingSymbol == FormattingSymbols.LineBreak) return true;
                if ((spanBox as FormattingSymbolLayoutBox).FormattingSymbol == FormattingSymbols.PageBreak) return true;
            }
            return false;
        }

        private static int SortByLeft(RectangleF r1, RectangleF r2)
        {
            return r1.Left.CompareTo(r2.Left);
        }

        /// <summary>
        /// Sorting by left edge puts neighbours side by side. After a merge, i steps back so the
        /// merged rectangle is tested against the next one. Example: X 10 width 30 and X 40.6 width
        /// 29.4 are 0.6 apart, so they become X 10 width 60, keeping the first one's Y and height.
        /// </summary>
        private static void MergeTouchingRectangles(List<RectangleF> list)
        {
            // Sort the list of rectangles by X, so that we guarantee that two rectangles that should be merged
            // will be next to each other in the list
            list.Sort(SortByLeft);

            for (int i = 0; i < list.Count - 1; i++)
            {
                RectangleF r1 = list[i];
                RectangleF r2 = list[i + 1];

                if (Math.Abs((r1.X + r1.Width) - r2.X) <= EPS)
                {
                    list.RemoveAt(i);
                    list.RemoveAt(i);
                    list.Insert(i, new RectangleF(r1.X, r1.Y, r2.Right - r1.Left, r1.Height));
                    i--;
                }
            }
        }

        /// <summary>
        /// Gets the line Y.
        /// </summary>
        /// <param name="box">The box.</param>
        /// <returns>The line Y.</returns>
        internal static float GetLineY(InlineLayoutBox box)
        {
            RectangleF rect = box.ControlBoundingRectangle;
            // Moves up from the box top by the gap between the line's and the box's baseline
            // offsets. Top 105, line baseline 16 and box baseline 12 give 101.
            return rect.Top - (box.LineInfo.BaselineOffset - box.BaselineOffset);
        }

        /// <summary>
        /// Gets the line height.
        /// </summary>
        internal static float GetLineHeight(ParagraphLayoutBox parentBox, ParagraphLineInfo lineInfo)
        {
            // A one-line paragraph is both first and last, so it gets both spacings: 20 + 6 before
            // + 8 after = 34.
            float result = lineInfo.Height;

            if (lineInfo.IndexInParagraph == 0)
            {
                result += parentBox.ActualSpacingBefore;
            }

            if (lineInfo.IndexInParagraph == parentBox.LineCount - 1)
            {
                result += parentBox.ActualSpacingAfter;
            }

            return result;
        }

        private RectangleF AddLineSelection(ParagraphLineInfo lineInfo,
                                         ParagraphLayoutBox parentBox,
                                         float currLineStartX,
                                         float currLineY,
                                         float selectedLineWidth,
                                         bool currIsRtl)
        {
            float lineHeight = SelectionUiPathBuilder.GetLineHeight(parentBox, lineInfo);

            // An RTL rectangle extends left of the start X: start 300 and width 50 give X 250.
            RectangleF selectRect = currIsRtl ?
                new RectangleF(currLineStartX - selectedLineWidth, currLineY, selectedLineWidth, lineHeight) :
                new RectangleF(currLineStartX, currLineY, selectedLineWidth, lineHeight);

            // Clips to the paragraph parent's visible rectangle. The caller drops whatever is left
            // with no width or height.
            selectRect.Intersect(parentBox.Parent.ClippedControlBoundingRectangle);

            return selectRect;
        }

        private void AddSegmentToFigure(RectangleF rect)
        {
            // Drops rectangles of 1 unit or less in width or height, for box and cell selections
            // as well.
            if (rect.Width <= 1 || rect.Height <= 1)
            {
                return;
            }

            pathBuilder.AddRect(rect);
        }
    }
}
