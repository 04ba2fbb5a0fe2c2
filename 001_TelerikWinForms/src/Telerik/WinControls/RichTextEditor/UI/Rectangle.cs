using System;
using System.Linq;
using System.Drawing;
using Telerik.WinControls.UI;
using System.Drawing.Drawing2D;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Represents a rectangle.
    /// </summary>
    public class Rectangle : Shape
    {
		/// <summary>
		/// When implemented in a derived class, returns class-specific
		/// System.Drawing.SizeF for control.
		/// </summary>
		/// <param name="availableSize">The available size that has been given by the layout system.</param>
		/// <returns>The System.Drawing.SizeF of this <see cref="Telerik.WinControls.RadElement"/> after measurement.</returns>
		protected override SizeF MeasureOverride(SizeF availableSize)
		{
			float width = availableSize.Width;
            float height = availableSize.Height;

			// With no constraint in either direction, the desired size collapses to a square the
			// size of the stroke.
			if (float.IsInfinity(width) && float.IsInfinity(height))
			{
				return new SizeF((float)StrokeThickness, (float)StrokeThickness);
			}

			// Width is clamped to the smaller side. For example, 100x40 gives 40x40, and infinite
			// x 30 gives 30x30.
			if (float.IsInfinity(width) || float.IsInfinity(height))
			{
				width = System.Math.Min(width, height);
				height = width;
			}
			else
			{
				width = System.Math.Min(width, height);
			}

			return new SizeF(width, height);
		}


        protected override void PaintCore(IPaintingContext context)
        {
			// With AutoSize, one pixel is taken off each side so the stroke on the right and
			// bottom edges stays inside the element. For example, 20x10 paints a 19x9 rectangle.
			// Math.Max keeps a zero size from going negative.
			System.Drawing.Size size = this.AutoSize ? new System.Drawing.Size(Math.Max(0, this.Size.Width - 1), Math.Max(0, this.Size.Height - 1)) : this.Size;
            System.Drawing.Rectangle rectangle = new System.Drawing.Rectangle(System.Drawing.Point.Empty, size);
            
            if (this.Fill != null)
            {
                context.FillRectangle(rectangle, this.Fill);
            }

			using (Pen stroke = this.GetStrokePen())
			{
				if (stroke != null)
				{
                    context.DrawRectangle(rectangle, stroke);
				}
			}
        }
    }
}
