using System.Drawing;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// The mark that shows where dragged content will be dropped: a caret-like vertical bar,
    /// placed by its margin and as tall as the line it points into.
    /// </summary>
    public class DropPositionMarker : FrameworkElement
    {
        /// <summary>The width of the bar in pixels.</summary>
        public const float MarkerWidth = 2f;

        public DropPositionMarker()
        {
            this.MarkerBrush = new SolidBrush(System.Drawing.Color.Black);
            this.IsHitTestVisible = false;
        }

        public Brush MarkerBrush { get; set; }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            base.MeasureOverride(availableSize);
            return new SizeF(MarkerWidth, (float)this.Height);
        }

        protected override void PaintCore(IPaintingContext context)
        {
            if (this.Height > 0 && this.MarkerBrush != null)
            {
                context.FillRectangle(new RectangleF(0, 0, MarkerWidth, (float)this.Height), this.MarkerBrush);
            }
        }
    }
}
