/*
 * Outlines every visible paragraph box with a red rectangle stroked at thickness 2, placed at the
 * box's control bounding rectangle. Unlike the background layer it does not check for a visual
 * representation, so each visible paragraph box gets an outline on every update.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.UIProviders;

namespace Telerik.WinForms.Documents.UI.Layers.ParagraphDecorationLayers
{ 
    class ParagraphBorderDecoration : DecorationUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.ParagraphBorderDecoration;
            }
        }

        /// <summary>
        /// Only the stroke is set, so the shape is an outline with no fill. It uses the box's exact
        /// width and height, with no rounding.
        /// </summary>
        public UIElement CreateBoundariesUI(ParagraphLayoutBox paragraphBox)
        {
            RectangleF borderRect = paragraphBox.ControlBoundingRectangle;

            Rectangle backgroundShape = new Rectangle();
            backgroundShape.Stroke = new System.Drawing.SolidBrush((System.Drawing.Color)Colors.Red);
            backgroundShape.StrokeThickness = 2;
            backgroundShape.Width = borderRect.Width;
            backgroundShape.Height = borderRect.Height;
            Canvas.SetTop(backgroundShape, borderRect.Y);
            Canvas.SetLeft(backgroundShape, borderRect.X);
            return backgroundShape;
        }

        /// <summary>
        /// Adds one decoration per visible paragraph box. The enumerator is disposed in finally
        /// even if building a decoration throws.
        /// </summary>
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            IEnumerator<ParagraphLayoutBox> enumerator = context.GetVisibleLayoutBoxes<ParagraphLayoutBox>().GetEnumerator();
            try
            {
                while (enumerator.MoveNext())
                {
                    ParagraphLayoutBox box = enumerator.Current;
                    UIElement decoration = this.CreateBoundariesUI(box);
                    this.AddDecorationElement(decoration);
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
