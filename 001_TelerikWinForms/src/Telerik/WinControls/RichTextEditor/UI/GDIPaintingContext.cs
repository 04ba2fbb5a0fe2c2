/*
 * Implements the abstract painting context on top of a GDI+ Graphics, handing each drawing
 * primitive to the matching Graphics call. The Graphics given to the constructor is kept for the
 * life of the context and every method draws on it directly, so it must stay valid while drawing
 * goes on. Scaling goes through the base class, which records the factor and then calls the
 * override here. Inverting a rectangle briefly leaves GDI+ for a native call on the device
 * context.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Security;
using Telerik.WinControls.Paint;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class GDIPaintingContext : PaintingContext
    {
        private Graphics graphics;

        public GDIPaintingContext(Graphics graphics)
        {
            this.Graphics = graphics;
        }

        protected Graphics Graphics
        {
            get
            {
                return this.graphics;
            }
            set
            {
                this.graphics = value;
                // Any non-null Graphics gets ClearType grid-fitted text. A null value is stored as
                // is, and any drawing call on the context would then throw.
                if (this.graphics != null)
                {
                    this.graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;
                }
            }
        }

        private Font GetScaledFont(Font f, float scale)
        {
            return new Font(f.FontFamily, f.SizeInPoints * scale, f.Style, GraphicsUnit.Point, f.GdiCharSet, f.GdiVerticalFont);
        }

        [SecuritySafeCritical]
        public override void InvertRectangle(RectangleF rectangle)
        {
            // GDI+ calls on this Graphics are not allowed while its device context is held, so
            // nothing else may draw on it between GetHdc and the ReleaseHdc below.
            IntPtr dc = this.graphics.GetHdc();
            // Float edges are truncated, and the native rectangle takes right and bottom edges
            // rather than a size: X 10.7 with Width 5.6 gives left 10 and right (int)16.3, which
            // is 16.
            NativeMethods.RECT r = new NativeMethods.RECT((int)rectangle.X, (int)rectangle.Y, (int)(rectangle.X + rectangle.Width), (int)(rectangle.Y + rectangle.Height));
            NativeMethods.InvertRect(dc, ref r);
            this.graphics.ReleaseHdc();
        }

        public override void FillRectangle(RectangleF rectanlge, Brush color)
        {
            this.graphics.FillRectangle(color, rectanlge);
        }

        public override void DrawRectangle(RectangleF rectangle, Pen pen)
        {
            this.graphics.DrawRectangle(pen, rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height);
        }

        public override void FillEllipse(RectangleF rectanlge, Brush color)
        {
            this.graphics.FillEllipse(color, rectanlge);
        }

        public override void DrawEllipse(RectangleF rectangle, Pen pen)
        {
            this.graphics.DrawEllipse(pen, rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height);
        }

        public override void DrawLine(PointF startPoint, PointF endPoint, Pen pen)
        {
            this.graphics.DrawLine(pen, startPoint, endPoint);
        }

        public override void DrawLines(PointF[] points, Pen pen)
        {
            this.graphics.DrawLines(pen, points);
        }

        public override void DrawPolygon(PointF[] points, Pen pen)
        {
            this.graphics.DrawPolygon(pen, points);
        }

        public override void DrawPath(PointF[] points, Pen pen)
        {
            // AddLines joins the points into one open figure, so unlike DrawPolygon the last point
            // is not linked back to the first. The path is disposed once drawn.
            using (GraphicsPath path = new GraphicsPath())
            {
                path.AddLines(points);
                this.graphics.DrawPath(pen, path);
            }
        }

        public override void FillPolygon(PointF[] points, Brush brush)
        {
            this.graphics.FillPolygon(brush, points);
        }

        protected override void ScaleTransformationOverride(float x, float y)
        {
            // Graphics.ScaleTransform composes with whatever transform the Graphics already has.
            // ResetTransformationOverride is what returns it to identity.
            this.graphics.ScaleTransform(x, y);
        }

        protected override void ResetTransformationOverride()
        {
            this.graphics.ResetTransform();
        }

        public override void DrawImage(System.Drawing.Image image, RectangleF rectangle, double opacity)
        {
            // Below full opacity the rectangle is truncated to whole pixels, so (1.9, 2.2, 10.8,
            // 5.5) becomes (1, 2, 10, 5), and the whole source image is drawn through opacity
            // attributes. At 1.0 or more the image is drawn unchanged into the float rectangle.
            if (opacity < 1.0)
            {
                System.Drawing.Rectangle rect = new System.Drawing.Rectangle((int)rectangle.X, (int)rectangle.Y, (int)rectangle.Width, (int)rectangle.Height);
                ImageAttributes attributes = RadGdiGraphics.GetOpacityAttributes((float)opacity);
                this.graphics.DrawImage(image, rect, 0, 0, image.Size.Width, image.Size.Height, GraphicsUnit.Pixel, attributes);
            }
            else
            {
                this.graphics.DrawImage(image, rectangle);
            }
        }
    }
}
