/*
 * Draws strikethrough lines over the visible text. UpdateUIViewPortOverride walks the visible span
 * boxes in order and collects consecutive struck-through boxes in a pending list. It calls
 * FlushRectangles whenever the line segment changes, a box without strikethrough appears or the
 * text direction switches. FlushRectangles merges the pending boxes into rectangles, starting a
 * new rectangle whenever fore color, final font size or baseline alignment changes, and passes
 * each rectangle and its color to the line decoration provider. It then clears the list, which is
 * the only state the two methods share.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
namespace Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers
{
    public class StrikethroughTextDecorationUILayer : DecorationUILayerBase
    {
        /// <summary>
        /// Pending run of struck-through boxes. AddNextBlock fills it and FlushRectangles empties
        /// it.
        /// </summary>
        private List<SpanLayoutBox> strikethroughRectangles;
        /// <summary>
        /// Set to UnderlineTypes.Line in the constructor, so every strikethrough is drawn as a
        /// plain line whatever underline style the span has.
        /// </summary>
        private IUnderlineUIDecorationProvider decorationUIProvider;
        public override string Name
        {
            get
            {
                return DefaultUILayers.StrikethroughDecoration;
            }
        }
        public StrikethroughTextDecorationUILayer()
        {
            this.strikethroughRectangles = new List<SpanLayoutBox>();
            this.decorationUIProvider = UnderlineTypes.Line;
        }
        /// <summary>
        /// Thickness grows linearly with font size: 16 gives 1 and 24 gives 1.5.
        /// </summary>
        private static double GetStrikethroughHeightByFontSize(double fontSize)
        {
            return fontSize / 16;
        }
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            ParagraphLineSegmentInfo previousLineInfo = null;
            // Despite the name, this holds the direction of the previous box, not of a whole line.
            bool? previousLineIsRtl = null;
            foreach (SpanLayoutBox box in context.GetVisibleTextLayoutBoxes())
            {
                // Seeding from the first box makes its direction compare equal below, so the first
                // box is added without a needless flush.
                if (previousLineIsRtl == null)
                {
                    previousLineIsRtl = box.IsRtl;
                }
                // A change of line segment flushes the run, so one rectangle never spans two
                // lines.
                if (previousLineInfo != box.LineSegmentInfo)
                {
                    this.FlushRectangles(context);
                    previousLineInfo = box.LineSegmentInfo;
                }
                SpanProperties spanProperties = UIHelper.GetSpanUIProperties(context, box.AssociatedSpan);
                if (spanProperties.Strikethrough)
                {
                    // A box with the same direction as the previous one extends the run. A
                    // direction change flushes first, because LTR and RTL runs grow their
                    // rectangles in opposite directions.
                    if (box.IsRtl == previousLineIsRtl &&
                        previousLineIsRtl != null)
                    {
                        this.AddNextBlock(box);
                    }
                    else
                    {
                        this.FlushRectangles(context);
                        this.AddNextBlock(box);
                    }
                }
                else
                {
                    // A box without strikethrough ends the run, so the gap it covers is not
                    // bridged by a line.
                    this.FlushRectangles(context);
                }
                previousLineIsRtl = box.IsRtl;
            }
            // Emits the run still pending after the last visible box.
            this.FlushRectangles(context);
        }
        private void AddNextBlock(SpanLayoutBox spanBox)
        {
            this.strikethroughRectangles.Add(spanBox);
        }
        private void FlushRectangles(UILayerUpdateContext context)
        {
            if (this.strikethroughRectangles.Count == 0)
            {
                return;
            }
            // Seeds color, size and alignment from the first box, so the first iteration does not
            // split.
            SpanProperties strikethroughRectangleProperties = UIHelper.GetSpanUIProperties(context, this.strikethroughRectangles[0].AssociatedSpan);
            Color currentColor = strikethroughRectangleProperties.ForeColor;
            double currentFontSize = this.strikethroughRectangles[0].AssociatedSpan.CalculateFinalFontSize();
            BaselineAlignment currentBaselineAlignment = this.strikethroughRectangles[0].AssociatedSpan.BaselineAlignment;
            RectangleF strikethroughRectangle = RectangleF.Empty;
            Span currentSpan = null;
            float rightMostX = 0;
            foreach (SpanLayoutBox strikethroughRect in this.strikethroughRectangles)
            {
                RectangleF strikethroughControlBoundingRect = strikethroughRect.ControlBoundingRectangle;
                currentSpan = strikethroughRect.AssociatedSpan;
                strikethroughRectangleProperties = UIHelper.GetSpanUIProperties(context, currentSpan);
                // Any style difference emits the rectangle built so far and restarts with this
                // box's style.
                if (currentColor != strikethroughRectangleProperties.ForeColor ||
                    currentFontSize != currentSpan.CalculateFinalFontSize() ||
                    currentBaselineAlignment != currentSpan.BaselineAlignment)
                {
                    if (strikethroughRectangle != RectangleF.Empty)
                    {
                        UIElement decorationUI = this.decorationUIProvider.CreateDecorationUI(strikethroughRectangle, currentColor);
                        this.AddDecorationElement(decorationUI);
                        strikethroughRectangle = RectangleF.Empty;
                    }
                    currentColor = strikethroughRectangleProperties.ForeColor;
                    currentFontSize = currentSpan.CalculateFinalFontSize();
                    currentBaselineAlignment = currentSpan.BaselineAlignment;
                }
                // Starts a new rectangle from this box's bounds.
                if (strikethroughRectangle == RectangleF.Empty)
                {
                    if (strikethroughRect.IsRtl)
                    {
                        // RTL runs are anchored at the right edge of their first box.
                        rightMostX = strikethroughControlBoundingRect.Right;
                    }
                    strikethroughRectangle.X = strikethroughControlBoundingRect.X;
                    SizeF desiredSize = strikethroughRect.DesiredSize;
                    // Places the line at half the box height, scaled by SUBSCRIPT_FONT_SIZE_FACTOR
                    // for superscript. A desired height of 20 gives an offset of 10, or 10 times
                    // that factor for superscript.
                    float strikethroughOffset = desiredSize.Height / 2;
                    if (strikethroughRect.AssociatedSpan.BaselineAlignment == BaselineAlignment.Superscript)
                    {
                        strikethroughOffset = (strikethroughOffset * (float)Span.SUBSCRIPT_FONT_SIZE_FACTOR);
                    }
                    strikethroughRectangle.Y = strikethroughControlBoundingRect.Top + strikethroughOffset;
                    strikethroughRectangle.Width = strikethroughControlBoundingRect.Width;
                    strikethroughRectangle.Height = (float)GetStrikethroughHeightByFontSize(currentSpan.CalculateFinalFontSize());
                }
                else if (!strikethroughRect.IsRtl)
                {
                    // LTR boxes arrive left to right, so the width runs from the start X to this
                    // box's right edge.
                    strikethroughRectangle.Width = strikethroughControlBoundingRect.Right - strikethroughRectangle.X;
                }
                else
                {
                    // RTL boxes arrive moving left, so X moves to this box and the width is
                    // measured back to rightMostX. If the first box ends at 200 and this one
                    // starts at 150, X becomes 150 and the width becomes 50.
                    strikethroughRectangle.X = strikethroughControlBoundingRect.X;
                    strikethroughRectangle.Width = rightMostX - strikethroughControlBoundingRect.X;
                }
            }
            // Emits the last rectangle of the run.
            if (strikethroughRectangle != RectangleF.Empty)
            {
                UIElement decorationUI = this.decorationUIProvider.CreateDecorationUI(strikethroughRectangle, currentColor);
                this.AddDecorationElement(decorationUI);
            }
            // Empties the run so the next flush starts fresh.
            this.strikethroughRectangles.Clear();
        }
    }
}
