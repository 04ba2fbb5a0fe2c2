/*
 * Outlines every visible table layout box with a green path 2 units thick, drawn 4 units outside
 * its bounding rectangle. The left and right sides are always drawn, while the top edge appears
 * only on the table's first box and the bottom edge only on its last. A table spread over several
 * boxes therefore reads as one continuous frame.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinControls.RichTextEditor.UI;
namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers
{
    internal class TableBorderDecorationUILayer:DecorationUILayerBase
    {
        public override string Name
        {
            get { return DefaultUILayers.TableBorderDecoration; }
        }

        /// <summary>
        /// Each line becomes its own figure, so the separate edges are never joined into one closed
        /// shape.
        /// </summary>
        PathFigure CreateLineFigure(Point a, Point b)
        {
            PolyLineSegment line = new PolyLineSegment();
            line.Points.Add(a);
            line.Points.Add(b);

            PathFigure lineFigure = new PathFigure();
            lineFigure.StartPoint = a;
            lineFigure.Segments.Add(line);
            return lineFigure;
        }
        public UIElement CreateBoundariesUI(TableLayoutBox tableBox)
        {
            RectangleF tableRectangle = tableBox.ControlBoundingRectangle;
            // For example, a rectangle from (10, 20) to (110, 70) gives corners (6, 16) and (114,
            // 74).
            Point bottomLeft = new Point(tableRectangle.Left - 4, tableRectangle.Bottom + 4);
            Point topLeft = new Point(tableRectangle.Left - 4, tableRectangle.Top - 4);
            Point topRight = new Point(tableRectangle.Right + 4, tableRectangle.Top - 4);
            Point bottomRight = new Point(tableRectangle.Right + 4, tableRectangle.Bottom + 4);
            PathGeometry pathGeometry = new PathGeometry();
            pathGeometry.Figures.Add(CreateLineFigure(bottomLeft, topLeft));
            pathGeometry.Figures.Add(CreateLineFigure(bottomRight, topRight));
            // A middle box gets only the two side lines.
            if (tableBox.IsFirstBox)
            {
                pathGeometry.Figures.Add(CreateLineFigure(topLeft,topRight));
            }
            if (tableBox.IsLastBox)
            {
                pathGeometry.Figures.Add(CreateLineFigure(bottomLeft, bottomRight));
            }

            Path result = new Path();
            result.Data = pathGeometry;
            result.Stroke = new System.Drawing.SolidBrush(Colors.Green);
            result.StrokeThickness=2d;
            return result;
        }

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            foreach (TableLayoutBox tableBox in context.GetVisibleLayoutBoxes<TableLayoutBox>())
            {
                UIElement boundariesUI = CreateBoundariesUI(tableBox);
                this.AddDecorationElement(boundariesUI);
            }
        }
    }
}
