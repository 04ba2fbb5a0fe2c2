/*
 * Draws a double underline as one Path holding two horizontal line figures across the given
 * rectangle. Both lines share one brush and one stroke thickness, and the Path is returned with
 * hit testing turned off.
 */
using System;
using System.Linq;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders
{
    /// <summary>
    /// Double line decoration provider
    /// </summary>
    public class DoubleLineDecoration : IUnderlineUIDecorationProvider
    {
        public UIElement CreateDecorationUI(RectangleF currentRectangle, Color color)
        {
            Path topUnderline = new Path();
            PathGeometry topUnderlineData = new PathGeometry();

            PathFigure topUnderlineFigure = new PathFigure();
            PathFigure bottomUnderlineFigure = new PathFigure();

            LineSegment topLineSegment = new LineSegment();
            LineSegment bottomLineSegment = new LineSegment();

            topUnderline.Stroke = new System.Drawing.SolidBrush((System.Drawing.Color)color);
            double yTopCoord;
            double yBottomCoord;
            // For rectangles taller than 0.7, the stroke is a third of the height rounded up, at
            // least 1, and the lines snap to whole units. For example, Top 10.2 and Height 3 give
            // thickness 1, the top line at floor(11.2)+0.5 = 11.5 and the bottom line at 11.5+1+1
            // = 13.5, which leaves a gap of one unit.
            if (currentRectangle.Height > 0.7f)
            {
                topUnderline.StrokeThickness = Math.Max(Math.Ceiling(currentRectangle.Height / 3.0f), 1.0);
                yTopCoord = Math.Floor(currentRectangle.Top + 1.0f) + topUnderline.StrokeThickness / 2;

                yBottomCoord = yTopCoord + Math.Max(Math.Floor(currentRectangle.Height / 3.0f), 1.0) + topUnderline.StrokeThickness;
            }
            else
            {
                topUnderline.StrokeThickness = currentRectangle.Height;
                yTopCoord = currentRectangle.Top + topUnderline.StrokeThickness / 2;

                yBottomCoord = yTopCoord + 2 * topUnderline.StrokeThickness;
            }

            topUnderlineFigure.StartPoint = new System.Drawing.PointF((float)currentRectangle.Left, (float)yTopCoord);
            topLineSegment.Point = new System.Drawing.PointF((float)currentRectangle.Right, (float)yTopCoord);

            bottomUnderlineFigure.StartPoint = new System.Drawing.PointF((float)currentRectangle.Left, (float)yBottomCoord);
            bottomLineSegment.Point = new System.Drawing.PointF((float)currentRectangle.Right, (float)yBottomCoord);

            topUnderlineFigure.Segments.Add(topLineSegment);
            bottomUnderlineFigure.Segments.Add(bottomLineSegment);

            // Both figures go into one geometry, so a single Path with a single stroke draws both
            // lines.
            topUnderlineData.Figures.Add(topUnderlineFigure);
            topUnderlineData.Figures.Add(bottomUnderlineFigure);

            topUnderline.Data = topUnderlineData;
            topUnderline.IsHitTestVisible = false;

            return topUnderline;
        }

        public override string ToString()
        {
            return Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_DoubleLineDecoration_DoubleLine");
        }
    }
}
