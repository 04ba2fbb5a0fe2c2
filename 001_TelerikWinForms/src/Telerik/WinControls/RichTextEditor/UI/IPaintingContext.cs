/*
 * Drawing calls take System.Drawing pens, brushes, points and rectangles, so elements such as
 * Image and DropPositionMarker paint in their own coordinates through one interface.
 */
using System.Drawing;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// The surface the editor's elements paint themselves on (implemented by PaintingContext/GDIPaintingContext).
    /// </summary>
    public interface IPaintingContext
    {
        SizeF ScaleFactor { get; }

        RectangleF ClipBounds { get; set; }

        void FillRectangle(RectangleF rectanlge, Brush color);

        void DrawRectangle(RectangleF rectangle, Pen pen);

        void FillEllipse(RectangleF rectanlge, Brush color);

        void DrawEllipse(RectangleF rectangle, Pen pen);

        void InvertRectangle(RectangleF rectangle);

        void DrawLine(PointF startPoint, PointF endPoint, Pen pen);

        void DrawLines(PointF[] pointF, Pen pen);

        void DrawPolygon(PointF[] pointF, Pen pen);

        void DrawPath(PointF[] pointF, Pen pen);

        void FillPolygon(PointF[] pointF, Brush brush);

        /// <summary>
        /// Image passes its own Opacity here, with the target rectangle computed by
        /// GetTargetRectangle.
        /// </summary>
        void DrawImage(System.Drawing.Image image, RectangleF rectangle, double opacity);

        /// <summary>
        /// Scales the drawing that follows by x and y until ResetTransformation clears it.
        /// </summary>
        void ScaleTransformation(float x, float y);

        void ResetTransformation();
    }
}
