using System;
using System.Drawing.Drawing2D;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// A 2D affine transform (rotation, scale, translation) of layout elements:
    /// x' = x * M11 + y * M21 + DX, y' = x * M12 + y * M22 + DY.
    /// </summary>
    public struct RadMatrix
    {
        public static readonly RadMatrix Identity = new RadMatrix(1, 0, 0, 1, 0, 0);

        public RadMatrix(float m11, float m12, float m21, float m22, float dx, float dy)
            : this()
        {
            this.M11 = m11;
            this.M12 = m12;
            this.M21 = m21;
            this.M22 = m22;
            this.DX = dx;
            this.DY = dy;
        }

        public float M11 { get; set; }
        public float M12 { get; set; }
        public float M21 { get; set; }
        public float M22 { get; set; }
        public float DX { get; set; }
        public float DY { get; set; }

        public bool IsIdentity
        {
            get { return this == Identity; }
        }

        public float Determinant
        {
            get { return this.M11 * this.M22 - this.M12 * this.M21; }
        }

        public bool IsInvertible
        {
            get { return this.Determinant != 0; }
        }

        /// <summary>
        /// Combines this transform with another. Append applies the other one after this one; Prepend before it.
        /// </summary>
        public void Multiply(RadMatrix other, MatrixOrder order)
        {
            this = order == MatrixOrder.Append ? Product(this, other) : Product(other, this);
        }

        public void Multiply(RadMatrix other)
        {
            this.Multiply(other, MatrixOrder.Prepend);
        }

        private static RadMatrix Product(RadMatrix a, RadMatrix b)
        {
            return new RadMatrix(
                a.M11 * b.M11 + a.M12 * b.M21,
                a.M11 * b.M12 + a.M12 * b.M22,
                a.M21 * b.M11 + a.M22 * b.M21,
                a.M21 * b.M12 + a.M22 * b.M22,
                a.DX * b.M11 + a.DY * b.M21 + b.DX,
                a.DX * b.M12 + a.DY * b.M22 + b.DY);
        }

        public void Translate(float dx, float dy)
        {
            this.Multiply(new RadMatrix(1, 0, 0, 1, dx, dy), MatrixOrder.Prepend);
        }

        public void Scale(float sx, float sy)
        {
            this.Multiply(new RadMatrix(sx, 0, 0, sy, 0, 0), MatrixOrder.Prepend);
        }

        /// <summary>
        /// Rotates by the given angle in degrees (clockwise on screen).
        /// </summary>
        public void Rotate(double angle)
        {
            double radians = angle * Math.PI / 180;
            float cos = (float)Math.Cos(radians), sin = (float)Math.Sin(radians);
            this.Multiply(new RadMatrix(cos, sin, -sin, cos, 0, 0), MatrixOrder.Prepend);
        }

        public void Invert()
        {
            float det = this.Determinant;
            if (det == 0)
            {
                throw new InvalidOperationException("The matrix is not invertible.");
            }

            this = new RadMatrix(
                this.M22 / det,
                -this.M12 / det,
                -this.M21 / det,
                this.M11 / det,
                (this.M21 * this.DY - this.M22 * this.DX) / det,
                (this.M12 * this.DX - this.M11 * this.DY) / det);
        }

        public PointF TransformPoint(PointF point)
        {
            return new PointF(point.X * this.M11 + point.Y * this.M21 + this.DX, point.X * this.M12 + point.Y * this.M22 + this.DY);
        }

        public static bool operator ==(RadMatrix a, RadMatrix b)
        {
            return a.M11 == b.M11 && a.M12 == b.M12 && a.M21 == b.M21 && a.M22 == b.M22 && a.DX == b.DX && a.DY == b.DY;
        }

        public static bool operator !=(RadMatrix a, RadMatrix b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            return obj is RadMatrix && this == (RadMatrix)obj;
        }

        public override int GetHashCode()
        {
            return this.M11.GetHashCode() ^ this.M12.GetHashCode() ^ this.M21.GetHashCode() ^ this.M22.GetHashCode() ^ this.DX.GetHashCode() ^ this.DY.GetHashCode();
        }
    }
}
