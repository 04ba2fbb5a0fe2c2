/*
 * Draws underlines under the visible text with the same batching as strikethrough. It also flushes
 * when a box switches between subscript and normal text, because subscript underlines are placed
 * lower. FlushRectangles picks one thickness from the largest font in the batch, then merges boxes
 * into rectangles and splits wherever the resolved color or underline provider changes. Each
 * provider builds its own UI element, and a null element is skipped.
 * GetUnderlineColorAndDecoration resolves both values per span: the color falls back to the fore
 * color when no underline color is set, and for spans that UIHelper.ShouldOverrideHyperlinkStyle
 * selects, style-sourced values are read from the paragraph style instead.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinControls.RichTextEditor.UI;
namespace Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers
{
    public class UnderlineTextDecorationUILayer : DecorationUILayerBase
    {
        /// <summary>
        /// Pending run of underlined boxes. AddNextBlock fills it and FlushRectangles empties it.
        /// </summary>
        private List<SpanLayoutBox> underlineRectangles;
        public override string Name
        {
            get
            {
                return DefaultUILayers.UnderlineDecoration;
            }
        }
        public UnderlineTextDecorationUILayer()
        {
            this.underlineRectangles = new List<SpanLayoutBox>();
        }
        /// <summary>
        /// Thickness is one sixteenth of the font size: 32 gives 2.
        /// </summary>
        private static double GetUnderlineHeightByFontSize(double fontSize)
        {
            return fontSize / 16;
        }
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            ParagraphLineSegmentInfo previousLineInfo = null;
            // Subscript state of the previous box. It is seeded from the first box, like the
            // direction.
            bool? previousLineSubscript = null;
            bool? previousLineIsRtl = null;
            foreach (SpanLayoutBox box in context.GetVisibleTextLayoutBoxes())
            {
                if (previousLineIsRtl == null)
                {
                    previousLineIsRtl = box.IsRtl;
                }
                bool boxSubscript = box.AssociatedSpan.BaselineAlignment == BaselineAlignment.Subscript;
                if (previousLineSubscript == null)
                {
                    previousLineSubscript = boxSubscript;
                }
                // Splitting on a subscript change keeps each batch to a single vertical placement
                // rule, because subscript rectangles are shifted down in FlushRectangles.
                if (previousLineInfo != box.LineSegmentInfo || previousLineSubscript.Value != boxSubscript)
                {
                    this.FlushRectangles(context);
                    previousLineInfo = box.LineSegmentInfo;
                    previousLineSubscript = boxSubscript;
                }
                SpanProperties spanProperties = UIHelper.GetSpanUIProperties(context, box.AssociatedSpan);
                // Any underline type other than None joins the run.
                if (spanProperties.UnderlineDecoration != UnderlineTypes.None)
                {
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
                    // A box without underline ends the run, so no line bridges it.
                    this.FlushRectangles(context);
                }
                previousLineIsRtl = box.IsRtl;
            }
            // Emits the run still pending after the last visible box.
            this.FlushRectangles(context);
        }
        private void AddNextBlock(SpanLayoutBox box)
        {
            this.underlineRectangles.Add(box);
        }
        private void GetUnderlineColorAndDecoration(UILayerUpdateContext context, Span span, out Color color, out IUnderlineUIDecorationProvider decoration)
        {
            SpanProperties spanUIProperties = UIHelper.GetSpanUIProperties(context, span);
            color = spanUIProperties.UnderlineColor;
            // A Default value source means no underline color was set, so the underline follows
            // the text color.
            if (spanUIProperties.GetStyleProperty(Span.UnderlineColorProperty).ValueSource == RadValueSource.Default)
            {
                color = spanUIProperties.ForeColor;
            }
            decoration = spanUIProperties.UnderlineDecoration;
            if (UIHelper.ShouldOverrideHyperlinkStyle(span))
            {
                // The cast throws if the parent is not a Paragraph. A null parent gives null,
                // which is checked below.
                Paragraph paragraph = (Paragraph)span.Parent;
                // Only a decoration that came from a style is replaced, with the paragraph style's
                // value. If that style yields no IUnderlineUIDecorationProvider, the property
                // default is used.
                if (spanUIProperties.GetStyleProperty(Span.UnderlineDecorationProperty).ValueSource == RadValueSource.Style)
                {
                    if (paragraph != null && paragraph.Style != null)
                    {
                        decoration = paragraph.Style.GetPropertyValue(Span.UnderlineDecorationProperty) as IUnderlineUIDecorationProvider;
                    }
                    if (decoration == null)
                    {
                        decoration = Span.UnderlineDecorationProperty.DefaultValue;
                    }
                }
                // Color is resolved in this order: the paragraph style's underline color, then its
                // fore color, then the underline color default.
                if (spanUIProperties.GetStyleProperty(Span.UnderlineColorProperty).ValueSource == RadValueSource.Style ||
                    spanUIProperties.GetStyleProperty(Span.ForeColorProperty).ValueSource == RadValueSource.Style)
                {
                    Color? nullableColor = null;
                    if (paragraph != null && paragraph.Style != null)
                    {
                        nullableColor = paragraph.Style.GetPropertyValue(Span.UnderlineColorProperty) as Color?;
                        if (nullableColor == null)
                        {
                            nullableColor = paragraph.Style.GetPropertyValue(Span.ForeColorProperty) as Color?;
                        }
                    }
                    if (nullableColor == null)
                    {
                        nullableColor = Span.UnderlineColorProperty.DefaultValue;
                    }
                    // If every source is null, the color keeps the value resolved before this
                    // branch.
                    if (nullableColor != null)
                    {
                        color = nullableColor.Value;
                    }
                }
            }
        }
        private void FlushRectangles(UILayerUpdateContext context)
        {
            if (this.underlineRectangles.Count == 0)
            {
                return;
            }
            // Every underline in the batch gets the thickness of its largest font. Spans of 16 and
            // 32 give 1 and 2, so all use 2.
            float maxUnderlineHeight = 0;
            foreach (SpanLayoutBox underlineRect in this.underlineRectangles)
            {
                Span currentSpan = underlineRect.AssociatedSpan;
                maxUnderlineHeight = Math.Max(maxUnderlineHeight, (float)GetUnderlineHeightByFontSize(currentSpan.CalculateFinalFontSize()));
            }
            Span first = this.underlineRectangles[0].AssociatedSpan;
            Color currentColor;
            IUnderlineUIDecorationProvider currentUnderlineType;
            // Seeds the style from the first box, so the first iteration does not split.
            GetUnderlineColorAndDecoration(context, first, out currentColor, out currentUnderlineType);
            RectangleF underlineRectangle = RectangleF.Empty;
            float rightMostX = 0;
            foreach (SpanLayoutBox underlineRect in this.underlineRectangles)
            {
                RectangleF underlineRectBounding = underlineRect.ControlBoundingRectangle;
                Span currentSpan = underlineRect.AssociatedSpan;
                Color spanColor;
                IUnderlineUIDecorationProvider spanTypeProvider;
                GetUnderlineColorAndDecoration(context, currentSpan, out spanColor, out spanTypeProvider);
                // Providers are compared by reference. A different provider instance starts a new
                // rectangle even if it draws the same style.
                if (currentColor != spanColor ||
                    currentUnderlineType != spanTypeProvider)
                {
                    if (underlineRectangle != RectangleF.Empty)
                    {
                        UIElement decorationUI = currentUnderlineType.CreateDecorationUI(underlineRectangle, currentColor);
                        // A provider may return no element, and then nothing is drawn for that
                        // rectangle.
                        if (decorationUI != null)
                        {
                            this.AddDecorationElement(decorationUI);
                        }
                        underlineRectangle = RectangleF.Empty;
                    }
                    currentColor = spanColor;
                    currentUnderlineType = spanTypeProvider;
                }
                if (underlineRectangle == RectangleF.Empty)
                {
                    if (underlineRect.IsRtl)
                    {
                        rightMostX = underlineRectBounding.Right;
                    }
                    underlineRectangle.X = underlineRectBounding.X;
                    // The line sits at the box's baseline offset from its top.
                    underlineRectangle.Y = underlineRectBounding.Top + underlineRect.BaselineOffset;
                    underlineRectangle.Width = underlineRectBounding.Width;
                    underlineRectangle.Height = maxUnderlineHeight;
                    if (currentSpan.BaselineAlignment == BaselineAlignment.Subscript)
                    {
                        // Subscript underlines drop by a sixth of the box height: a height of 18
                        // moves them down 3.
                        underlineRectangle.Y = underlineRectangle.Y + underlineRectBounding.Height / 6;
                    }
                }
                else if (!underlineRect.IsRtl)
                {
                    // LTR boxes arrive left to right, so the width is extended to this box's right
                    // edge.
                    underlineRectangle.Width = underlineRectBounding.Right - underlineRectangle.X;
                }
                else
                {
                    // RTL boxes arrive moving left, so X moves to this box and the width reaches
                    // back to the first box's right edge.
                    underlineRectangle.X = underlineRectBounding.X;
                    underlineRectangle.Width = rightMostX - underlineRectBounding.X;
                }
            }
            // Emits the last rectangle of the run.
            if (underlineRectangle != RectangleF.Empty)
            {
                UIElement decorationUI = currentUnderlineType.CreateDecorationUI(underlineRectangle, currentColor);
                if (decorationUI != null)
                {
                    this.AddDecorationElement(decorationUI);
                }
            }
            // Empties the run for the next flush.
            this.underlineRectangles.Clear();
        }
    }
}
