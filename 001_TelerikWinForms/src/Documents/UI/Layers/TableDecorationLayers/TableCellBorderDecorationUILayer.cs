/*
 * Draws a thin black outline inside every table cell that is visible in the viewport. On each
 * viewport update, UpdateUIViewPortOverride asks the context for the visible cell layout boxes,
 * builds one Path per box through CreateBoundariesUI, and hands each Path to the base class with
 * AddDecorationElement.
 */
namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers
{
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.UI;

    internal class TableCellBorderDecorationUILayer : DecorationUILayerBase
    {
        #region Properties

        public override string Name
        {
            get
            {
                return DefaultUILayers.TableCellBorderDecoration;
            }
        }

        #endregion

        private PathFigure CreateLineFigure(Point a, Point b)
        {
            PolyLineSegment lineSegment = new PolyLineSegment();
            lineSegment.Points.Add(a);
            lineSegment.Points.Add(b);

            PathFigure figure = new PathFigure();
            figure.StartPoint = a;
            figure.Segments.Add(lineSegment);

            return figure;
        }

        /// <summary>
        /// Outlines the cell box's control-space rectangle with a black stroke 0.5 thick, drawn
        /// inset by CreateRectangleGeometry.
        /// </summary>
        public UIElement CreateBoundariesUI(TableCellLayoutBox cellBox)
        {
            RectangleF boundingRectangle = cellBox.ControlBoundingRectangle;

            Path fig = new Path();
            fig.Stroke = new System.Drawing.SolidBrush(Colors.Black);
            fig.StrokeThickness = 0.5;
            fig.Data = CreateRectangleGeometry(boundingRectangle);

            return fig;
        }

        /// <summary>
        /// Shrinks the rectangle by 2 on each side so the outline sits inside the cell: X 10, Y 20,
        /// width 100, height 40 becomes X 12, Y 22, width 96, height 36.
        /// </summary>
        private static RectangleGeometry CreateRectangleGeometry(RectangleF boundingRectangle)
        {
            RectangleGeometry geometry = new RectangleGeometry();

            Rect rect = new Rect();
            rect.X = boundingRectangle.X + 2;
            rect.Y = boundingRectangle.Y + 2;
            rect.Width = boundingRectangle.Width - 4;
            rect.Height = boundingRectangle.Height - 4;
            geometry.Rect = rect;
            return geometry;
        }

        #region UILayer implementation

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            // A new outline element is created for each visible cell on every update; none are
            // reused between updates.
            foreach (TableCellLayoutBox cellBox in context.GetVisibleLayoutBoxes<TableCellLayoutBox>())
            {
                UIElement ui = this.CreateBoundariesUI(cellBox);
                this.AddDecorationElement(ui);
            }
        }
        #endregion
    }
}
