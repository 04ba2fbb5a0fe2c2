/*
 * Draws a zigzag underline as one open Path figure whose vertices alternate above and below a
 * midline. The stroke is always one unit wide, whatever the rectangle size.
 */
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders
{
    /// <summary>
    /// Wave decoration provider
    /// </summary>
    public class WaveDecoration : IUnderlineUIDecorationProvider
    {
        /// <summary>
        /// Creates the wave line as a combination of PathSegments.
        /// </summary>
        /// <param name="currentRectangle">The current rectangle.</param>
        /// <param name="color">The color.</param>
        /// <returns>A path element for the current rectangle with the defined color</returns>
        public UIElement CreateDecorationUI(RectangleF currentRectangle, Color color)
        {
            Path result = new Path();
            PathGeometry resultData = new PathGeometry();
            PathFigure lineLeftSide = new PathFigure();

            result.Stroke = new System.Drawing.SolidBrush((System.Drawing.Color)color);
            result.StrokeThickness = 1;

            // With h as the rectangle height, the midline sits 2h below the top and the vertices
            // swing h above and below it. Consecutive vertices are 2h apart horizontally.
            double currentToggleSize = currentRectangle.Height;
            double underlineHeight = currentRectangle.Height * 2;
            double yHeight = currentRectangle.Y + 2 * currentToggleSize;
            double currentXCoord = currentRectangle.X;

            lineLeftSide.StartPoint = (System.Drawing.PointF)new Point(currentXCoord, yHeight + currentToggleSize);
            currentXCoord = currentXCoord + underlineHeight;
            currentToggleSize = currentToggleSize * (-1);

            // Trace for X 0, Y 0, Height 2 and Right 10: the start is (0,6), then (4,2) and (8,6)
            // are added. The loop stops when x reaches 12, which is past the right edge.
            while (currentXCoord < currentRectangle.Right)
            {
                LineSegment segment = new LineSegment();
                segment.Point = (System.Drawing.PointF)new Point(currentXCoord, yHeight + currentToggleSize);
                lineLeftSide.Segments.Add(segment);
                currentXCoord = currentXCoord + underlineHeight;
                currentToggleSize = currentToggleSize * (-1);
            }

            Point lastLinePoint = new Point();
            lastLinePoint.X = currentRectangle.Right;
            // Steps back to the last vertex placed, then ends the wave exactly at Right. In the
            // trace, x is 8, the factor is (10-8)/4-0.5 = 0 and toggle is -2, so the end point is
            // (10,4), on the midline.
            currentXCoord = currentXCoord - underlineHeight;
            double xCoordFactor = (currentRectangle.Right - currentXCoord) / underlineHeight - 0.5;
            lastLinePoint.Y = yHeight + xCoordFactor * currentToggleSize;
            LineSegment lastSegment = new LineSegment();
            lastSegment.Point = (System.Drawing.PointF)lastLinePoint;
            lineLeftSide.Segments.Add(lastSegment);

            resultData.Figures.Add(lineLeftSide);
            result.Data = resultData;
            result.IsHitTestVisible = false;
            return result;
        }

        public override string ToString()
        {
            return Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_WaveDecoration_WaveLine");
        }
    }
}
