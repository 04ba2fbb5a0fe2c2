/*
 * On every viewport update, draws a one-unit outline around each visible table row layout box,
 * colored by the kind of row, and adds each outline as a decoration element.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Point = Telerik.WinControls.RichTextEditor.UI.Point;

namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers
{
    internal class TableRowBorderDecorationUILayer : DecorationUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.TableRowBorderLayer;
            }
        }

        /// <summary>
        /// Builds a path figure with a single polyline segment that runs from a to b.
        /// </summary>
        PathFigure CreateLineFigure(Point a, Point b)
        {
            PolyLineSegment line = new PolyLineSegment();
            line.Points.Add(a);
            line.Points.Add(b);

            PathFigure figure = new PathFigure();
            figure.StartPoint = a;
            figure.Segments.Add(line);

            return figure;
        }

        /// <summary>
        /// Sets the outline color: slices are magenta and drawn 2 units higher; other rows
        /// alternate by GridRowIndex, with odd rows purple and even rows red, so row 3 is purple
        /// and row 4 red.
        /// </summary>
        public UIElement CreateBoundariesUI(TableRowLayoutBox rowBox)
        {
            RectangleF borderRect = rowBox.ControlBoundingRectangle;

            Path path = new Path();
            if (rowBox.IsSlice)
            {
                borderRect.Y -= 2;
                path.Stroke = new System.Drawing.SolidBrush(Colors.Magenta);
            }
            else
            {
                path.Stroke = new System.Drawing.SolidBrush(rowBox.AssociatedTableRow.GridRowIndex % 2 != 0 ? Colors.Purple : Colors.Red);
            }
            path.Data = CreateRectangleGeometry(borderRect);
            path.StrokeThickness = 1;
            return path;
        }

        /// <summary>
        /// Creates UI for any table rows visible in the specified <see cref="UILayerUpdateContext"/>.
        /// </summary>
        /// <param name="context"></param>
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            // A new path is created for each visible row on every update.
            foreach (TableRowLayoutBox rowBox in context.GetVisibleLayoutBoxes<TableRowLayoutBox>())
            {
                UIElement uiForRow = CreateBoundariesUI(rowBox);
                AddDecorationElement(uiForRow);
            }
        }

        /// <summary>
        /// Copies the float rectangle field by field into the Rect that a RectangleGeometry needs.
        /// </summary>
        static RectangleGeometry CreateRectangleGeometry(RectangleF boundingRectangle)
        {
            RectangleGeometry geometry = new RectangleGeometry();
            Rect rect = new Rect();
            rect.X = boundingRectangle.X;
            rect.Y = boundingRectangle.Y;
            rect.Width = boundingRectangle.Width;
            rect.Height = boundingRectangle.Height;
            geometry.Rect = rect;
            return geometry;
        }
    }
}
