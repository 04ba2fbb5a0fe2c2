/*
 * Holds a rectangle as an origin plus width and height in doubles, derives its edges from them,
 * and converts to and from the drawing rectangle types. Width and Height are stored as given, even
 * when negative, and only IsEmpty reports such sizes. Hit tests count all four edges as inside.
 */
using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// A rectangle of the editor's UI layer, in device-independent pixels.
    /// </summary>
    public struct Rect
    {
        public static readonly Rect Empty = new Rect();

        public Rect(double x, double y, double width, double height)
            : this()
        {
            this.X = x;
            this.Y = y;
            this.Width = width;
            this.Height = height;
        }

        public Rect(Point location, Size size)
            : this(location.X, location.Y, size.Width, size.Height)
        {
        }

        /// <summary>
        /// The corners can be given in either order. From (5,1) and (2,4): X=2, Y=1, Width=3,
        /// Height=3.
        /// </summary>
        public Rect(Point a, Point b)
            : this(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Abs(a.X - b.X), Math.Abs(a.Y - b.Y))
        {
        }

        public Rect(Size size)
            : this(0, 0, size.Width, size.Height)
        {
        }

        public double X { get; set; }
        public double Y { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }

        public double Left { get { return X; } }
        public double Top { get { return Y; } }
        public double Right { get { return X + Width; } }
        public double Bottom { get { return Y + Height; } }
        public Point Location { get { return new Point(X, Y); } set { X = value.X; Y = value.Y; } }
        /// <summary>
        /// Reading goes through Size, which stores floats, so width and height lose double
        /// precision on the way out.
        /// </summary>
        public Size Size { get { return new Size((float)Width, (float)Height); } set { Width = value.Width; Height = value.Height; } }
        /// <summary>
        /// The rectangle is empty when either dimension is zero or negative. Size.IsEmpty instead
        /// needs both dimensions to be exactly zero.
        /// </summary>
        public bool IsEmpty { get { return Width <= 0 || Height <= 0; } }

        public bool Contains(Point point)
        {
            // Edges are inclusive. Rect(0,0,10,10) contains (10,10) and (0,0).
            return point.X >= X && point.X <= Right && point.Y >= Y && point.Y <= Bottom;
        }

        public bool Contains(double x, double y)
        {
            return Contains(new Point(x, y));
        }

        public bool IntersectsWith(Rect other)
        {
            // Inclusive as well, so (0,0,10,10) and (10,0,5,5) intersect even though they only
            // share an edge. Empty rectangles are not excluded: a zero-size rectangle at (5,5)
            // intersects (0,0,10,10).
            return other.Left <= Right && other.Right >= Left && other.Top <= Bottom && other.Bottom >= Top;
        }

        public RectangleF ToRectangleF()
        {
            return new RectangleF((float)X, (float)Y, (float)Width, (float)Height);
        }

        public static implicit operator System.Drawing.RectangleF(Rect rect)
        {
            return new System.Drawing.RectangleF((float)rect.X, (float)rect.Y, (float)rect.Width, (float)rect.Height);
        }

        public static implicit operator Rect(System.Drawing.RectangleF rect)
        {
            return new Rect(rect.X, rect.Y, rect.Width, rect.Height);
        }

        public static implicit operator Rect(System.Drawing.Rectangle rect)
        {
            return new Rect(rect.X, rect.Y, rect.Width, rect.Height);
        }

        public static implicit operator RectangleF(Rect rect)
        {
            return rect.ToRectangleF();
        }

        public static implicit operator Rect(RectangleF rect)
        {
            return new Rect(rect.X, rect.Y, rect.Width, rect.Height);
        }

        public static bool operator ==(Rect a, Rect b)
        {
            // Compares all four values exactly, with no tolerance.
            return a.X == b.X && a.Y == b.Y && a.Width == b.Width && a.Height == b.Height;
        }

        public static bool operator !=(Rect a, Rect b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            return obj is Rect && this == (Rect)obj;
        }

        public override int GetHashCode()
        {
            // Plain XOR gives rectangles that differ only by swapping two values, such as X and Y,
            // the same hash. Equality still tells them apart.
            return X.GetHashCode() ^ Y.GetHashCode() ^ Width.GetHashCode() ^ Height.GetHashCode();
        }
    }
}
