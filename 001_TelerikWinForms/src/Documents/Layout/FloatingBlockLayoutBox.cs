/*
 * Positions and measures floating blocks, such as floating images, within rich-text document
 * layout. FloatingBlockLayoutBox wraps the first layout box of the block's content and sizes
 * itself from that box; it is read-only, unsplittable and never turned into a layout element.
 * FloatingBlockPositionCalculator takes such a measured box and picks paged or flow handling from
 * the root document's layout mode. It builds a reference rectangle from the block's horizontal and
 * vertical RelativeFrom settings, places the block in it by offset or alignment, clamps it into
 * the available area, and then shifts it away from boxes already recorded in
 * measureContext.FloatingBoxesPositions. ClaculatePositionFromInline turns an inline's on-screen
 * position into paragraph-relative offsets for a new floating block.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.FloatingBlocks;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// Layout box for a floating block; its size and baseline come from the content's first layout
    /// box rather than from text runs, so it cannot be fragmented or line-broken like ordinary
    /// inline boxes.
    /// </summary>
    public class FloatingBlockLayoutBox : AnnotationMarkerLayoutBox
    {
        public override bool IsReadonly
        {
            get
            {
                return true;
            }
        }

        public override bool HasWidthAtTheEndOfLine
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Kept in step with CreateNewFragment, which throws, so line measurement must never try to
        /// split this box.
        /// </summary>
        public override bool IsSplittable
        {
            get
            {
                return false;
            }
        }

        protected override bool CanCreateLayoutBoxesFromContent
        {
            get { return false; }
        }

        /// <summary>
        /// The getter casts AssociatedDocumentElement, so it throws InvalidCastException if this
        /// box was associated with anything other than a FloatingBlock.
        /// </summary>
        public FloatingBlock AssociatedFloatingBlock
        {
            get
            {
                return (FloatingBlock)this.AssociatedDocumentElement;
            }
            set
            {
                this.AssociatedDocumentElement = value;
            }
        }

        /// <summary>
        /// Written only by MeasureOverride and left unchanged when the block has no content, so it
        /// stays 0 until a measure with content runs.
        /// </summary>
        private float baselineOffset;

        public override float BaselineOffset
        {
            get
            {
                return this.baselineOffset;
            }
        }

        /// <summary>
        /// The whole floating block counts as exactly one document position, whatever its content
        /// holds.
        /// </summary>
        public override int PositionsCountInBox
        {
            get
            {
                return 1;
            }
        }

        public override bool HasVisualRepresentation
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Gets or sets the position of the floating block when it was created as a floating block for an inline image. Otherwise its default value is Empty.
        /// </summary>
        internal PointF InlinePoistion
        {
            get;
            set;
        }

        /// <summary>
        /// Looked up again on every access, so it follows changes to the block's content; null when
        /// the block has no content, and every user below checks for that.
        /// </summary>
        internal LayoutBox ContentBox
        {
            get
            {
                if (this.AssociatedFloatingBlock.Content != null)
                {
                    return this.AssociatedFloatingBlock.Content.FirstLayoutBox;
                }

                return null;
            }
        }

        public FloatingBlockLayoutBox(DocumentElement parentElement, DocumentStructureCollection collection)
            : base(parentElement, collection)
        {
        }

        /// <summary>
        /// Floating blocks get no layout element of their own; any caller reaching this gets
        /// NotSupportedException.
        /// </summary>
        public override LayoutElement CreateLayoutElement()
        {
            throw new NotSupportedException();
        }

        public override string ToString()
        {
            return "\"" + this.AssociatedFloatingBlock.ToString() + "\"";
        }

        public override LayoutBox CreateNewFragment(float availableWidth, bool isFirstBoxInLine)
        {
            // This is not possible here. FloatingBlocks are handled in a more special way in the line measurements
            throw new InvalidOperationException("FloatingBlock cannot be split!");
        }

        /// <summary>
        /// Measurement is fully delegated to the content box, and with no content the box takes no
        /// space at all.
        /// </summary>
        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            if (this.ContentBox == null)
            {
                return SizeF.Empty;
            }

            // The content box is re-parented to this box before measuring, so its layout hangs
            // under this floating box whatever it was attached to before.
            this.ContentBox.SetParent(this);
            this.ContentBox.Measure(availableSize);

            // The baseline is the full content height, so the block's bottom edge sits on the
            // line's baseline; e.g. content measured at 120x80 gives a desired size of 120x80 and
            // a baseline offset of 80.
            this.baselineOffset = this.ContentBox.DesiredSize.Height;
            return this.ContentBox.DesiredSize;
        }

        /// <summary>
        /// The base arrangement runs first and its size is what is returned; the content then fills
        /// the whole final size from this box's origin.
        /// </summary>
        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            SizeF size = base.ArrangeOverride(finalSize);

            // The content box is arranged only when the block has content, as in measure.
            if (this.ContentBox != null)
            {
                this.ContentBox.Arrange(new RectangleF(PointF.Empty, finalSize));
            }

            return size;
        }

        /// <summary>
        /// Re-attaches the content box to this box before the base notification, so anything
        /// reacting to the parent change already sees the content under this box.
        /// </summary>
        protected override void OnParentChanged()
        {
            if (this.ContentBox != null)
            {
                this.ContentBox.SetParent(this);
            }
            base.OnParentChanged();
        }

        protected override void OnElementStructureChanging()
        {
            base.OnElementStructureChanging();
            if (this.Parent != null && this.Parent.Parent != null) // The parent is row and the parent of the row is table (if any)
            {
                // Forces the grandparent to re-measure, so the surrounding layout is redone around
                // the changed floating block.
                this.Parent.Parent.InvalidateMeasure(true);
            }
        }
    }

    /// <summary>
    /// Stateless helpers that compute where a measured floating box goes; they read the box's
    /// DesiredSize, so the box must be measured first.
    /// </summary>
    internal static class FloatingBlockPositionCalculator
    {
        #region Public Interface

        /// <summary>
        /// Any layout mode other than Paged uses the flow calculation; the root document of
        /// parentBox is dereferenced, so parentBox must belong to a document.
        /// </summary>
        public static PointF CalculateFloatingBlockPosition(FloatingBlockLayoutBox floatingBox, PointF containingParagprahPosition, LayoutBox parentBox, BlockContainerLayoutBoxMeasureContext measureContext)
        {
            RadDocument document = parentBox.GetRootDocument();
            if (document.LayoutMode == DocumentLayoutMode.Paged)
            {
                return CalculateFloatingBlockPositionInPagedMode(floatingBox, containingParagprahPosition, parentBox, measureContext);
            }
            else
            {
                return CalculateFloatingBlockPositionInFlowMode(floatingBox, containingParagprahPosition, parentBox, measureContext);
            }
        }

        #endregion

        #region Implementation

        /// <summary>
        /// Order matters: the rectangle is clamped into the page first and only then moved away
        /// from other floating boxes, which clamps again only when no free spot is found. The
        /// reference rectangle uses the section's page size, while clamping uses
        /// measureContext.ContainerSize.
        /// </summary>
        private static PointF CalculateFloatingBlockPositionInPagedMode(FloatingBlockLayoutBox floatingBox, PointF containingParagprahPosition, LayoutBox parentBox, BlockContainerLayoutBoxMeasureContext measureContext)
        {
            RectangleF relativeFromRect = FloatingBlockPositionCalculator.GetRelativeFromRect(floatingBox, containingParagprahPosition, parentBox, measureContext);

            SizeF pageSize = measureContext.ContainerSize;
            RectangleF desiredRect = FloatingBlockPositionCalculator.GetDesiredReactangle(floatingBox, relativeFromRect);

            desiredRect = FloatingBlockPositionCalculator.FitInPageRectangle(desiredRect, pageSize);
            desiredRect = FloatingBlockPositionCalculator.AdjustPosition(floatingBox, desiredRect, pageSize, measureContext);
            return desiredRect.Location;
        }

        /// <summary>
        /// Uses the available size for both clamping and overlap avoidance, since flow mode has no
        /// fixed page.
        /// </summary>
        private static PointF CalculateFloatingBlockPositionInFlowMode(FloatingBlockLayoutBox floatingBox, PointF containingParagprahPosition, LayoutBox parentBox, BlockContainerLayoutBoxMeasureContext measureContext)
        {
            RectangleF relativeFromRect = FloatingBlockPositionCalculator.GetRelativeFromRectInFlowMode(floatingBox, containingParagprahPosition, parentBox, measureContext);
            RectangleF desiredRect = FloatingBlockPositionCalculator.GetDesiredReactangleInFlowMode(floatingBox, relativeFromRect);

            desiredRect = FloatingBlockPositionCalculator.FitInPageRectangle(desiredRect, measureContext.AvailableSize);
            desiredRect = FloatingBlockPositionCalculator.AdjustPosition(floatingBox, desiredRect, measureContext.AvailableSize, measureContext);
            return desiredRect.Location;
        }

        /// <summary>
        /// Keeps the rectangle inside (0,0)-(pageSize), right and bottom edges first, then left and
        /// top. E.g. page width 600 and block width 200 at X=500 gives min(500,400)=400, then
        /// max(400,0)=400. A block wider than the page gets min(X,-100) for width 700 and then 0,
        /// so oversized blocks are pinned to the left or top edge.
        /// </summary>
        private static RectangleF FitInPageRectangle(RectangleF desiredRect, SizeF pageSize)
        {
            desiredRect.X = Math.Min(desiredRect.X, pageSize.Width - desiredRect.Width);
            desiredRect.X = Math.Max(desiredRect.X, 0);

            desiredRect.Y = Math.Min(desiredRect.Y, pageSize.Height - desiredRect.Height);
            desiredRect.Y = Math.Max(desiredRect.Y, 0);

            return desiredRect;
        }

        /// <summary>
        /// A block that allows overlap only avoids boxes that do not allow overlap; a block that
        /// does not allow overlap avoids every recorded box. Each rectangle is the box's recorded
        /// position plus its DesiredSize.
        /// </summary>
        private static RectangleF AdjustPosition(FloatingBlockLayoutBox floatingBox, RectangleF desiredRect, SizeF pageSize, BlockContainerLayoutBoxMeasureContext measureContext)
        {
            List<RectangleF> floatingRectangles;
            if (floatingBox.AssociatedFloatingBlock.AllowOverlap)
            {
                floatingRectangles = measureContext.FloatingBoxesPositions.Keys.Where(box => box.AssociatedFloatingBlock.AllowOverlap == false)
                                                                      .Select(box => new RectangleF(measureContext.FloatingBoxesPositions[box], box.DesiredSize))
                                                                      .ToList();
            }
            else
            {
                floatingRectangles = measureContext.FloatingBoxesPositions.Select(pair => new RectangleF(pair.Value, pair.Key.DesiredSize)).ToList();
            }

            return FloatingBlockPositionCalculator.AdjustPositionToOtherBoxes(desiredRect, pageSize, floatingRectangles);
        }

        /// <summary>
        /// When the rectangle hits any other floating rectangle, the search tries candidate points
        /// built from other rectangles' bottoms and right edges, ordered so the smallest Y is
        /// preferred and then the smallest X.
        /// </summary>
        private static RectangleF AdjustPositionToOtherBoxes(RectangleF desiredRect, SizeF pageSize, List<RectangleF> floatingRectangles)
        {
            float MIN_RECTANGLE_GAP = DocumentDefaultSettings.MIN_RECTANGLE_GAP;
            bool isAnyFloatingRectangleIntersect = floatingRectangles.Any(rect => rect.IntersectsWith(desiredRect));
            if (isAnyFloatingRectangleIntersect)
            {
                // Kept so the horizontal position can be restored when the search fails.
                float origanlX = desiredRect.X;

                //we found new position with as small y as possible
                List<float> rightFromRectRightPoints = floatingRectangles.Select(r => r.Right).Where(r => r >= desiredRect.X).ToList();

                //this is needed so i can use it as a "stop code"
                rightFromRectRightPoints.Add(desiredRect.X);
                // Ascending order makes the inner loop try the leftmost candidate first, beginning
                // from the original X itself.
                rightFromRectRightPoints.Sort();

                //this is needed so i can use it as a "stop code"
                List<float> floatingRectangleTopPoints = floatingRectangles.Select(r => r.Bottom).Where(b => b >= desiredRect.Y).ToList();

                // The original Y is a candidate too, so a spot beside the obstacles on the same
                // row is tried before moving below them.
                floatingRectangleTopPoints.Add(desiredRect.Y);
                floatingRectangleTopPoints.Sort();

                // The page rectangle grows by twice the gap, because every candidate is shifted by
                // the gap and would otherwise fail containment at the edges.
                RectangleF pageRect = new RectangleF(PointF.Empty, pageSize);
                pageRect.Width += 2 * MIN_RECTANGLE_GAP;
                pageRect.Height += 2 * MIN_RECTANGLE_GAP;

                bool foundFittingRect = false;

                // Example: desired (100,50,80,40) and one obstacle (90,40,60,60) give Ys [50,100]
                // and Xs [100,150]. (100+gap,50+gap) still hits the obstacle, so (150+gap,50+gap)
                // is taken if it fits the page.
                foreach (float floatingRectangleTop in floatingRectangleTopPoints)
                {
                    foreach (float rightFromRectRightPoint in rightFromRectRightPoints)
                    {
                        //Slightly move the point so the new rectangle does not overlap
                        desiredRect.X = rightFromRectRightPoint + MIN_RECTANGLE_GAP;
                        // The gap is added even to the original X and Y, so an accepted spot is
                        // always offset by the gap from the point it was built from.
                        desiredRect.Y = floatingRectangleTop + MIN_RECTANGLE_GAP;

                        //Slightly increase the bounds of the page so the new rectangle does not overlap
                        if (pageRect.Contains(desiredRect) && floatingRectangles.Any(rect => rect.IntersectsWith(desiredRect)) == false)
                        {
                            foundFittingRect = true;
                            break;
                        }
                    }

                    if (foundFittingRect)
                    {
                        break;
                    }
                }

                // Only X is restored; Y keeps the last candidate tried, the largest bottom plus
                // the gap, and the clamp then pulls the rectangle back inside the page, where it
                // may still overlap.
                if (foundFittingRect == false)
                {
                    desiredRect.X = origanlX;
                    desiredRect = FloatingBlockPositionCalculator.FitInPageRectangle(desiredRect, pageSize);
                }
            }

            return desiredRect;
        }

        /// <summary>
        /// Paged placement: X and Y are resolved separately against the reference rectangle, and
        /// the size is the box's measured DesiredSize.
        /// </summary>
        private static RectangleF GetDesiredReactangle(FloatingBlockLayoutBox floatingBox, RectangleF relativeFromRect)
        {
            float desiredX = FloatingBlockPositionCalculator.GetDesiredX(floatingBox, relativeFromRect);
            float desiredY = FloatingBlockPositionCalculator.GetDesiredY(floatingBox, relativeFromRect);

            return new RectangleF(desiredX, desiredY, floatingBox.DesiredSize.Width, floatingBox.DesiredSize.Height);
        }

        /// <summary>
        /// Same as the paged version, except that Y follows the flow rules, which ignore vertical
        /// alignment.
        /// </summary>
        private static RectangleF GetDesiredReactangleInFlowMode(FloatingBlockLayoutBox floatingBox, RectangleF relativeFromRect)
        {
            float desiredX = FloatingBlockPositionCalculator.GetDesiredX(floatingBox, relativeFromRect);
            float desiredY = FloatingBlockPositionCalculator.GetDesiredYInFlowMode(floatingBox, relativeFromRect);

            return new RectangleF(desiredX, desiredY, floatingBox.DesiredSize.Width, floatingBox.DesiredSize.Height);
        }

        /// <summary>
        /// In paged mode the reference rectangle comes from the section's actual page size and
        /// margins. Any parent that is not a section uses the container size with zero margins, so
        /// Margin and Page then give the same rectangle.
        /// </summary>
        private static RectangleF GetRelativeFromRect(FloatingBlockLayoutBox floatingBox, PointF containingParagprahPosition, LayoutBox parentBox, BlockContainerLayoutBoxMeasureContext measureContext)
        {
            RectangleF relativeFromRect = new RectangleF();
            SectionLayoutBox sectionParent = parentBox as SectionLayoutBox;
            SizeF pageSize;
            Padding margins;
            if (sectionParent != null)
            {
                pageSize = sectionParent.AssociatedSection.ActualPageSize;
                margins = sectionParent.AssociatedSection.ActualPageMargin;
            }
            else
            {
                pageSize = measureContext.ContainerSize;
                margins = new Padding();
            }

            switch (floatingBox.AssociatedFloatingBlock.HorizontalPosition.RelativeFrom)
            {
                // Paragraph is handled like Margin horizontally; e.g. page width 816 with 96 left
                // and right margins gives X=96 and width 624.
                case HorizontalRelativeFrom.Paragraph:
                case HorizontalRelativeFrom.Margin:
                    relativeFromRect.X = margins.Left;
                    relativeFromRect.Width = pageSize.Width - margins.Horizontal;
                    break;
                case HorizontalRelativeFrom.Page:
                    relativeFromRect.X = 0;
                    relativeFromRect.Width = pageSize.Width;
                    break;
                case HorizontalRelativeFrom.LeftMargin:
                    relativeFromRect.X = 0;
                    relativeFromRect.Width = margins.Left;
                    break;
                // E.g. with the same page, RightMargin gives X=720 and width 96.
                case HorizontalRelativeFrom.RightMargin:
                    relativeFromRect.X = pageSize.Width - margins.Right;
                    relativeFromRect.Width = margins.Right;
                    break;
                default:
                    throw new NotImplementedException("Unimplemented HorizontalRelativeFrom position");
            }

            switch (floatingBox.AssociatedFloatingBlock.VerticalPosition.RelativeFrom)
            {
                // Paragraph gives a zero-height band at the paragraph's top, so Center and Bottom
                // alignment place the block above that line.
                case VerticalRelativeFrom.Paragraph:
                    relativeFromRect.Y = containingParagprahPosition.Y;
                    relativeFromRect.Height = 0;
                    break;
                case VerticalRelativeFrom.Page:
                    relativeFromRect.Y = 0;
                    relativeFromRect.Height = pageSize.Height;
                    break;
                case VerticalRelativeFrom.Margin:
                    relativeFromRect.Y = margins.Top;
                    relativeFromRect.Height = pageSize.Height - margins.Vertical;
                    break;
                case VerticalRelativeFrom.TopMargin:
                    relativeFromRect.Y = 0;
                    relativeFromRect.Height = margins.Top;
                    break;
                case VerticalRelativeFrom.BottomMargin:
                    relativeFromRect.Y = pageSize.Height - margins.Bottom;
                    relativeFromRect.Height = margins.Bottom;
                    break;
                default:
                    throw new NotImplementedException("Unimplemented VerticalRelativeFrom position");
            }

            return relativeFromRect;
        }

        /// <summary>
        /// Flow mode uses the available size and the document's FlowModePadding as margins.
        /// Paragraph is taken horizontally from the paragraph's own X with zero width.
        /// </summary>
        private static RectangleF GetRelativeFromRectInFlowMode(FloatingBlockLayoutBox floatingBox, PointF containingParagprahPosition, LayoutBox parentBox, BlockContainerLayoutBoxMeasureContext measureContext)
        {
            RectangleF relativeFromRect = new RectangleF();

            SectionLayoutBox sectionParent = parentBox as SectionLayoutBox;
            SizeF pageSize;
            Padding margins;
            if (sectionParent != null)
            {
                pageSize = measureContext.AvailableSize;

                RadDocument rootDocument = sectionParent.GetRootDocument();
                // A section with no root document falls back to zero margins.
                margins = rootDocument != null ? rootDocument.FlowModePadding : new Padding();
            }
            else
            {
                pageSize = measureContext.ContainerSize;
                margins = new Padding();
            }

            switch (floatingBox.AssociatedFloatingBlock.HorizontalPosition.RelativeFrom)
            {
                case HorizontalRelativeFrom.Paragraph:
                    relativeFromRect.X = containingParagprahPosition.X;
                    relativeFromRect.Width = 0;
                    break;
                case HorizontalRelativeFrom.Page:
                    relativeFromRect.X = 0;
                    relativeFromRect.Width = pageSize.Width;
                    break;
                case HorizontalRelativeFrom.Margin:
                    relativeFromRect.X = margins.Left;
                    relativeFromRect.Width = pageSize.Width - margins.Horizontal;
                    break;
                case HorizontalRelativeFrom.LeftMargin:
                    relativeFromRect.X = 0;
                    relativeFromRect.Width = margins.Left;
                    break;
                case HorizontalRelativeFrom.RightMargin:
                    relativeFromRect.X = pageSize.Width - margins.Right;
                    relativeFromRect.Width = margins.Right;
                    break;
                default:
                    throw new NotImplementedException("Unimplemented HorizontalRelativeFrom position");
            }

            // Vertically, flow mode always anchors to the paragraph's top, whatever
            // VerticalRelativeFrom says.
            relativeFromRect.Y = containingParagprahPosition.Y;
            relativeFromRect.Height = 0;

            return relativeFromRect;
        }

        /// <summary>
        /// Offset is added to the reference X. Alignment works inside the reference width, e.g. X
        /// 96, width 624, block 200: Center gives 96+(624-200)/2=308 and Right gives 720-200=520.
        /// With a zero-width Paragraph reference, Center gives X minus half the block width.
        /// </summary>
        private static float GetDesiredX(FloatingBlockLayoutBox floatingBox, RectangleF relativeFromRect)
        {
            float desiredX;
            switch (floatingBox.AssociatedFloatingBlock.HorizontalPosition.ValueType)
            {
                case PositionValueType.Offset:
                    desiredX = relativeFromRect.X + (float)floatingBox.AssociatedFloatingBlock.HorizontalPosition.Offset;
                    break;
                case PositionValueType.Alignment:
                    switch (floatingBox.AssociatedFloatingBlock.HorizontalPosition.Alignment)
                    {
                        case RadHorizontalAlignment.Left:
                            desiredX = relativeFromRect.X;
                            break;
                        case RadHorizontalAlignment.Center:
                            desiredX = relativeFromRect.X + (relativeFromRect.Width - floatingBox.DesiredSize.Width) / 2;
                            break;
                        case RadHorizontalAlignment.Right:
                            desiredX = relativeFromRect.Right - floatingBox.DesiredSize.Width;
                            break;
                        default:
                            throw new NotImplementedException("Unimplemented HorizontalRelativeFrom position");
                    }
                    break;
                default:
                    throw new NotImplementedException("Unimplemented HorizontalRelativeFrom position");
            }

            return desiredX;
        }

        /// <summary>
        /// Mirrors GetDesiredX on the vertical axis, using the reference rectangle's Y and Height
        /// and the block's desired height.
        /// </summary>
        private static float GetDesiredY(FloatingBlockLayoutBox floatingBox, RectangleF relativeFromRect)
        {
            float desiredY;
            switch (floatingBox.AssociatedFloatingBlock.VerticalPosition.ValueType)
            {
                case PositionValueType.Offset:
                    desiredY = relativeFromRect.Y + (float)floatingBox.AssociatedFloatingBlock.VerticalPosition.Offset;
                    break;
                case PositionValueType.Alignment:
                    switch (floatingBox.AssociatedFloatingBlock.VerticalPosition.Alignment)
                    {
                        case RadVerticalAlignment.Top:
                            desiredY = relativeFromRect.Y;
                            break;
                        case RadVerticalAlignment.Center:
                            desiredY = relativeFromRect.Y + (relativeFromRect.Height - floatingBox.DesiredSize.Height) / 2;
                            break;
                        case RadVerticalAlignment.Bottom:
                            desiredY = relativeFromRect.Bottom - floatingBox.DesiredSize.Height;
                            break;
                        default:
                            throw new NotImplementedException("Unimplemented VerticalRelativeFrom position");
                    }
                    break;
                default:
                    throw new NotImplementedException("Unimplemented VerticalRelativeFrom position");
            }

            return desiredY;
        }

        /// <summary>
        /// Starts from the paragraph top plus the block's effective top margin. Only a
        /// paragraph-relative offset replaces it; alignment settings are not used.
        /// </summary>
        private static float GetDesiredYInFlowMode(FloatingBlockLayoutBox floatingBox, RectangleF relativeFromRect)
        {
            FloatingBlockVerticalPosition position = floatingBox.AssociatedFloatingBlock.VerticalPosition;

            float topWithMargin = (float)(relativeFromRect.Y + floatingBox.AssociatedFloatingBlock.EffectiveMargin.Top);
            float desiredY = topWithMargin;
            if (position.ValueType == PositionValueType.Offset &&
                position.RelativeFrom == VerticalRelativeFrom.Paragraph)
            {
                desiredY = relativeFromRect.Y + (float)floatingBox.AssociatedFloatingBlock.VerticalPosition.Offset;
            }

            //the flotaing element affects layout so should position it after the bottom of the paragraph
            if (floatingBox.AssociatedFloatingBlock.AffectsLayout)
            {
                // A block that affects layout is never placed above the paragraph top plus its
                // margin. E.g. Y 300, top margin 10, offset -50 gives 250, raised to
                // max(310,250)=310.
                desiredY = Math.Max(topWithMargin, desiredY);
            }

            return desiredY;
        }

        #endregion

        /// <summary>
        /// The inline and its parent must already have first layout boxes, since their bounding
        /// rectangles are read directly. E.g. an inline at (250,400) in a paragraph at (100,380)
        /// gives paragraph-relative offsets of 150 and 20.
        /// </summary>
        internal static void ClaculatePositionFromInline(Model.Inline selectedInline, FloatingBlock newImageBlock)
        {
            RectangleF relative = selectedInline.FirstLayoutBox.ControlBoundingRectangle;
            RectangleF parentRect = selectedInline.Parent.FirstLayoutBox.ControlBoundingRectangle;

            newImageBlock.HorizontalPosition = new FloatingBlockHorizontalPosition(HorizontalRelativeFrom.Paragraph, relative.Left - parentRect.Left);
            newImageBlock.VerticalPosition = new FloatingBlockVerticalPosition(VerticalRelativeFrom.Paragraph, relative.Top - parentRect.Top);
        }
    }
}
