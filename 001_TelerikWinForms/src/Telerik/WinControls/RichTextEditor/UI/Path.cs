/*
 * Paints a Geometry tree as a shape. PaintCore hands the root to PaintGeometry, which recurses
 * into group children and sends rectangles and path geometries to their painters; any other
 * geometry type is skipped. GetFigurePoints flattens each path figure into a point list, which is
 * then outlined as a closed polygon or an open path and optionally filled. During measure, a
 * rectangle geometry sizes the element by its own width and height.
 */
using System.Collections.Generic;
using System.Drawing;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Represents a path.
    /// </summary>
    public class Path : Shape
    {
        private Geometry  geometry;

        /// <summary>
        /// Gets or sets the data.
        /// </summary>
        /// <value>The data.</value>
        public Geometry Data
        {
            get { return this.geometry; }
			set { this.geometry = value; }
        }


        #region Overrided
        protected override void PaintCore(IPaintingContext context)
        {
            if (this.geometry == null)
                return;

            this.PaintGeometry(context, this.geometry);
        }
        #endregion

        protected virtual void PaintGeometry(IPaintingContext context, Geometry geometry)
        {
            if (geometry is GeometryGroup)
            {
                // Children are painted in order, so later children draw over earlier ones.
                foreach (var item in ((GeometryGroup)geometry).Children)
                {
                   this.PaintGeometry(context, item);
                }
            }
            else if (geometry is RectangleGeometry)
            {
                this.PaintRectangleGeometry(context, (RectangleGeometry)geometry);
            }
            else if (geometry is PathGeometry)
            {
                this.PaintPathGeometry(context, (PathGeometry)geometry);
            }
        }

        protected virtual void PaintRectangleGeometry(IPaintingContext context, RectangleGeometry rectGeometry)
        {
            // The fill is painted before the outline so the stroke stays on top; a null pen skips
            // the outline.
            if (this.Fill != null)
            {
				context.FillRectangle(rectGeometry.Rect, this.Fill);
            }
			using (Pen stroke = this.GetStrokePen())
			{
				if (stroke != null)
				{
                    context.DrawRectangle(rectGeometry.Rect, stroke);
				}
			}
        }

        
        protected virtual void PaintPathGeometry(IPaintingContext context, PathGeometry pathGeometry)
        {
            // One pen is created for all figures and disposed after the loop; when it is null,
            // only fills are painted.
            using (Pen stroke = this.GetStrokePen())
			{
                foreach (var item in pathGeometry.Figures)
                {
                    var points=this.GetFigurePoints(item);
                    if (points.Count == 0)
                    {
                        continue;
                    }

					if (stroke != null)
					{
                        if (item.IsClosed)
                        {
                            context.DrawPolygon(points.ToArray(), stroke);
                        }
                        else
                        {
                            context.DrawPath(points.ToArray(), stroke);
                        }
					}
                    // Filling needs both IsFilled on the figure and a Fill brush, and it is
                    // painted after the outline.
                    if (item.IsFilled && this.Fill != null)
                    {
                        context.FillPolygon(points.ToArray(), this.Fill);
                    }
                }
			}
        }

        /// <summary>
        /// Collects the figure's start point, followed by each LineSegment's point and each
        /// PolyLineSegment's points in order. For a closed figure the start point is inserted at
        /// the front again, so start (0,0) with one line to (5,0) yields (0,0), (0,0), (5,0).
        /// </summary>
        private List<PointF> GetFigurePoints(PathFigure figure)
        {
            List<PointF> points = new List<PointF>();
            points.Add(figure.StartPoint);
            foreach (PathSegment item in figure.Segments)
            {
                if(item is LineSegment)
                {
                    LineSegment ls=(LineSegment)item;
                    points.Add(ls.Point);
                }
                else
                {
                    PolyLineSegment pls = item as PolyLineSegment;
                    points.AddRange(pls.Points);
                }
            }
            if(figure.IsClosed)
            {
                points.Insert(0, figure.StartPoint);
            }
            return points;
        }
    

		/// <summary>
		/// When implemented in a derived class, returns class-specific System.Drawing.SizeF.
		/// </summary>
		/// <param name="availableSize">The available size that has been given by the layout system.</param>
		/// <returns>The System.Drawing.SizeF of this <see cref="RadElement"/> after measurement.</returns>
		protected override SizeF MeasureOverride(SizeF availableSize)
		{
            // The rectangle's size is returned regardless of availableSize, and its position is
            // not added.
            if (this.Data is RectangleGeometry)
            {
                RectangleGeometry rect = this.Data as RectangleGeometry;
                return new SizeF(rect.Rect.Width, rect.Rect.Height);
            }

			return base.MeasureOverride(availableSize);
		}
	}

}
