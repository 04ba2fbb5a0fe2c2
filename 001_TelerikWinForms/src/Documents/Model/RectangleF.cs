/*
 * A mutable float rectangle stored as a top-left corner plus width and height, with Right, Bottom,
 * Center and emptiness derived from those four values. Containment, intersection, union and
 * rounding are all worked out from edges. Implicit conversions let it stand in for System.Drawing
 * rectangles in both directions. Equality compares the four stored floats exactly.
 */
using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// A rectangle with float coordinates of the document model and layout.
    /// </summary>
    public struct RectangleF
    {
        /// <summary>
        /// Empty is the default value with every field zero, so IsEmpty is true for it.
        /// </summary>
        public static readonly RectangleF Empty = new RectangleF();

        public RectangleF(float x, float y, float width, float height)
            : this()
        {
            this.X = x;
            this.Y = y;
            this.Width = width;
            this.Height = height;
        }

        /// <summary>
        /// Each double is narrowed to float, so precision beyond float is lost.
        /// </summary>
        public RectangleF(double x, double y, double width, double height)
            : this((float)x, (float)y, (float)width, (float)height)
        {
        }

        public RectangleF(PointF location, SizeF size)
            : this(location.X, location.Y, size.Width, size.Height)
        {
        }

        public RectangleF(System.Drawing.RectangleF rect)
            : this(rect.X, rect.Y, rect.Width, rect.Height)
        {
        }

        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }

        public float Left { get { return X; } }
        public float Top { get { return Y; } }
        public float Right { get { return X + Width; } }
        public float Bottom { get { return Y + Height; } }
        /// <summary>
        /// A zero or negative width or height counts as empty; for example, width 5 and height 0 is
        /// empty.
        /// </summary>
        public bool IsEmpty { get { return Width <= 0 || Height <= 0; } }
        public PointF Center { get { return new PointF(X + Width / 2, Y + Height / 2); } }

        public PointF Location
        {
            get { return new PointF(X, Y); }
            set { X = value.X; Y = value.Y; }
        }

        public SizeF Size
        {
            get { return new SizeF(Width, Height); }
            set { Width = value.Width; Height = value.Height; }
        }

        public bool Contains(float x, float y)
        {
            // The range is half-open: with X=0 and Width=10, x=0 is inside but x=10 is not, so a
            // point on an edge shared by two adjacent rectangles falls in only one of them.
            return x >= X && x < Right && y >= Y && y < Bottom;
        }

        public bool Contains(PointF point)
        {
            return Contains(point.X, point.Y);
        }

        public bool Contains(RectangleF rect)
        {
            // Unlike the point test, every edge is inclusive here, so a rectangle contains itself.
            return rect.X >= X && rect.Right <= Right && rect.Y >= Y && rect.Bottom <= Bottom;
        }

        public bool IntersectsWith(RectangleF rect)
        {
            // The comparisons are strict, so rectangles that only touch along an edge do not
            // intersect.
            return rect.X < Right && rect.Right > X && rect.Y < Bottom && rect.Bottom > Y;
        }

        public void Offset(float x, float y)
        {
            X += x;
            Y += y;
        }

        public void Offset(PointF point)
        {
            Offset(point.X, point.Y);
        }

        /// <summary>
        /// Each side moves outward by x and y. For example, (0,0,10,10) inflated by 2 becomes
        /// (-2,-2,14,14). Negative amounts shrink the rectangle and can make it empty.
        /// </summary>
        public void Inflate(float x, float y)
        {
            X -= x;
            Y -= y;
            Width += 2 * x;
            Height += 2 * y;
        }

        public void Intersect(RectangleF rect)
        {
            // This writes the result over this value in place.
            this = Intersect(this, rect);
        }

        public static RectangleF Intersect(RectangleF a, RectangleF b)
        {
            float x = Math.Max(a.X, b.X), y = Math.Max(a.Y, b.Y);
            float right = Math.Min(a.Right, b.Right), bottom = Math.Min(a.Bottom, b.Bottom);
            // Because the test uses >=, touching rectangles give a zero-size strip rather than
            // Empty; for example, (0,0,5,5) and (5,0,5,5) give (5,0,0,5). Only separated
            // rectangles give Empty.
            return right >= x && bottom >= y ? new RectangleF(x, y, right - x, bottom - y) : Empty;
        }

        public static RectangleF Union(RectangleF a, RectangleF b)
        {
            float x = Math.Min(a.X, b.X), y = Math.Min(a.Y, b.Y);
            // Empty inputs still count here: Empty unioned with (10,10,2,2) gives (0,0,12,12).
            return new RectangleF(x, y, Math.Max(a.Right, b.Right) - x, Math.Max(a.Bottom, b.Bottom) - y);
        }

        /// <summary>
        /// The same rectangle with its edges rounded to whole pixels.
        /// </summary>
        public RectangleF GetRoundedCopy()
        {
            float x = (float)Math.Round(X), y = (float)Math.Round(Y);
            // The edges are rounded, not the size: X=0.4 and Width=1.2 give left 0 and right
            // round(1.6)=2, so the width is 2. Math.Round sends halves to the even number, so 2.5
            // becomes 2.
            return new RectangleF(x, y, (float)Math.Round(Right) - x, (float)Math.Round(Bottom) - y);
        }

        public Telerik.WinControls.RichTextEditor.UI.Rect ToRect()
        {
            return new Telerik.WinControls.RichTextEditor.UI.Rect(X, Y, Width, Height);
        }

        public static implicit operator System.Drawing.RectangleF(RectangleF rect)
        {
            return new System.Drawing.RectangleF(rect.X, rect.Y, rect.Width, rect.Height);
        }

        public static implicit operator RectangleF(System.Drawing.RectangleF rect)
        {
            return new RectangleF(rect);
        }

        public static implicit operator RectangleF(System.Drawing.Rectangle rect)
        {
            return new RectangleF(rect.X, rect.Y, rect.Width, rect.Height);
        }

        public static bool operator ==(RectangleF a, RectangleF b)
        {
            // The floats are compared exactly, so a NaN field makes a rectangle unequal to itself.
            return a.X == b.X && a.Y == b.Y && a.Width == b.Width && a.Height == b.Height;
        }

        public static bool operator !=(RectangleF a, RectangleF b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            return obj is RectangleF && this == (RectangleF)obj;
        }

        public override int GetHashCode()
        {
            // It combines the same four fields that == compares, so equal rectangles hash alike.
            return X.GetHashCode() ^ Y.GetHashCode() ^ Width.GetHashCode() ^ Height.GetHashCode();
        }

        public override string ToString()
        {
            return "{X=" + X + ",Y=" + Y + ",Width=" + Width + ",Height=" + Height + "}";
        }
    }
}
