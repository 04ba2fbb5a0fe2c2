using System.Collections.Generic;
using System.Drawing;

namespace Telerik.WinControls.RichTextEditor.UI
{
	/// <summary>
	/// Shape data that a Path paints and that clips an element.
	/// </summary>
	public abstract class Geometry
	{
	}

	public class RectangleGeometry : Geometry
	{
		public RectangleF Rect { get; set; }
	}

	public class GeometryGroup : Geometry
	{
		private readonly List<Geometry> children = new List<Geometry>();

		public List<Geometry> Children
		{
			get { return this.children; }
		}
	}

	public class PathGeometry : Geometry
	{
		private readonly List<PathFigure> figures = new List<PathFigure>();

		public List<PathFigure> Figures
		{
			get { return this.figures; }
		}
	}

	/// <summary>
	/// A figure: a start point and the segments drawn from it; closed figures join the last
	/// point back to the start.
	/// </summary>
	public class PathFigure
	{
		private readonly List<PathSegment> segments = new List<PathSegment>();

		public PointF StartPoint { get; set; }

		public bool IsClosed { get; set; }

		public bool IsFilled { get; set; }

		public List<PathSegment> Segments
		{
			get { return this.segments; }
		}
	}

	public abstract class PathSegment
	{
	}

	public class LineSegment : PathSegment
	{
		public PointF Point { get; set; }
	}

	public class PolyLineSegment : PathSegment
	{
		private readonly List<PointF> points = new List<PointF>();

		public List<PointF> Points
		{
			get { return this.points; }
		}
	}
}
