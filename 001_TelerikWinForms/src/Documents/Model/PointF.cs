/*
 * Holds a point with float coordinates and converts it to and from System.Drawing points. Double
 * inputs are narrowed to float, ToPoint truncates, and equality compares the exact float values.
 * Empty is the struct's default, (0, 0).
 */
using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// A point with float coordinates of the document model and layout.
    /// </summary>
    public struct PointF
    {
        public static readonly PointF Empty = new PointF();

        public PointF(float x, float y)
            : this()
        {
            this.X = x;
            this.Y = y;
        }

        /// <summary>
        /// Each double is cast to float, so precision beyond float is lost; 0.1 becomes the nearest
        /// float.
        /// </summary>
        public PointF(double x, double y)
            : this((float)x, (float)y)
        {
        }

        public float X { get; set; }
        public float Y { get; set; }

        public bool IsEmpty { get { return X == 0 && Y == 0; } }

        public System.Drawing.Point ToPoint()
        {
            // The int casts truncate toward zero, so (2.7, -2.7) gives (2, -2).
            return new System.Drawing.Point((int)X, (int)Y);
        }

        public PointF Round()
        {
            // Math.Round(double) rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
            return new PointF((float)Math.Round(X), (float)Math.Round(Y));
        }

        public static implicit operator System.Drawing.PointF(PointF point)
        {
            return new System.Drawing.PointF(point.X, point.Y);
        }

        public static implicit operator PointF(System.Drawing.PointF point)
        {
            return new PointF(point.X, point.Y);
        }

        public static implicit operator PointF(System.Drawing.Point point)
        {
            return new PointF(point.X, point.Y);
        }

        public static PointF operator +(PointF point, SizeF size)
        {
            return new PointF(point.X + size.Width, point.Y + size.Height);
        }

        public static PointF operator -(PointF point, SizeF size)
        {
            return new PointF(point.X - size.Width, point.Y - size.Height);
        }

        public static bool operator ==(PointF a, PointF b)
        {
            // Exact float comparison, so NaN never equals itself and 0 equals -0.
            return a.X == b.X && a.Y == b.Y;
        }

        public static bool operator !=(PointF a, PointF b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            return obj is PointF && this == (PointF)obj;
        }

        public override int GetHashCode()
        {
            // Shifting Y's hash keeps (a, b) and (b, a) from always sharing a hash.
            return X.GetHashCode() ^ (Y.GetHashCode() << 1);
        }

        public override string ToString()
        {
            return "{X=" + X + ", Y=" + Y + "}";
        }
    }
}
