/*
 * Debug aid that outlines each paragraph line segment of the visible text in red. It walks the
 * visible span boxes in order and groups consecutive boxes that share a LineSegmentInfo. It draws
 * one rectangle per group when the group ends, and once more after the last box.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Point = System.Drawing.PointF;

namespace Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers
{
    internal class DebugLineSegmentDecorationUILayer : DecorationUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.DebugLineSegmentDecoration;
            }
        }

        /// <summary>
        /// Wraps the rect in a red one-unit rectangle placed on the canvas at its top-left corner.
        /// </summary>
        private void AddRect(Rect rect)
        {
            Rectangle element = new Rectangle();
            element.Width = rect.Width;
            element.Height = rect.Height;
            element.Stroke = new System.Drawing.SolidBrush(Colors.Red);
            element.StrokeThickness = 1;
            Canvas.SetTop(element, rect.Top);
            Canvas.SetLeft(element, rect.Left);
            this.AddDecorationElement(element);
        }

        /// <summary>
        /// Creates decoration UI for line segments of the visible paragraphs.
        /// </summary>
        /// <param name="context"></param>
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            ParagraphLineSegmentInfo currentSegmentInfo = null;
            // Rect.Empty marks that no group has started yet, so the first span box draws nothing.
            Rect boundsRect = Rect.Empty;
            foreach (SpanLayoutBox spanBox in context.GetVisibleTextLayoutBoxes())
            {
                // A change of segment info ends the current group, whose rectangle is finished and
                // drawn before the new group begins.
                if (currentSegmentInfo != spanBox.LineSegmentInfo)
                {
                    if (!boundsRect.IsEmpty && boundsRect.Y != double.MaxValue)
                    {
                        // The horizontal extent comes from the segment rather than the spans,
                        // since right-to-left segments are arranged leftward from ArrangeStartX.
                        // Example: with start 300, width 120 and paragraph left 50, X is 230 for
                        // right to left and 350 for left to right, 120 wide in both cases.
                        if (currentSegmentInfo.Paragraph.FlowDirection == FlowDirection.RightToLeft)
                        {
                            boundsRect.X = currentSegmentInfo.ArrangeStartX - currentSegmentInfo.TotalWidth;
                        }
                        else
                        {
                            boundsRect.X = currentSegmentInfo.ArrangeStartX;
                        }
                        boundsRect.X += currentSegmentInfo.Paragraph.FirstLayoutBox.ControlBoundingRectangle.Left;
                        // A group whose TotalWidth is negative is not drawn here.
                        if (!(currentSegmentInfo.TotalWidth < 0))
                        {
                            boundsRect.Width = currentSegmentInfo.TotalWidth;
                            this.AddRect(boundsRect);
                        }
                    }

                    boundsRect = new Rect();
                    // Y starts at double.MaxValue so that the first Math.Min below takes the first
                    // box's top.
                    boundsRect.Y = double.MaxValue;
                    currentSegmentInfo = spanBox.LineSegmentInfo;
                }

                // The group's height is the height of its tallest box, and its top is the highest
                // box top.
                boundsRect.Height = Math.Max(boundsRect.Height, spanBox.ControlBoundingRectangle.Height);
                boundsRect.Y = Math.Min(boundsRect.Y, spanBox.ControlBoundingRectangle.Top);
            }

            // Draws the last group, since no later segment change occurs to trigger it.
            if (!boundsRect.IsEmpty && boundsRect.Y != double.MaxValue)
            {
                if (currentSegmentInfo.Paragraph.FlowDirection == FlowDirection.RightToLeft)
                {
                    boundsRect.X = currentSegmentInfo.ArrangeStartX - currentSegmentInfo.TotalWidth;
                }
                else
                {
                    boundsRect.X = currentSegmentInfo.ArrangeStartX;
                }
                boundsRect.X += currentSegmentInfo.Paragraph.FirstLayoutBox.ControlBoundingRectangle.Left;
                boundsRect.Width = currentSegmentInfo.TotalWidth;
                this.AddRect(boundsRect);
            }
        }
    }
}
