/*
 * Defines the abstract drawing surface used by rich text rendering. Subclasses supply the
 * primitives for rectangles, ellipses, lines, polygons, paths, images and inversion, while the
 * base class keeps the current scale factor and a clip rectangle. ScaleTransformation and
 * ResetTransformation first update ScaleFactor and then call the subclass override, so a subclass
 * only has to apply the transform to its own surface.
 */
using System.Drawing;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public abstract class PaintingContext : IPaintingContext
    {
        /// <summary>
        /// Starts at (1, 1). Afterwards it holds the arguments of the last ScaleTransformation, or
        /// (1, 1) again after ResetTransformation.
        /// </summary>
        private SizeF scaleFactor = new SizeF(1f, 1f);
        /// <summary>
        /// Only stored and returned here; nothing in this class applies it to drawing.
        /// </summary>
        private RectangleF clipBounds;

        public abstract void FillRectangle(RectangleF rectanlge, Brush color);
        public abstract void DrawRectangle(RectangleF rectangle, Pen pen);
        public abstract void FillEllipse(RectangleF rectanlge, Brush color);
        public abstract void DrawEllipse(RectangleF rectangle, Pen pen);
        public abstract void InvertRectangle(RectangleF rectangle);
        public abstract void DrawLine(PointF startPoint, PointF endPoint, Pen pen);
        public abstract void DrawLines(PointF[] pointF, Pen pen);
        public abstract void DrawPolygon(PointF[] pointF, Pen pen);
        public abstract void DrawPath(PointF[] pointF, Pen pen);
        public abstract void FillPolygon(PointF[] pointF, Brush brush);
        public abstract void DrawImage(System.Drawing.Image image, RectangleF rectangle, double opacity);

        public SizeF ScaleFactor
        {
            get
            {
                return scaleFactor;
            }
            protected set
            {
                this.scaleFactor = value;
            }
        }

        public RectangleF ClipBounds
        {
            get
            {
                return this.clipBounds;
            }
            set
            {
                this.clipBounds = value;
            }
        }

        protected abstract void ScaleTransformationOverride(float x, float y);
        protected abstract void ResetTransformationOverride();

        public void ScaleTransformation(float x, float y)
        {
            this.ScaleFactor = new SizeF(x, y);
            this.ScaleTransformationOverride(x, y);
        }

        public void ResetTransformation()
        {
            this.ScaleFactor = new SizeF(1f, 1f);
            this.ResetTransformationOverride();
        }
    }
}
