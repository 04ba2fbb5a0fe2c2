/*
 * Stores width and height as floats and converts to and from the drawing size types. Values passed
 * as doubles therefore lose precision on the way in. Rounding to the integer System.Drawing.Size
 * is done only by an explicit method call.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// A size of the editor's UI layer, in device-independent pixels.
    /// </summary>
    public struct Size
    {
        public static readonly Size Empty = new Size();

        /// <summary>
        /// Chaining to the default constructor lets the auto-property setters run in a struct
        /// constructor.
        /// </summary>
        public Size(float width, float height)
            : this()
        {
            this.Width = width;
            this.Height = height;
        }

        /// <summary>
        /// Narrows to float: 0.1 is stored as roughly 0.100000001.
        /// </summary>
        public Size(double width, double height)
            : this((float)width, (float)height)
        {
        }

        public float Width { get; set; }
        public float Height { get; set; }

        /// <summary>
        /// Both dimensions must be exactly zero: Size(0, 5) and Size(-1, -1) are not empty.
        /// </summary>
        public bool IsEmpty { get { return Width == 0 && Height == 0; } }

        public SizeF ToSizeF()
        {
            return new SizeF(Width, Height);
        }

        public System.Drawing.Size ToSize()
        {
            // Halves round to the nearest even number, so 2.5 by 3.5 becomes 2 by 4.
            return new System.Drawing.Size((int)System.Math.Round(Width), (int)System.Math.Round(Height));
        }

        public static implicit operator System.Drawing.SizeF(Size size)
        {
            return new System.Drawing.SizeF(size.Width, size.Height);
        }

        public static implicit operator Size(System.Drawing.SizeF size)
        {
            return new Size(size.Width, size.Height);
        }

        public static implicit operator Size(System.Drawing.Size size)
        {
            return new Size(size.Width, size.Height);
        }

        public static implicit operator SizeF(Size size)
        {
            return new SizeF(size.Width, size.Height);
        }

        public static implicit operator Size(SizeF size)
        {
            return new Size(size.Width, size.Height);
        }

        public static bool operator ==(Size a, Size b)
        {
            // Compares the floats exactly, with no tolerance.
            return a.Width == b.Width && a.Height == b.Height;
        }

        public static bool operator !=(Size a, Size b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            return obj is Size && this == (Size)obj;
        }

        public override int GetHashCode()
        {
            // Shifting Height's hash makes 3x4 and 4x3 usually hash differently.
            return Width.GetHashCode() ^ (Height.GetHashCode() << 1);
        }

        public override string ToString()
        {
            // Formatted with the current culture's number format.
            return Width + "," + Height;
        }
    }
}
