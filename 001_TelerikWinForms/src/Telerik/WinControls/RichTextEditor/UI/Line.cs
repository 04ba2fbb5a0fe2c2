/*
 * Draws a straight line shape in one of two ways. Normally it strokes the segment from (X1,Y1) to
 * (X2,Y2) through the painting context. With TopMost set, it instead inverts a rectangle over the
 * line directly on the host window, using an XOR pattern brush. Inverting an area twice restores
 * its pixels, so previousRect records the last inverted area and PaintCore and OnPropertyChanged
 * invert it again to erase it. PaintCore sets orientation before the brush is built, because the
 * brush layout depends on it.
 */
using System;
using System.Linq;
using System.Drawing;
using Telerik.WinControls.UI;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using Telerik.WinControls.Primitives;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Represents a line.
    /// </summary>
    public sealed class Line : Shape {

		#region Private variablesr definition

		// fields
		private float x1;
		private float y1;
		private float x2;
		private float y2;
		/// <summary>
		/// Vertical when x1 equals x2, Horizontal when y1 equals y2, and Horizontal wins if both
		/// hold; otherwise null. Only Horizontal makes the brush pattern vary by column; null and
		/// Vertical both vary it by row.
		/// </summary>
		private System.Windows.Forms.Orientation? orientation;
		private System.Drawing.Rectangle? previousRect;

		#endregion

		#region declaration
		/// <summary>
		/// Gets or sets the X1.
		/// </summary>
		/// <value>The X1.</value>
		public double X1
		{
			get { return x1; }
			set { x1 = (float)value; }
		}

		/// <summary>
		/// Gets or sets the Y1.
		/// </summary>
		/// <value>The Y1.</value>
		public double Y1
		{
			get { return y1; }
			set { y1 = (float)value; }
		}

		/// <summary>
		/// Gets or sets the X2.
		/// </summary>
		/// <value>The X2.</value>
		public double X2
		{
			get { return x2; }
			set { x2 = (float)value; }
		}

		/// <summary>
		/// Gets or sets the Y2.
		/// </summary>
		/// <value>The Y2.</value>
		public double Y2
		{
			get { return y2; }
			set { y2 = (float)value; }
		}

        public bool TopMost
        {
            get;
            set;
        }
		#endregion declaration

		protected override void PaintCore(IPaintingContext context)
		{
            if(!TopMost)
            {
                using (Pen stroke = this.GetStrokePen())
                {
                    if (stroke != null)
                    {
                        context.DrawLine(new PointF(x1, y1), new PointF(x2, y2), stroke);
                    }
                }
            }
            else
            {
                this.orientation = null;
                if (this.x1 == this.x2)
                {
                    this.orientation = System.Windows.Forms.Orientation.Vertical;
                }
                if (this.y1 == this.y2)
                {
                    this.orientation = System.Windows.Forms.Orientation.Horizontal;
                }

                // Each side is at least StrokeThickness; for x1=10, y1=5, x2=10, y2=50 and
                // thickness 2 this gives a 2 by 45 rectangle at (10,5). A negative span, such as
                // x2 below x1, also falls back to the thickness.
                System.Drawing.Rectangle rectangle = new System.Drawing.Rectangle((int)this.x1, (int)this.y1, (int)Math.Max(this.StrokeThickness, this.x2 - this.x1),
                    (int)Math.Max(this.StrokeThickness, this.y2 - this.y1));

                // Inverting the old rectangle again restores the pixels under it, erasing the
                // previous line before the new one is drawn.
                if (this.previousRect.HasValue)
                {
                    this.DrawHalftoneLine(this.ElementTree.Control, this.previousRect.Value);
                }

                this.DrawHalftoneLine(this.ElementTree.Control, rectangle);
                this.previousRect = rectangle;
            }
		}

        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if(e.Property == VisibilityProperty)
            {
                // Inverting the last rectangle erases the line from the window, and clearing
                // previousRect stops the next TopMost paint from inverting it once more.
                if((ElementVisibility)e.NewValue != ElementVisibility.Visible)
                {
                    if(this.previousRect.HasValue)
                    {
                        this.DrawHalftoneLine(this.ElementTree.Control, this.previousRect.Value);
                        this.previousRect = null;
                    }
                }
            }
        }

        private IntPtr CreateHalftoneBrush()
        {
            byte[] bytes = new byte[256];

            SolidBrush solidBrush = this.Stroke as SolidBrush;

			Color strokeColor = (solidBrush != null ? solidBrush.Color : Color.Black);


            // The 256 bytes form an 8 by 8 bitmap at 4 bytes per pixel, and each pixel's index is
            // posBytes/4. For Horizontal the index's column (index % 8) chooses the dash slot;
            // otherwise its row (index / 8) does, so posBytes 36 is index 9, column 1 or row 1.
            // Pixels outside a dash stay zero.
            for (int posBytes = 0; posBytes < 256; posBytes += 4)
            {
                int pixel;
                if (this.orientation.HasValue && this.orientation.Value == System.Windows.Forms.Orientation.Horizontal)
                {
                    pixel = (posBytes / 4) % 8;
                }
                else
                {
                    pixel = (posBytes / 4) / 8;
                }

                if (this.MatchesDashPattern(pixel))
                {
                    bytes[posBytes] = 80;
                    bytes[posBytes + 1] = 80;
                    bytes[posBytes + 2] = 80;
                    bytes[posBytes + 3] = 80;
                }
            }

            IntPtr pBitmap = NativeMethods.CreateBitmap(8, 8, 1, 32, bytes);
            NativeMethods.LOGBRUSH logBrush = new NativeMethods.LOGBRUSH();
            logBrush.lbStyle = NativeMethods.BS_PATTERN;
            logBrush.lbHatch = pBitmap;
            // The returned brush handle belongs to the caller, which deletes it after use.
            IntPtr pBrush = NativeMethods.CreateBrushIndirect(logBrush);

            NativeMethods.DeleteObject(new HandleRef(null, pBitmap));
            return pBrush;
        }

        /// <summary>
        /// Treats StrokeDashArray as alternating on and off lengths, starting with on, and reports
        /// whether the pixel falls in an on run. With [2,1], pixels 0 and 1 are on and pixel 2 is
        /// off. Pixel 3 and beyond lie past the pattern and count as on, as does every pixel when
        /// the array is empty.
        /// </summary>
        private bool MatchesDashPattern(int pixel)
        {
            double position = 0;
            for (int i = 0; i < this.StrokeDashArray.Count; i++)
            {
                if (position <= pixel && pixel < position + this.StrokeDashArray[i])
                {
                    return i % 2 == 0;
                }

                position += this.StrokeDashArray[i];
            }

            return true;
        }

        private void DrawHalftoneLine(System.Windows.Forms.Control canvasControl, System.Drawing.Rectangle rectangle1)
		{
            var handle = canvasControl.Handle;
            DrawHalftoneLine(handle, rectangle1, canvasControl);
        }

        [System.Security.Permissions.UIPermission(System.Security.Permissions.SecurityAction.LinkDemand, Window = System.Security.Permissions.UIPermissionWindow.AllWindows)]
        private void DrawHalftoneLine(IntPtr windowHandle, System.Drawing.Rectangle rectangle1, System.Windows.Forms.Control managedBase)
        {
            IntPtr hdc = NativeMethods.GetDCEx(new HandleRef(managedBase, windowHandle), NativeMethods.NullHandleRef, NativeMethods.DCX_CACHE | NativeMethods.DCX_LOCKWINDOWUPDATE);
            IntPtr pBrush = CreateHalftoneBrush();
            IntPtr hOldObject = NativeMethods.SelectObject(new HandleRef(managedBase, hdc), new HandleRef(null, pBrush));

            // PATINVERT XORs the brush pattern into the rectangle, which is what lets a second
            // call with the same rectangle undo the first.
            NativeMethods.PatBlt(new HandleRef(managedBase, hdc), rectangle1.X, rectangle1.Y, rectangle1.Width, rectangle1.Height, NativeMethods.PATINVERT);
            // The previous object is selected back before the brush is deleted, and the DC is
            // released last.
            NativeMethods.SelectObject(new HandleRef(managedBase, hdc), new HandleRef(null, hOldObject));
            NativeMethods.DeleteObject(new HandleRef(null, pBrush));

            NativeMethods.ReleaseDC(new HandleRef(managedBase, windowHandle), new HandleRef(null, hdc));

        }
    }
}
