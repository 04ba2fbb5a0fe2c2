using System;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// The four widths of a frame (left, top, right, bottom).
    /// </summary>
    public struct Thickness : IComparable<Thickness>
    {
        public Thickness(double uniform)
            : this(uniform, uniform, uniform, uniform)
        {
        }

        public Thickness(double left, double top, double right, double bottom)
            : this()
        {
            this.Left = left;
            this.Top = top;
            this.Right = right;
            this.Bottom = bottom;
        }

        public double Left { get; set; }
        public double Top { get; set; }
        public double Right { get; set; }
        public double Bottom { get; set; }

        public int CompareTo(Thickness other)
        {
            return (Left + Top + Right + Bottom).CompareTo(other.Left + other.Top + other.Right + other.Bottom);
        }

        /// <summary>A control padding as a thickness (the same four sides).</summary>
        public static implicit operator Thickness(System.Windows.Forms.Padding p)
        {
            return new Thickness(p.Left, p.Top, p.Right, p.Bottom);
        }

        public static implicit operator System.Windows.Forms.Padding(Thickness t)
        {
            return new System.Windows.Forms.Padding((int)t.Left, (int)t.Top, (int)t.Right, (int)t.Bottom);
        }

        public static bool operator ==(Thickness a, Thickness b)
        {
            return a.Left == b.Left && a.Top == b.Top && a.Right == b.Right && a.Bottom == b.Bottom;
        }

        public static bool operator !=(Thickness a, Thickness b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            return obj is Thickness && this == (Thickness)obj;
        }

        public override int GetHashCode()
        {
            return Left.GetHashCode() ^ Top.GetHashCode() ^ Right.GetHashCode() ^ Bottom.GetHashCode();
        }

        public override string ToString()
        {
            return Left + "," + Top + "," + Right + "," + Bottom;
        }
    }
}
