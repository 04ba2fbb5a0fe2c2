/*
 * Paints a small square table adorner icon by hand. It fills a white background and draws a
 * one-pixel border, using one color for the top and left edges and another for the right and
 * bottom. A centered cross in a third color gets a three-pixel crossbar near each arm's end.
 * InitializeFields turns off antialiasing so the one-pixel rectangles stay sharp, makes the icon
 * focusable and lets it handle mouse input without passing it to its parent.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using Telerik.WinControls.Paint;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class TableAdornerIcon : FrameworkElement
    {
		protected override void InitializeFields()
		{
			base.InitializeFields();
			this.SmoothingMode = SmoothingMode.None;
            this.CanFocus = true;
            this.ShouldHandleMouseInput = true;
            this.NotifyParentOnMouseInput = false;
		}

		protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
		{
			base.PaintElement(graphics, angle, scale);
            
            ColorConverter converter = new ColorConverter();
            graphics.FillRectangle(new RectangleF(PointF.Empty, this.Bounds.Size), Colors.White);
            graphics.FillRectangle(new RectangleF(PointF.Empty, new SizeF(1, this.Size.Height)), (Color)converter.ConvertFromString("#BBBBBB"));
            graphics.FillRectangle(new RectangleF(PointF.Empty, new SizeF(this.Size.Width, 1)), (Color)converter.ConvertFromString("#BBBBBB"));

            graphics.FillRectangle(new RectangleF(new PointF(this.Size.Width - 1, 0), new SizeF(1, this.Size.Height)), (Color)converter.ConvertFromString("#8F8F8F"));
            graphics.FillRectangle(new RectangleF(new PointF(0, this.Size.Height - 1), new SizeF(this.Size.Width, 1)), (Color)converter.ConvertFromString("#8F8F8F"));

            // The cross arms are centered and inset 2 pixels from the edges; for width 11 the
            // vertical bar sits at x 5 and covers rows 2 through height minus 3.
            graphics.FillRectangle(new RectangleF(new PointF((this.Size.Width - 1f) / 2f, 2), new SizeF(1, this.Size.Height - 4)), (Color)converter.ConvertFromString("#3768C4"));
            graphics.FillRectangle(new RectangleF(new PointF(2, (this.Size.Height - 1f) / 2f), new SizeF(this.Size.Width - 4, 1)), (Color)converter.ConvertFromString("#3768C4"));

            // Each crossbar is 3 pixels long and centered on its arm: for width 11, x = (11-3)/2 =
            // 4, covering columns 4 to 6 around the bar at 5.
            graphics.FillRectangle(new RectangleF(new PointF((this.Size.Width - 3f) / 2f, 3), new SizeF(3, 1)), (Color)converter.ConvertFromString("#3768C4"));
            graphics.FillRectangle(new RectangleF(new PointF((this.Size.Width - 3f) / 2f, this.Size.Height - 4), new SizeF(3, 1)), (Color)converter.ConvertFromString("#3768C4"));

            graphics.FillRectangle(new RectangleF(new PointF(3, (this.Size.Height - 3f) / 2f), new SizeF(1, 3)), (Color)converter.ConvertFromString("#3768C4"));
            graphics.FillRectangle(new RectangleF(new PointF(this.Size.Width - 4, (this.Size.Height - 3f) / 2f), new SizeF(1, 3)), (Color)converter.ConvertFromString("#3768C4"));

		}

		/// <summary>
		/// Always reports being inside the clip, so the icon is never skipped because of clip
		/// bounds.
		/// </summary>
		protected override bool IsInVisibleClipBounds(System.Drawing.Rectangle clipRectangle)
		{
			return true;
		}
    }
}
