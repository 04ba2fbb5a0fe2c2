/*
 * Draws list bullets and numbers beside list paragraphs. For each visible paragraph box that is
 * the paragraph's first box and belongs to a list, it builds a text block from the list manager's
 * bullet text, style and measured size. The block is placed at the paragraph's start edge, left
 * for left-to-right and right otherwise, and aligned vertically to the baseline of the first line,
 * then added as a decoration element. The box used for alignment is found by skipping annotation
 * markers and floating blocks. When the bullet style has an underline or strikethrough, a separate
 * line element is drawn across the bullet's width.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.TextBlocks;
using Telerik.WinForms.Documents.UI.TextDecorations;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.UI.Layers.ParagraphDecorationLayers
{
    public class DocumentListDecoration : DecorationUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.DocumentListDecoration;
            }
        }

        /// <summary>
        /// Converts a font size into the thickness of the bullet's underline and strikethrough
        /// lines: a size of 16 gives 1, and 24 gives 1.5.
        /// </summary>
        internal static double GetLineHeightByFontSize(double fontSize)
        {
            return fontSize / 16;
        }

        /// <summary>
        /// The paragraph must belong to a list; Guard throws if its list id does not resolve to a
        /// list. The temporary span only carries the bullet style properties copied from the list
        /// manager, so the text block is styled the same way as the bullet.
        /// </summary>
        public void CreateNewBullet(ParagraphLayoutBox paragraphBox, UILayerUpdateContext context)
        {
            Paragraph paragraph = paragraphBox.AssociatedParagraph;

            ListManager listManager = this.Document.ListManager;
            DocumentList list = listManager.GetDocumentListById(paragraph.ListId);
            Guard.ThrowExceptionIfNull(list, "Paragraph is not in a list");

            SpanProperties bulletSpanProperties = listManager.GetBulletStyleProperties(paragraph);
            BoxMeasurementInfo bulletMeasurement = listManager.GetListItemBoxMeasurementInfo(paragraph);
            string bulletText = listManager.GetBulletText(paragraph);
            var bulletSpan = new Span(bulletText);
            bulletSpan.Properties.CopyPropertiesFrom(bulletSpanProperties);

            IRadTextBlock bulletText2 = context.UIRegistry.CreateTextBlock();
            UIHelper.ApplySpanStyle(bulletText2, bulletSpan, (SpanLayoutBox)bulletSpan.FirstLayoutBox, null);
            bulletText2.Text = listManager.GetBulletText(paragraph);
            bulletText2.Width = bulletMeasurement.Size.Width;
            bulletText2.Height = bulletMeasurement.Size.Height;

            InlineLayoutBox paragraphFirstInlineBox = this.GetBoxToBeAnchoredTo(paragraphBox);

            // Walks forward from the anchor box past any floating block boxes, so the baseline
            // comes from an inline box that is not floating. The position is disposed once that
            // box is found.
            using (DocumentPosition position = new DocumentPosition(this.Document))
            {
                position.MoveToInline(paragraphFirstInlineBox, 0);

                while (position.GetCurrentInlineBox() is FloatingBlockLayoutBox)
                {
                    position.MoveToNext();
                }

                paragraphFirstInlineBox = position.GetCurrentInlineBox();
            }

            RectangleF paragraphControlRectangle = paragraphBox.ControlBoundingRectangle;
            float lineHeight = (float)DocumentListDecoration.GetLineHeightByFontSize(bulletSpan.CalculateFinalFontSize());

            double left = this.GetLeftForBullet(paragraphBox, bulletMeasurement.Size.Width);

            // Top is the paragraph top plus its spacing before, pushed down by how far the line's
            // baseline sits below the bullet's own baseline, so the two share a baseline. For
            // example, a line baseline of 14 and a bullet baseline of 10 move the bullet down 4. A
            // bullet with a deeper baseline is not moved up, because the difference is clamped at
            // 0.
            double top = paragraphControlRectangle.Y + paragraphBox.ActualSpacingBefore + Math.Max(0, paragraphFirstInlineBox.LineInfo.BaselineOffset - bulletMeasurement.BaselineOffset);

            UIHelper.SetTextBlockPosition(bulletText2, left, top);
            this.AddDecorationElement(bulletText2.GetUIElement());


            // The underline starts at the text block's baseline, matches the bullet's width, and
            // is lineHeight thick.
            if (bulletSpanProperties.UnderlineDecoration.GetType() != typeof(NoneLineDecoration))
            {
                RectangleF underlineBounds = RectangleF.Empty;
                underlineBounds.X = (float)left;
                underlineBounds.Y = (float)top + (float)bulletText2.GetBaselineOffset();
                underlineBounds.Width = bulletMeasurement.Size.Width;
                underlineBounds.Height = lineHeight;

                Color underlineColor = bulletSpanProperties.UnderlineColor;
                // When the underline color has no explicitly set value (its value source is
                // Default), the underline uses the bullet's fore color instead.
                if (bulletSpanProperties.GetStyleProperty(Span.UnderlineColorProperty).ValueSource == RadValueSource.Default)
                {
                    underlineColor = bulletSpanProperties.ForeColor;
                }
                UIElement underlineElement = bulletSpanProperties.UnderlineDecoration.CreateDecorationUI(underlineBounds, underlineColor);
                this.AddDecorationElement(underlineElement);
            }

            // Strikethrough is always drawn as a plain line at half the bullet height. For
            // superscript bullets, that midpoint is scaled by the span's script font size factor.
            if (bulletSpanProperties.Strikethrough)
            {
                LineDecoration strikethrough = UnderlineTypes.Line;
                RectangleF strikethroughBounds = RectangleF.Empty;
                strikethroughBounds.X = (float)left;
                float nonSuperScriptY = bulletMeasurement.Size.Height / 2;
                float y = bulletSpan.BaselineAlignment == BaselineAlignment.Superscript ? nonSuperScriptY * (float)Span.SUBSCRIPT_FONT_SIZE_FACTOR : nonSuperScriptY;
                strikethroughBounds.Y = (float)top + y;
                strikethroughBounds.Width = bulletMeasurement.Size.Width;
                strikethroughBounds.Height = lineHeight;

                UIElement strikethroughElement = strikethrough.CreateDecorationUI(strikethroughBounds, bulletSpanProperties.ForeColor);
                this.AddDecorationElement(strikethroughElement);
            }
        }

        /// <summary>
        /// Finds the box at the start edge of the paragraph's first line. Annotation markers at the
        /// start are skipped to reach the first real inline box; if only markers exist, it falls
        /// back to the first child. It then scans the siblings that share that box's line info,
        /// stepping over markers, and keeps the one with the smallest left edge for left-to-right
        /// paragraphs or the largest left edge otherwise.
        /// </summary>
        private InlineLayoutBox GetBoxToBeAnchoredTo(ParagraphLayoutBox paragraphBox)
        {
            InlineLayoutBox paragraphFirstInlineBox = (InlineLayoutBox)paragraphBox.ChildLayoutBoxes.First;

            while (paragraphFirstInlineBox is AnnotationMarkerLayoutBox)
            {
                paragraphFirstInlineBox = DocumentStructureCollection.GetNextSibling(paragraphFirstInlineBox) as InlineLayoutBox;
            }

            if (paragraphFirstInlineBox == null)
            {
                paragraphFirstInlineBox = (InlineLayoutBox)paragraphBox.ChildLayoutBoxes.First;
            }

            ParagraphLineInfo info = paragraphFirstInlineBox.LineInfo;
            InlineLayoutBox leftMostInlineBox = paragraphFirstInlineBox;

            if (!paragraphBox.IsRtl)
            {
                float leftMostLocation = float.MaxValue;
                while (paragraphFirstInlineBox != null && (paragraphFirstInlineBox is AnnotationMarkerLayoutBox || paragraphFirstInlineBox.LineInfo == info))
                {
                    if (!(paragraphFirstInlineBox is AnnotationMarkerLayoutBox) && paragraphFirstInlineBox.ControlBoundingRectangle.Left < leftMostLocation)
                    {
                        leftMostLocation = paragraphFirstInlineBox.ControlBoundingRectangle.Left;
                        leftMostInlineBox = paragraphFirstInlineBox;
                    }
                    paragraphFirstInlineBox = DocumentStructureCollection.GetNextSibling(paragraphFirstInlineBox) as InlineLayoutBox;
                }
            }
            else
            {
                float rightMostLocation = float.MinValue;
                while (paragraphFirstInlineBox != null && (paragraphFirstInlineBox is AnnotationMarkerLayoutBox || paragraphFirstInlineBox.LineInfo == info))
                {
                    if (!(paragraphFirstInlineBox is AnnotationMarkerLayoutBox) && paragraphFirstInlineBox.ControlBoundingRectangle.Left > rightMostLocation)
                    {
                        rightMostLocation = paragraphFirstInlineBox.ControlBoundingRectangle.Left;
                        leftMostInlineBox = paragraphFirstInlineBox;
                    }
                    paragraphFirstInlineBox = DocumentStructureCollection.GetNextSibling(paragraphFirstInlineBox) as InlineLayoutBox;
                }
            }
            return leftMostInlineBox;
        }

        /// <summary>
        /// Positive first-line indents shift the bullet, while negative (hanging) indents count as
        /// 0. Left-to-right adds the indent to the left edge. Right-to-left subtracts both the
        /// indent and the bullet width from the right edge, so a right edge of 500, an indent of 20
        /// and a width of 15 give 465.
        /// </summary>
        private double GetLeftForBullet(ParagraphLayoutBox paragraphBox, double bulletWidth)
        {
            if (paragraphBox.AssociatedParagraph.FlowDirection == FlowDirection.LeftToRight)
            {
                return paragraphBox.ControlBoundingRectangle.Left + Math.Max(0, paragraphBox.AssociatedParagraph.FirstLineIndent);
            }
            else
            {
                return paragraphBox.ControlBoundingRectangle.Right - Math.Max(0, paragraphBox.AssociatedParagraph.FirstLineIndent) - bulletWidth;
            }
        }

        /// <summary>
        /// Only the first box of a paragraph gets a bullet, so a paragraph split into several boxes
        /// shows one bullet. The enumerator is disposed in finally, just as foreach would do.
        /// </summary>
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            IEnumerator<ParagraphLayoutBox> enumerator = context.GetVisibleLayoutBoxes<ParagraphLayoutBox>().GetEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    ParagraphLayoutBox box = enumerator.Current;
                    if (box.IsFirstBox && box.AssociatedParagraph.IsInList)
                    {
                        this.CreateNewBullet(box, context);
                    }
                }
            }
            finally
            {
                if (enumerator != null)
                {
                    enumerator.Dispose();
                }
            }
        }
    }
}
