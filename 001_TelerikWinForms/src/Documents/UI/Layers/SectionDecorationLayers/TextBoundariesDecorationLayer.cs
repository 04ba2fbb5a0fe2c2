/*
 * Draws outline rectangles for every visible section box: a gray rectangle inset by the page
 * margins in paged layout or by the document's flow-mode padding otherwise, a magenta rectangle
 * around the whole box, a green rectangle around each footnote and a purple one around each
 * endnote. UpdateUIViewPortOverride walks the section boxes in the update context. For each box it
 * builds one canvas of these rectangles through CreateBoundariesUI and hands that canvas to the
 * base layer through AddDecorationElement.
 */
using System;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinControls.RichTextEditor.UI;
namespace Telerik.WinForms.Documents.UI.Layers.SectionDecorationLayers
{
    internal class TextBoundariesDecorationLayer:DecorationUILayerBase
    {
        public override string Name
        {
            get { return DefaultUILayers.TextBoundariesDecoration; }
        }
        /// <summary>
        /// Nothing is cached between calls, so every viewport update builds new rectangles and a
        /// new canvas for each visible section box.
        /// </summary>
        UIElement CreateBoundariesUI(SectionLayoutBox sectionBox)
        {
            RectangleF textRectangle = sectionBox.ControlBoundingRectangle;
            Rectangle textMargins = new Rectangle();
            textMargins.Stroke = new System.Drawing.SolidBrush(Colors.Gray);
            textMargins.StrokeThickness = 1.0f;
            Padding m = Padding.Empty;
            // The margin source depends on the layout mode: paged layout uses the section's actual
            // page margin, and any other mode uses the document's flow-mode padding.
            if (sectionBox.GetRootDocument().LayoutMode == DocumentLayoutMode.Paged)
            {
                m = sectionBox.AssociatedSection.ActualPageMargin;
            }
            else
            {
                m = sectionBox.AssociatedSection.GetRootDocument().FlowModePadding;
            }
            // The size is clamped to at least 1, so a margin wider than the box never gives a zero
            // or negative size; for example, width 100 with horizontal margins of 120 gives 1
            // rather than -20.
            textMargins.Width = Math.Max(1, textRectangle.Width - m.Horizontal);
            textMargins.Height = Math.Max(1, textRectangle.Height - m.Vertical);
            Canvas.SetTop(textMargins, textRectangle.Y + m.Top);
            Canvas.SetLeft(textMargins, textRectangle.X + m.Left);

            Rectangle textBoundaries = new Rectangle();
            textBoundaries.Stroke = new System.Drawing.SolidBrush(Colors.Magenta);
            textBoundaries.StrokeThickness = 1.0f;
            textBoundaries.Width = textRectangle.Width;
            textBoundaries.Height = textRectangle.Height;
            Canvas.SetTop(textBoundaries, textRectangle.Y);
            Canvas.SetLeft(textBoundaries, textRectangle.X);

            Canvas boundariesCanvas = new Canvas();
            boundariesCanvas.Children.Add(textMargins);
            boundariesCanvas.Children.Add(textBoundaries);

            foreach (FootnoteRangeStart rangeStart in sectionBox.GetFootnotes())
            {
                Rectangle rect = new Rectangle();
                rect.Stroke = new System.Drawing.SolidBrush(Colors.Green);
                rect.StrokeThickness = 1.0f;
                NoteLayoutInfo info = sectionBox.GetFootnoteLayoutInfo(rangeStart);
                // Each note outline is padded by 2 on every side, so width and height grow by 4
                // and the origin moves up and left by 2; a note at (10, 20) sized 50x8 is outlined
                // at (8, 18) sized 54x12.
                rect.Width = info.BoundingRectangle.Width + 4;
                rect.Height = info.BoundingRectangle.Height + 4;
                Canvas.SetTop(rect, info.BoundingRectangle.Y - 2);
                Canvas.SetLeft(rect, info.BoundingRectangle.X - 2);
                boundariesCanvas.Children.Add(rect);
            }

            // Endnotes get the same 2-unit padding as footnotes and differ only in colour.
            foreach (EndnoteRangeStart rangeStart in sectionBox.GetEndnotes())
            {
                Rectangle rect = new Rectangle();
                rect.Stroke = new System.Drawing.SolidBrush(Colors.Purple);
                rect.StrokeThickness = 1.0f;
                NoteLayoutInfo info = sectionBox.GetEndnoteLayoutInfo(rangeStart);
                rect.Width = info.BoundingRectangle.Width + 4;
                rect.Height = info.BoundingRectangle.Height + 4;
                Canvas.SetTop(rect, info.BoundingRectangle.Y - 2);
                Canvas.SetLeft(rect, info.BoundingRectangle.X - 2);
                boundariesCanvas.Children.Add(rect);
            }


            return boundariesCanvas;
        }
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            foreach (SectionLayoutBox sectionBox in context.GetVisibleLayoutBoxes<SectionLayoutBox>())
            {
                UIElement boundariesUI = CreateBoundariesUI(sectionBox);
                this.AddDecorationElement(boundariesUI);
            }
        }
    }
}
