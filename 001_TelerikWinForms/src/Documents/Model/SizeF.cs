using System;
using System.ComponentModel;
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders.Html;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Width and height as floats. Arithmetic works on each component separately and never clamps,
    /// so a result can be negative.
    /// </summary>
    [TypeConverter(typeof(SizeFConverter))]
    public struct SizeF
    {
        #region Static members

        /// <summary>
        /// The default struct has both components 0, so IsEmpty is true for it.
        /// </summary>
        public static readonly SizeF Empty = new SizeF();

        #endregion

        #region Properties

        /// <summary>
        /// Gets a value indicating whether this <see cref="SizeF"/> is empty, eg The width and height are 0.
        /// </summary>
        /// <value><c>true</c> if empty; otherwise, <c>false</c>.</value>
        [Browsable(false)]
        public bool IsEmpty
        {
            // Exact float comparison. Negative zero counts as 0, but a tiny nonzero rounding
            // residue does not.
            get { return Width == 0 && Height == 0; }
        }

        /// <summary>
        /// Gets or sets the width in pixels of this <see cref="SizeF"/>.
        /// </summary>
        /// <value>The width of the size.</value>
        public float Width { get; set; }

        /// <summary>
        /// Gets or sets the height in pixels of this <see cref="SizeF"/>.
        /// </summary>
        /// <value>The height of the size.</value>
        public float Height { get; set; }

        #endregion

        /// <summary>
        /// Performs an implicit conversion from <see cref="SizeF"/> to <see cref="System.Drawing.SizeF"/>.
        /// </summary>
        /// <param name="size">The size.</param>
        /// <returns>The size in pixels; Width in X, Height in Y</returns>
        public static implicit operator System.Drawing.SizeF(SizeF size)
        {
            return new System.Drawing.SizeF(size.Width, size.Height);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SizeF"/> struct from a <see cref="SizeF"/> by copying its width and height
        /// </summary>
        /// <param name="size">The size.</param>
        public SizeF(SizeF size)
            : this()
        {
            this.Width = size.Width;
            this.Height = size.Height;
        }

        public SizeF(Telerik.WinControls.RichTextEditor.UI.Size size)
            : this()
        {
            this.Width = size.Width;
            this.Height = size.Height;
        }

        /// <summary>
        /// X becomes Width and Y becomes Height.
        /// </summary>
        public SizeF(PointF point)
            : this()
        {
            this.Width = point.X;
            this.Height = point.Y;
        }

        public SizeF(float width, float height)
            : this()
        {
            this.Width = width;
            this.Height = height;
        }

        #region Operators

        /// <summary>
        /// Adds each component separately, e.g. (3,5) + (4,1) = (7,6).
        /// </summary>
        public static SizeF operator +(SizeF size1, SizeF size2)
        {
            return SizeF.Add(size1, size2);
        }

        /// <summary>
        /// Subtracts each component separately with no floor at zero, e.g. (3,5) - (4,1) = (-1,4).
        /// </summary>
        public static SizeF operator -(SizeF size1, SizeF size2)
        {
            return SizeF.Subtract(size1, size2);
        }

        public override bool Equals(object obj)
        {
            if (!(obj is SizeF))
            {
                return false;
            }

            SizeF other = (SizeF)obj;
            return other.Width == this.Width && other.Height == this.Height && other.GetType().Equals(this.GetType());
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Plain float equality, so a size with a NaN component is never equal to itself.
        /// </summary>
        public static bool operator ==(SizeF size1, SizeF size2)
        {
            return size1.Width == size2.Width && size1.Height == size2.Height;
        }

        public static bool operator !=(SizeF size1, SizeF size2)
        {
            return !(size1 == size2);
        }

        public static explicit operator PointF(SizeF size)
        {
            return new PointF(size.Width, size.Height);
        }

        #endregion

        #region Public methods

        public static SizeF Add(SizeF size1, SizeF size2)
        {
            return new SizeF(size1.Width + size2.Width, size1.Height + size2.Height);
        }

        public static SizeF Subtract(SizeF size1, SizeF size2)
        {
            return new SizeF(size1.Width - size2.Width, size1.Height - size2.Height);
        }

        public PointF ToPointF()
        {
            return (PointF)this;
        }

        public Telerik.WinControls.RichTextEditor.UI.Size ToSize()
        {
            return new Telerik.WinControls.RichTextEditor.UI.Size(Width, Height);
        }

        /// <summary>
        /// float.ToString() uses the current culture, so some cultures print a comma as the decimal
        /// separator.
        /// </summary>
        public override string ToString()
        {
            return "{Width=" + this.Width.ToString() + ", Height=" + this.Height.ToString() + "}";
        }

        #endregion
    }
}
