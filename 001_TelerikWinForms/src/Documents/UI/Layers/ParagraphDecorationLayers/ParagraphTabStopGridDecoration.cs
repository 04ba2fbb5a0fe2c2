/*
 * Draws a tab-stop guide for each visible paragraph: a canvas laid over the paragraph's control
 * bounds, holding one full-height vertical line per tab stop. Defined stops are drawn in lighter
 * blue and the default stops that trail them in lighter red. UpdateUIViewPortOverride builds a new
 * canvas for every visible paragraph box on each viewport update and hands it to
 * AddDecorationElement.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.UI.Layers.ParagraphDecorationLayers
{
    public class ParagraphTabStopGridDecoration : DecorationUILayerBase
    {
        const string NAME = "ParagraphTabStopGrid";
        public override string Name
        {
            get { return NAME; }
        }

        /// <summary>
        /// The canvas is sized and placed to match the paragraph's control bounding rectangle, so
        /// each line's X is measured from the paragraph box's left edge.
        /// </summary>
        public UIElement CreateUI(ParagraphLayoutBox paragraphBox)
        {
            RectangleF boundingRectangle = paragraphBox.ControlBoundingRectangle;
            Canvas uiContainer = new Canvas();
            Canvas.SetLeft(uiContainer, boundingRectangle.X);
            Canvas.SetTop(uiContainer, boundingRectangle.Y);
            uiContainer.Width = boundingRectangle.Width;
            uiContainer.Height = boundingRectangle.Height;

            float leftIndent = (float)paragraphBox.AssociatedParagraph.LeftIndent;

            Color tabStopsColor = Colors.Blue.Lighter();
            // Defined stops are queried with the box width plus one, while the trailing default
            // stops are queried with the left indent added to that width.
            IEnumerable<TabStop> definedTabStops = paragraphBox.AssociatedParagraph.TabStops.GetTabStopsByWidth(boundingRectangle.Width + 1);
            foreach (TabStop tabStop in definedTabStops)
            {
                uiContainer.Children.Add(CreateLineDecoration(tabStop, leftIndent, boundingRectangle.Height, tabStopsColor));
            }

            Color defaultTabStopColor = Colors.Red.Lighter();
            IEnumerable<TabStop> trailingDefaultTabStops = paragraphBox.AssociatedParagraph.TabStops.GetTrailingDefaultTabStopsByWidth(leftIndent + boundingRectangle.Width + 1);
            foreach (TabStop tabStop in trailingDefaultTabStops)
            {
                uiContainer.Children.Add(CreateLineDecoration(tabStop, leftIndent, boundingRectangle.Height, defaultTabStopColor));
            }
            return uiContainer;
        }

        private static Line CreateLineDecoration(TabStop tabStop, double leftIndent, float height, Color color)
        {
            Line tabLine = new Line();
            // Tab positions are offset by the left indent; for example, a stop at 96 in a
            // paragraph indented 48 is drawn 48 units into the canvas.
            tabLine.X1 = tabStop.Position - leftIndent;
            tabLine.X2 = tabLine.X1;
            tabLine.Y2 = height;
            tabLine.Stroke = new System.Drawing.SolidBrush(color);
            tabLine.StrokeThickness = 1;
            return tabLine;
        }

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            foreach (ParagraphLayoutBox paragraphBox in context.GetVisibleLayoutBoxes<ParagraphLayoutBox>())
            {
                UIElement decoration = this.CreateUI(paragraphBox);
                this.AddDecorationElement(decoration);
            }
        }
    }
}
