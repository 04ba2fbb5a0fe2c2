/*
 * Draws each visible paragraph's background as a filled rectangle covering the paragraph box's
 * control bounding rectangle, placed on a canvas by its top-left corner. On every update it walks
 * the visible paragraph boxes and adds one decoration element for each box that has a visual
 * representation.
 */
using System;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.UIProviders;

namespace Telerik.WinForms.Documents.UI.Layers.ParagraphDecorationLayers
{
    [Obsolete("Paragraph backgrounds are visualized with Backgrounds layer")]
    class ParagraphBackgroundDecorationUILayer : DecorationUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.ParagraphBackgroundLayer;
            }
        }

        /// <summary>
        /// Height is rounded up to a whole unit, so 18.2 becomes 19, while width keeps its exact
        /// value. The fill color is the associated paragraph's Background, converted to a drawing
        /// color.
        /// </summary>
        public UIElement CreateBoundariesUI(ParagraphLayoutBox paragraphBox)
        {
            RectangleF paragraphControlRectangle = paragraphBox.ControlBoundingRectangle;

            Rectangle backgroundShape = new Rectangle();
            backgroundShape.Width = paragraphControlRectangle.Width;
            backgroundShape.Height = Math.Ceiling(paragraphControlRectangle.Height);
            backgroundShape.Fill = new System.Drawing.SolidBrush((System.Drawing.Color)paragraphBox.AssociatedParagraph.Background);
            Canvas.SetTop(backgroundShape, paragraphControlRectangle.Y);
            Canvas.SetLeft(backgroundShape, paragraphControlRectangle.X);
            return backgroundShape;
        }

        /// <summary>
        /// Boxes without a visual representation get no rectangle. The enumerator is disposed in
        /// finally whether or not building a decoration throws.
        /// </summary>
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            IEnumerator<ParagraphLayoutBox> enumerator = context.GetVisibleLayoutBoxes<ParagraphLayoutBox>().GetEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    var box = enumerator.Current;
                    if (box.HasVisualRepresentation)
                    {
                        UIElement decoration = this.CreateBoundariesUI(box);
                        this.AddDecorationElement(decoration);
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
