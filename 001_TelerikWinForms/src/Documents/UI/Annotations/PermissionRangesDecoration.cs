/*
 * Shades permission ranges and brackets their ends. Each viewport update walks the visible layout
 * boxes in order, and permission markers that pass the filter get a bracket at once. Other inline
 * boxes are gathered into a run that shares one line, one colorize decision and one region colour.
 * Flush turns the pending run into one filled rectangle and empties it; it runs whenever the run
 * breaks and once more after the walk. currentContext and currentLineInfo carry state between
 * these calls, so UpdateUIViewPortOverride must set the context before any brush is looked up.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;
using Color = Telerik.WinControls.RichTextEditor.UI.Color;
using Point = Telerik.WinControls.RichTextEditor.UI.Point;
using Rectangle = Telerik.WinControls.RichTextEditor.UI.Rectangle;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    internal class PermissionRangesDecoration : DecorationUILayerBase
    {
        /// <summary>
        /// Bracket strokes use the range's own colour darkened by this factor.
        /// </summary>
        private const int DARKER_FACTOR = 60;

        /// <summary>
        /// Line of the last box added to the pending run; a box on a different line forces a flush
        /// first.
        /// </summary>
        private ParagraphLineInfo currentLineInfo;
        /// <summary>
        /// Pending run of inline boxes that Flush merges into one shaded rectangle.
        /// </summary>
        private List<InlineLayoutBox> inlineLayoutBoxes;
        /// <summary>
        /// Context of the current viewport pass, kept so brush lookups can reach the owner's
        /// enforced-permission brush.
        /// </summary>
        private UILayerUpdateContext currentContext;

        public PermissionRangesDecoration()
        {
            this.inlineLayoutBoxes = new List<InlineLayoutBox>();
        }

        public override string Name
        {
            get
            {
                return "PermissionRangesDecoration";
            }
        }

        private HashSet<AnnotationRangeStart> currentRangeStarts = new HashSet<AnnotationRangeStart>();

        /// <summary>
        /// While protection is enforced, every bracket uses the owner's single enforced brush.
        /// Otherwise the colour comes from the range info, which is read through the start marker
        /// even for an end marker.
        /// </summary>
        protected Brush GetBrackeBrush(AnnotationMarkerLayoutBox marker)
        {
            if(this.Document.ProtectionSettings.Enforce)
            {
                return currentContext.Presenter.Owner.EnforcedPermissionRangeBrush;
            }

            PermissionRangeInfo info = null;
            if(marker.AssociatedInline is PermissionRangeStart)
            {
                info = ((PermissionRangeStart)marker.AssociatedInline).Info;
            }
            else if(marker.AssociatedInline is PermissionRangeEnd)
            {
                info = ((PermissionRangeStart)((PermissionRangeEnd)marker.AssociatedInline).Start).Info;
            }

            return new SolidBrush(info.Color.Darker(DARKER_FACTOR));
        }

        /// <summary>
        /// Decides whether a marker's bracket is drawn. Without document protection, or with
        /// protection enabled but not enforced, every marker passes. Under enforcement the document
        /// raises a user authentication request for the range, and the bracket appears only when
        /// the returned args report IsAuthenticated.
        /// </summary>
        protected bool AnnotationBoxFilter(AnnotationMarkerLayoutBox annotationMarkerBox)
        {
            if(!this.Document.ProtectionSettings.EnableDocumentProtection)
            {
                return true;
            }

            if(this.Document.ProtectionSettings.Enforce)
            {
                PermissionRangeStart rangeStart = annotationMarkerBox.AssociatedInline as PermissionRangeStart;
                if(rangeStart == null)
                {
                    // Markers reaching here are permission starts or ends, so a non-start is cast
                    // to an end and resolved to its start to get the range info.
                    rangeStart = (PermissionRangeStart)(((PermissionRangeEnd)annotationMarkerBox.AssociatedInline).Start);
                }

                UserAuthenticationRequestEventArgs args = new UserAuthenticationRequestEventArgs(rangeStart.Info);
                this.Document.OnUserAuthenticationRequest(args);

                return args.IsAuthenticated;
            }

            return true;
        }

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            currentContext = context;

            currentRangeStarts.Clear();
            // Boxes are visited in layout order, which lets consecutive inlines on one line be
            // merged into a single run.
            foreach (LayoutBox box in context.GetVisibleLayoutBoxes())
            {
                PermissionRangeStart start = box.AssociatedDocumentElement as PermissionRangeStart;
                PermissionRangeEnd end = box.AssociatedDocumentElement as PermissionRangeEnd;
                // Markers never join the shaded run; they only add brackets, and a run already in
                // progress continues across them.
                if (start != null || end != null)
                {
                    AnnotationMarkerLayoutBox markerBox = (AnnotationMarkerLayoutBox)box;
                    if (this.AnnotationBoxFilter(markerBox))
                    {
                        if (start != null)
                        {
                            this.AddRangeBracket(markerBox);
                        }
                        else if (end != null)
                        {
                            this.AddRangeBracket(markerBox);
                        }
                    }
                }
                else if (box is InlineLayoutBox)
                {
                    this.ProcessInlineLayoutBox((InlineLayoutBox)box);
                }
            }

            // Emits the run still pending after the last visible box; without this call the final
            // stretch of text would stay unshaded.
            Flush();
        }

        private void Flush()
        {
            if (inlineLayoutBoxes.Count == 0)
            {
                return;
            }

            // The first box decides for the whole run, because ProcessInlineLayoutBox admits only
            // boxes that agree with it on colorizing and colour.
            bool shouldColorize = this.Document.ShouldColorizePermissions(inlineLayoutBoxes[0].AssociatedInline);

            Brush brush;

            // Under enforcement the fill is the owner's enforced brush, whatever the region
            // colour.
            if (this.Document.ProtectionSettings.Enforce)
            {
                brush = currentContext.Presenter.Owner.EnforcedPermissionRangeBrush;
            }
            else
            {
                Color color = this.Document.GetPermissionRegionColor(inlineLayoutBoxes[0].AssociatedInline);
                brush = new SolidBrush(color);
            }

            // A run that should not be colorized is still emptied below, so no rectangle is drawn
            // for it.
            if (shouldColorize)
            {
                // The rectangle runs from the leftmost box to the furthest right edge and is as
                // tall as the tallest line height. All boxes share one line, so each yields that
                // line's top: a box top of 103 with line baseline 12 and box baseline 9 gives 103
                // - (12 - 9) = 100.
                float l = float.PositiveInfinity, t = float.PositiveInfinity;
                float width = 0, height = 0;

                foreach (InlineLayoutBox inlineBox in inlineLayoutBoxes)
                {
                    l = Math.Min(l, inlineBox.ControlBoundingRectangle.X);
                    t = inlineBox.ControlBoundingRectangle.Top - (inlineBox.LineInfo.BaselineOffset - inlineBox.BaselineOffset);
                    width = Math.Max(width, inlineBox.ControlBoundingRectangle.Right - l);
                    height = Math.Max(height, inlineBox.LineInfo.Height);
                }

                // Clearing the line lets the next box start a new run without the line check
                // forcing another flush.
                this.currentLineInfo = null;

                Rectangle borderRect = new Rectangle();
                borderRect.Width = width;
                borderRect.Height = height;
                borderRect.Fill = brush;

                Canvas.SetLeft(borderRect, l);
                Canvas.SetTop(borderRect, t);

                AddDecorationElement(borderRect);
            }

            inlineLayoutBoxes.Clear();
        }

        /// <summary>
        /// Adds a box to the pending run. It flushes first when the box is on another line,
        /// disagrees with the run's first box on whether to colorize, or has a different region
        /// colour. A line change skips the other checks, since that flush already empties the run.
        /// </summary>
        private void ProcessInlineLayoutBox(InlineLayoutBox inlineBox)
        {
            if (currentLineInfo != null && inlineBox.LineInfo != currentLineInfo)
            {
                Flush();
            }
            else if (inlineLayoutBoxes.Count > 0)
            {
                bool shouldColorizeCurrent = this.Document.ShouldColorizePermissions(inlineBox.AssociatedInline);
                bool shouldColorizeFirst = this.Document.ShouldColorizePermissions(inlineLayoutBoxes[0].AssociatedInline);

                if (shouldColorizeCurrent != shouldColorizeFirst)
                {
                    Flush();
                }
                else
                {
                    Color currentInlineColor = this.Document.GetPermissionRegionColor(inlineBox.AssociatedInline);
                    Color firstInlineColor = this.Document.GetPermissionRegionColor(inlineLayoutBoxes[0].AssociatedInline);

                    if(currentInlineColor != firstInlineColor)
                    {
                        Flush();
                    }
                }
            }

            // Set after any flush, so a new run records the line of its first box.
            currentLineInfo = inlineBox.LineInfo;
            inlineLayoutBoxes.Add(inlineBox);
        }

        /// <summary>
        /// Draws a 2 px bracket one line tall. For a start marker it sits at the left edge of the
        /// following inline with its ticks pointing right. For an end marker it sits at the right
        /// edge of the preceding inline with its ticks pointing left.
        /// </summary>
        protected void AddRangeBracket(AnnotationMarkerLayoutBox marker)
        {
            Brush brush = GetBrackeBrush(marker);

            InlineLayoutBox associatedBox = marker;
            Point topPoint;

            Point bottomPoint;

            if (marker.AssociatedAnnotationMarker is AnnotationRangeStart)
            {
                associatedBox = (InlineLayoutBox)DocumentStructure.DocumentStructureCollection.GetNextSiblingForDocumentElement(marker);
                // Subtracting the gap between the line's baseline offset and the box's own aligns
                // the top with the line top, so a shorter inline still gets a full-height bracket.
                topPoint = new Point(associatedBox.ControlBoundingRectangle.Left, associatedBox.ControlBoundingRectangle.Top - (associatedBox.LineInfo.BaselineOffset - associatedBox.BaselineOffset));
                bottomPoint = new Point(topPoint.X, topPoint.Y + associatedBox.LineInfo.Height);
            }
            else
            {
                associatedBox = (InlineLayoutBox)DocumentStructure.DocumentStructureCollection.GetPreviousSiblingForDocumentElement(marker);
                topPoint = new Point(associatedBox.ControlBoundingRectangle.Right, associatedBox.ControlBoundingRectangle.Top - (associatedBox.LineInfo.BaselineOffset - associatedBox.BaselineOffset));
                bottomPoint = new Point(topPoint.X, topPoint.Y + associatedBox.LineInfo.Height);
            }

            Polyline p = new Polyline();
            // Z-index 5 lifts the bracket above the shaded rectangles, which are given no z-index
            // here.
            Canvas.SetZIndex(p, 5);
            p.Stroke = brush;
            p.StrokeThickness = 2;
            if (marker.AssociatedAnnotationMarker is AnnotationRangeStart)
            {
                // The ticks extend 2 px toward the range content: right for a start, left for an
                // end.
                p.Points.Add(new Point(topPoint.X + 2, topPoint.Y));
                p.Points.Add(topPoint);
                p.Points.Add(bottomPoint);
                p.Points.Add(new Point(bottomPoint.X + 2, bottomPoint.Y));
            }
            else
            {
                p.Points.Add(new Point(topPoint.X - 2, topPoint.Y));
                p.Points.Add(topPoint);
                p.Points.Add(bottomPoint);
                p.Points.Add(new Point(bottomPoint.X - 2, bottomPoint.Y));
            }

            AddDecorationElement(p);
        }
    }
}
