/*
 * Converts a pair of double coordinates to and from the drawing point types. Conversions into
 * Point are implicit and lose nothing. The conversion to System.Drawing.Point is explicit because
 * it rounds to whole numbers. Equality compares both coordinates exactly, with no tolerance.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// A point of the editor's UI layer, in device-independent pixels.
    /// </summary>
    public struct Point
    {
        /// <summary>
        /// Both coordinates are zero, because this is the struct's default value.
        /// </summary>
        public static readonly Point Empty = new Point();

        /// <summary>
        /// Chaining to the default constructor assigns the auto-property backing fields before the
        /// setters run, which older C# rules require in a struct constructor.
        /// </summary>
        public Point(double x, double y)
            : this()
        {
            this.X = x;
            this.Y = y;
        }

        public double X { get; set; }
        public double Y { get; set; }

        public PointF ToPointF()
        {
            return new PointF((float)X, (float)Y);
        }

        /// <summary>The point rounded to whole pixels.</summary>
        public static explicit operator System.Drawing.Point(Point point)
        {
            // Math.Round rounds halves to the nearest even number, so (2.5, 3.5) becomes (2, 4).
            return new System.Drawing.Point((int)System.Math.Round(point.X), (int)System.Math.Round(point.Y));
        }

        public static implicit operator System.Drawing.PointF(Point point)
        {
            return new System.Drawing.PointF((float)point.X, (float)point.Y);
        }

        public static implicit operator Point(System.Drawing.PointF point)
        {
            return new Point(point.X, point.Y);
        }

        public static implicit operator Point(System.Drawing.Point point)
        {
            return new Point(point.X, point.Y);
        }

        public static implicit operator PointF(Point point)
        {
            return new PointF((float)point.X, (float)point.Y);
        }

        public static implicit operator Point(PointF point)
        {
            return new Point(point.X, point.Y);
        }

        public static bool operator ==(Point a, Point b)
        {
            // Uses exact floating-point comparison, so 0.1 + 0.2 does not equal 0.3, and a
            // coordinate holding NaN never compares equal.
            return a.X == b.X && a.Y == b.Y;
        }

        public static bool operator !=(Point a, Point b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            return obj is Point && this == (Point)obj;
        }

        public override int GetHashCode()
        {
            // Shifting Y's hash makes a point and its mirror, such as (1,2) and (2,1), usually
            // hash differently.
            return X.GetHashCode() ^ (Y.GetHashCode() << 1);
        }

        public override string ToString()
        {
            // The numbers are formatted with the current culture, so a culture that uses a decimal
            // comma turns (1.5, 2) into "1,5,2".
            return X + "," + Y;
        }
    }
}
