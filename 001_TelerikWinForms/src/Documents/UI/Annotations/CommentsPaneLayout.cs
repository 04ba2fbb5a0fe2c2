/*
 * Works out where each comment balloon sits in the pane beside a section and how tall it is.
 * Measure walks the layout boxes, creates and measures a CommentLayoutElement for every comment
 * end marker, and stacks the balloons next to their lines. When the stack runs past the available
 * height, it pushes balloons up from the bottom, and if that is not enough, it shrinks them.
 * CommentEndUIProvider reads the resulting DesiredY and DesiredSize through CommentLayoutElements.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinControls.RichTextEditor.UI; using Thickness = Telerik.WinControls.RichTextEditor.UI.Thickness;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    public class CommentsPaneLayout
    {
        /// <summary>
        /// Gap between the section and the balloons. It is taken off the available width here and
        /// added to balloon and connector positions in CommentEndUIProvider.
        /// </summary>
        internal const int COMMENT_BALLOON_LEFT_MARGIN = 30;
        private bool measured;
        /// <summary>
        /// Keyed by marker layout box. Both this class and CommentEndUIProvider treat a lookup that
        /// returns null as having no entry.
        /// </summary>
        private DictionaryHashtable<AnnotationMarkerLayoutBox, CommentLayoutElement> commentLayoutElements = new DictionaryHashtable<AnnotationMarkerLayoutBox, CommentLayoutElement>();
        private Thickness lastCommentTemplateMargin;
        private SizeF lastAvailableSize;

        internal DictionaryHashtable<AnnotationMarkerLayoutBox, CommentLayoutElement> CommentLayoutElements
        {
            get
            {
                return this.commentLayoutElements;
            }
        }

        public void InvalidateMeasure()
        {
            this.measured = false;
        }

        public void Measure(IEnumerable<LayoutBox> layoutBoxes, SizeF availableSize, PointF sectionViewOffset, Padding sectionMargin, Thickness commentTemplateEditorMargin)
        {
            // The work is skipped only while measured is still set and both the margin and the
            // available size match the last call. InvalidateMeasure, a new size or a new margin
            // forces a full pass.
            if (this.measured && lastCommentTemplateMargin == commentTemplateEditorMargin && lastAvailableSize == availableSize)
            {
                return;
            }

            this.measured = true;
            lastCommentTemplateMargin = commentTemplateEditorMargin;
            lastAvailableSize = availableSize;

            // Clearing means every pass creates fresh elements, since CommentLayoutElement caches
            // its first measure.
            this.commentLayoutElements.Clear();

            float yOffset = sectionMargin.Top;
            availableSize = new SizeF(availableSize.Width - COMMENT_BALLOON_LEFT_MARGIN, availableSize.Height);

            var commentLayoutElements = new List<AnnotationMarkerLayoutBox>();
            foreach (var box in layoutBoxes)
            {
                var marker = box as AnnotationMarkerLayoutBox;
                if (marker != null)
                {
                    var commentEnd = marker.AssociatedAnnotationMarker as CommentRangeEnd;
                    if (commentEnd != null)
                    {
                        commentLayoutElements.Add(marker);

                        var element = this.commentLayoutElements[marker];
                        if (element == null)
                        {
                            element = new CommentLayoutElement(commentEnd.Comment, commentTemplateEditorMargin);
                            this.commentLayoutElements[marker] = element;
                        }

                        element.Measure(availableSize);
                        float y = DocumentPositionLocationHelper.GetLineY((InlineLayoutBox)marker);
                        // Each balloon goes at its line's top, shifted by the view offset, unless
                        // the balloon above reaches lower; the next balloon starts 1 px below.
                        // Example: a line at 200 with zero offset, after a balloon ending at 229,
                        // places this balloon at 230.
                        element.DesiredY = Math.Max(y - sectionViewOffset.Y, yOffset);
                        yOffset = element.DesiredY + element.DesiredSize.Height + 1;
                    }
                }
            }

            float outOfBoundsHeight = yOffset + sectionMargin.Top - availableSize.Height;
            if (outOfBoundsHeight <= 0.0f)
            {
                return;
            }

            // Moves balloons up, starting from the last, so each one ends at or above the limit,
            // and stops at the first that already fits. yOffset ends 1 px above the highest
            // balloon moved.
            yOffset = sectionMargin.Top + availableSize.Height;
            // move in reverse order so we make sure nothing is out of bounds before starting to condense elements
            for (int i = commentLayoutElements.Count - 1; i >= 0; i--)
            {
                var box = commentLayoutElements[i];

                var element = this.commentLayoutElements[box];
                if (element.DesiredY + element.DesiredSize.Height > yOffset)
                {
                    element.DesiredY = yOffset - element.DesiredSize.Height;
                    yOffset = element.DesiredY - 1;
                }
                else
                {
                    break;
                }
            }

            // Positive only when moving up pushed the top balloon above the section's top margin.
            outOfBoundsHeight = sectionMargin.Top - yOffset;

            if (outOfBoundsHeight <= 0.0f)
            {
                return;
            }

            yOffset = availableSize.Height;

            // start moving elements backwards
            float totalOffset = 0;

            // Working from the last balloon, each one taller than the available height divided by
            // the count may lose height down to that share, but no more than the overflow left.
            // For example, a height of 300 with three balloons gives a share of 100, so a last
            // balloon 180 high with an overflow of 50 becomes 130. Each balloon is then moved down
            // by the total removed so far.
            float avgHeightReduction = availableSize.Height / commentLayoutElements.Count;

            for (int i = commentLayoutElements.Count - 1; i >= 0; i--)
            {
                AnnotationMarkerLayoutBox box = commentLayoutElements[i];

                CommentLayoutElement element = this.commentLayoutElements[box];

                if (outOfBoundsHeight > 0)
                {
                    float availableReduction = Math.Min(outOfBoundsHeight, element.DesiredSize.Height - avgHeightReduction);
                    if (availableReduction > 0)
                    {
                        element.SetHeight(element.DesiredSize.Height - availableReduction);
                        outOfBoundsHeight -= availableReduction;

                        totalOffset += availableReduction;
                    }
                }

                element.DesiredY = element.DesiredY + totalOffset;
            }
        }
    }
}
