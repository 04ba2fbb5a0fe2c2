// Stands in for the Telerik WinControls primitives and layouts (Telerik.WinControls.Primitives, StackLayoutElement)
// and the scroll bar element (RadScrollBarElement, ScrollBarThumb): small elements that draw a fill, a border, a
// line, text or an image, stack their children, or scroll a value with a draggable thumb.
using System;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.Paint;
using Telerik.WinControls.UI;

namespace Telerik.WinControls.Primitives
{
    public class BasePrimitive : VisualElement
    {
        public GradientStyles GradientStyle { get; set; } = GradientStyles.Solid;

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.ShouldHandleMouseInput = false;
        }
    }

    public class FillPrimitive : BasePrimitive
    {
        public Color BackColor2 { get; set; }

        public int NumberOfColors { get; set; } = 2;

        /// <summary>
        /// This stub fills only with the solid BackColor and ignores GradientStyle, BackColor2 and
        /// NumberOfColors. Telerik's FillPrimitive uses them to paint linear, radial and other
        /// gradients across up to four back colours. A fully transparent or empty BackColor paints
        /// nothing here.
        /// </summary>
        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            Color c = this.BackColor;
            if (!c.IsEmpty && c.A > 0)
            {
                graphics.FillRectangle(new Rectangle(Point.Empty, this.Size), c);
            }
        }
    }

    /// <summary>A border: one rectangle (SingleBorder) or four edges with their own widths and colours (FourBorders).</summary>
    public class BorderPrimitive : BasePrimitive
    {
        public BorderBoxStyle BoxStyle { get; set; }

        public RadFitToSizeMode FitToSizeMode { get; set; }

        public float Width { get; set; } = 1f;

        public float LeftWidth { get; set; } = 1f;
        public float TopWidth { get; set; } = 1f;
        public float RightWidth { get; set; } = 1f;
        public float BottomWidth { get; set; } = 1f;

        public Color LeftColor { get; set; } = Color.Empty;
        public Color TopColor { get; set; } = Color.Empty;
        public Color RightColor { get; set; } = Color.Empty;
        public Color BottomColor { get; set; } = Color.Empty;

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            Size s = this.Size;
            if (s.Width <= 0 || s.Height <= 0)
            {
                return;
            }

            if (this.BoxStyle == BorderBoxStyle.FourBorders)
            {
                Color fallback = this.ForeColor;
                Edge(graphics, new RectangleF(0, 0, this.LeftWidth, s.Height), this.LeftColor, fallback);
                Edge(graphics, new RectangleF(0, 0, s.Width, this.TopWidth), this.TopColor, fallback);
                Edge(graphics, new RectangleF(s.Width - this.RightWidth, 0, this.RightWidth, s.Height), this.RightColor, fallback);
                Edge(graphics, new RectangleF(0, s.Height - this.BottomWidth, s.Width, this.BottomWidth), this.BottomColor, fallback);
                return;
            }

            // Every style other than FourBorders, including OuterInnerBorders, falls through to
            // this branch in this stub. It draws a one-pixel rectangle in ForeColor whatever Width
            // holds. Telerik's BorderPrimitive uses Width as the line thickness and draws an outer
            // and an inner border for OuterInnerBorders.
            Color c = this.ForeColor;
            if (c.A > 0)
            {
                graphics.DrawRectangle(new Rectangle(0, 0, s.Width - 1, s.Height - 1), c);
            }
        }

        private static void Edge(IGraphics graphics, RectangleF r, Color color, Color fallback)
        {
            // An edge colour left Empty takes ForeColor, so setting only some of the four colours
            // keeps the rest in the element's foreground colour. An edge whose width is zero or
            // less is skipped.
            Color c = color.IsEmpty ? fallback : color;
            if (r.Width > 0 && r.Height > 0 && c.A > 0)
            {
                graphics.FillRectangle(r, c);
            }
        }
    }

    public class LinePrimitive : BasePrimitive
    {
        public SepOrientation SeparatorOrientation { get; set; }

        public int LineWidth { get; set; } = 1;

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            return this.SeparatorOrientation == SepOrientation.Horizontal ? new SizeF(0, this.LineWidth) : new SizeF(this.LineWidth, 0);
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            Color c = this.BackColor.IsEmpty ? SystemColors.ControlDark : this.BackColor;
            Size s = this.Size;
            if (this.SeparatorOrientation == SepOrientation.Horizontal)
            {
                graphics.FillRectangle(new Rectangle(0, (s.Height - this.LineWidth) / 2, s.Width, this.LineWidth), c);
            }
            else
            {
                graphics.FillRectangle(new Rectangle((s.Width - this.LineWidth) / 2, 0, this.LineWidth, s.Height), c);
            }
        }
    }

    /// <summary>Draws its text (wrapped when TextWrap) with the inherited font and colour.</summary>
    public class TextPrimitive : BasePrimitive
    {
        private string text = string.Empty;

        public string Text
        {
            get { return this.text; }
            set
            {
                this.text = value ?? string.Empty;
                this.InvalidateMeasure();
                this.Invalidate();
            }
        }

        public ContentAlignment TextAlignment { get; set; } = ContentAlignment.MiddleLeft;

        public bool TextWrap { get; set; }

        public System.Drawing.Text.TextRenderingHint TextRenderingHint { get; set; } = System.Drawing.Text.TextRenderingHint.SystemDefault;

        private TextFormatFlags Flags
        {
            get { return LightVisualElement.ToFlags(this.TextAlignment) | (this.TextWrap ? TextFormatFlags.WordBreak : TextFormatFlags.SingleLine); }
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            if (string.IsNullOrEmpty(this.text))
            {
                return SizeF.Empty;
            }

            Size proposed = this.TextWrap && !float.IsInfinity(availableSize.Width) && availableSize.Width > 0 ? new Size((int)availableSize.Width, int.MaxValue) : new Size(int.MaxValue, int.MaxValue);
            return TextRenderer.MeasureText(this.text, this.Font, proposed, this.Flags);
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            Graphics g = graphics.UnderlayGraphics as Graphics;
            if (g != null && !string.IsNullOrEmpty(this.text))
            {
                g.TextRenderingHint = this.TextRenderingHint;
                Color color = this.Enabled ? this.ForeColor : SystemColors.GrayText;
                TextRenderer.DrawText(g, this.text, this.Font, new Rectangle(Point.Empty, this.Size), color, this.Flags | TextFormatFlags.EndEllipsis);
            }
        }
    }

    public class ImagePrimitive : BasePrimitive
    {
        public Image Image { get; set; }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            return this.Image == null ? SizeF.Empty : (SizeF)this.Image.Size;
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            Graphics g = graphics.UnderlayGraphics as Graphics;
            if (g != null && this.Image != null)
            {
                g.DrawImage(this.Image, LightVisualElement.Align(new Rectangle(Point.Empty, this.Size), this.Image.Size, ContentAlignment.MiddleCenter));
            }
        }
    }
}

namespace Telerik.WinControls.UI
{
    /// <summary>Stacks its children horizontally or vertically.</summary>
    public class StackLayoutElement : LightVisualElement
    {
        public Orientation Orientation { get; set; } = Orientation.Horizontal;

        public int ElementSpacing { get; set; }

        /// <summary>
        /// This stub stores FitInAvailableSize but never reads it. Children keep their desired
        /// length along the stack even when the total overflows the available size. In Telerik,
        /// setting it makes the layout fit the elements into the available size.
        /// </summary>
        public bool FitInAvailableSize { get; set; }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            Padding inner = this.GetInnerPadding();
            SizeF available = new SizeF(Math.Max(0, availableSize.Width - inner.Horizontal), Math.Max(0, availableSize.Height - inner.Vertical));
            float main = 0, cross = 0;
            int count = 0;
            foreach (RadElement child in this.Children)
            {
                if (!this.ShouldMeasureChild(child))
                {
                    continue;
                }

                child.Measure(this.Orientation == Orientation.Horizontal ? new SizeF(float.PositiveInfinity, available.Height) : new SizeF(available.Width, float.PositiveInfinity));
                SizeF d = child.DesiredSize;
                main += this.Orientation == Orientation.Horizontal ? d.Width : d.Height;
                cross = Math.Max(cross, this.Orientation == Orientation.Horizontal ? d.Height : d.Width);
                count++;
            }

            if (count > 1)
            {
                main += this.ElementSpacing * (count - 1);
            }

            return this.Orientation == Orientation.Horizontal
                ? new SizeF(main + inner.Horizontal, cross + inner.Vertical)
                : new SizeF(cross + inner.Horizontal, main + inner.Vertical);
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            RectangleF client = this.GetClientRectangle(finalSize);
            float pos = this.Orientation == Orientation.Horizontal ? client.X : client.Y;
            foreach (RadElement child in this.Children)
            {
                if (!this.ShouldArrangeChild(child))
                {
                    continue;
                }

                SizeF d = child.DesiredSize;
                if (this.Orientation == Orientation.Horizontal)
                {
                    child.Arrange(new RectangleF(pos, client.Y, d.Width, client.Height));
                    pos += d.Width + this.ElementSpacing;
                }
                else
                {
                    child.Arrange(new RectangleF(client.X, pos, client.Width, d.Height));
                    pos += d.Height + this.ElementSpacing;
                }
            }

            return finalSize;
        }
    }

    public enum ScrollType
    {
        Vertical,
        Horizontal
    }

    public class ScrollBarParameters
    {
        public ScrollBarParameters(int minimum, int maximum, int smallChange, int largeChange)
        {
            this.Minimum = minimum;
            this.Maximum = maximum;
            this.SmallChange = smallChange;
            this.LargeChange = largeChange;
        }

        public int Minimum { get; set; }
        public int Maximum { get; set; }
        public int SmallChange { get; set; }
        public int LargeChange { get; set; }
    }

    /// <summary>The draggable thumb of a scroll bar.</summary>
    public class ScrollBarThumb : RadItem
    {
        private Point dragStart;
        private int dragValue;

        internal RadScrollBarElement ScrollBar { get { return this.Parent as RadScrollBarElement; } }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            Size s = this.Size;
            graphics.FillRectangle(new Rectangle(1, 1, Math.Max(0, s.Width - 2), Math.Max(0, s.Height - 2)), this.IsMouseOver || this.Capture ? SystemColors.ControlDarkDark : SystemColors.ControlDark);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button == MouseButtons.Left && this.ScrollBar != null)
            {
                this.dragStart = e.Location;
                this.dragValue = this.ScrollBar.Value;
                this.Capture = true;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            RadScrollBarElement bar = this.ScrollBar;
            if (this.Capture && bar != null && (Control.MouseButtons & MouseButtons.Left) != 0)
            {
                int delta = bar.ScrollType == ScrollType.Vertical ? e.Y - this.dragStart.Y : e.X - this.dragStart.X;
                bar.Value = bar.Clamp(this.dragValue + bar.PixelsToValue(delta));
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            this.Capture = false;
        }
    }

    /// <summary>A scroll bar: a track with a thumb sized to LargeChange; clicking the track pages, dragging the thumb scrolls.</summary>
    public class RadScrollBarElement : RadItem
    {
        private readonly ScrollBarThumb thumb;
        private int minimum;
        private int maximum = 100;
        private int value;
        private int smallChange = 1;
        private int largeChange = 10;

        /// <summary>
        /// This stub adds only the thumb as a child. Telerik's RadScrollBarElement also has two
        /// arrow buttons (FirstButton and SecondButton) at the ends of the track. Here the only
        /// pointer controls are dragging the thumb, clicking the track to page and turning the
        /// wheel, and the thumb's travel spans the whole track length.
        /// </summary>
        public RadScrollBarElement()
        {
            this.thumb = new ScrollBarThumb();
            this.Children.Add(this.thumb);
        }

        public event EventHandler ValueChanged;
        public event ScrollEventHandler Scroll;
        public event EventHandler ScrollParameterChanged;

        public ScrollType ScrollType { get; set; } = ScrollType.Vertical;

        public ScrollBarThumb ThumbElement { get { return this.thumb; } }

        public int Minimum
        {
            get { return this.minimum; }
            set { if (this.minimum != value) { this.minimum = value; this.ParametersChanged(); } }
        }

        public int Maximum
        {
            get { return this.maximum; }
            set { if (this.maximum != value) { this.maximum = value; this.ParametersChanged(); } }
        }

        public int SmallChange
        {
            get { return this.smallChange; }
            set { if (this.smallChange != value) { this.smallChange = value; this.ParametersChanged(); } }
        }

        public int LargeChange
        {
            get { return this.largeChange; }
            set { if (this.largeChange != value) { this.largeChange = value; this.ParametersChanged(); } }
        }

        public int Value
        {
            get { return this.value; }
            set
            {
                if (this.ClampValue)
                {
                    value = this.Clamp(value);
                }
                else if (value < this.minimum || value > this.maximum)
                {
                    throw new ArgumentOutOfRangeException("value", "Value must be between Minimum and Maximum.");
                }

                if (this.value != value)
                {
                    int old = this.value;
                    this.value = value;
                    this.InvalidateArrange();
                    this.Invalidate();
                    EventHandler h = this.ValueChanged;
                    if (h != null) { h(this, EventArgs.Empty); }
                    ScrollEventHandler s = this.Scroll;
                    if (s != null) { s(this, new ScrollEventArgs(ScrollEventType.ThumbPosition, old, value, this.ScrollType == ScrollType.Vertical ? ScrollOrientation.VerticalScroll : ScrollOrientation.HorizontalScroll)); }
                }
            }
        }

        public ScrollBarParameters GetParameters()
        {
            return new ScrollBarParameters(this.minimum, this.maximum, this.smallChange, this.largeChange);
        }

        public void SetParameters(ScrollBarParameters parameters)
        {
            this.minimum = parameters.Minimum;
            this.maximum = parameters.Maximum;
            this.smallChange = parameters.SmallChange;
            this.largeChange = parameters.LargeChange;
            this.ParametersChanged();
        }

        /// <summary>When set, values are kept between Minimum and the last page (Maximum - LargeChange + 1).</summary>
        public bool ClampValue { get; set; }

        /// <summary>The highest value the thumb can reach: Maximum - LargeChange + 1.</summary>
        internal int Clamp(int value)
        {
            int max = Math.Max(this.minimum, this.maximum - this.largeChange + 1);
            return Math.Max(this.minimum, Math.Min(max, value));
        }

        public void PerformSmallIncrement(int numSteps) { this.Value = this.Clamp(this.value + numSteps * this.smallChange); }
        public void PerformSmallDecrement(int numSteps) { this.Value = this.Clamp(this.value - numSteps * this.smallChange); }
        public void PerformLargeIncrement(int numSteps) { this.Value = this.Clamp(this.value + numSteps * this.largeChange); }
        public void PerformLargeDecrement(int numSteps) { this.Value = this.Clamp(this.value - numSteps * this.largeChange); }
        public void PerformFirst() { this.Value = this.minimum; }
        public void PerformLast() { this.Value = this.Clamp(this.maximum); }

        private void ParametersChanged()
        {
            int old = this.value;
            if (this.value > this.maximum) { this.value = this.maximum; }
            if (this.value < this.minimum) { this.value = this.minimum; }
            if (this.ClampValue) { this.value = this.Clamp(this.value); }
            if (old != this.value)
            {
                EventHandler changed = this.ValueChanged;
                if (changed != null) { changed(this, EventArgs.Empty); }
            }

            this.InvalidateArrange();
            this.Invalidate();
            EventHandler h = this.ScrollParameterChanged;
            if (h != null) { h(this, EventArgs.Empty); }
        }

        private int TrackLength { get { return this.ScrollType == ScrollType.Vertical ? this.Size.Height : this.Size.Width; } }

        private int ThumbLength
        {
            get
            {
                int range = Math.Max(1, this.maximum - this.minimum + 1);
                int length = (int)((long)this.TrackLength * Math.Min(range, this.largeChange) / range);
                return Math.Min(this.TrackLength, Math.Max(12, length));
            }
        }

        internal int PixelsToValue(int pixels)
        {
            int free = this.TrackLength - this.ThumbLength;
            int range = Math.Max(0, this.maximum - this.largeChange + 1 - this.minimum);
            return free <= 0 ? 0 : (int)((long)pixels * range / free);
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            int w = SystemInformation.VerticalScrollBarWidth;
            return this.ScrollType == ScrollType.Vertical ? new SizeF(w, 0) : new SizeF(0, SystemInformation.HorizontalScrollBarHeight);
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            int track = this.ScrollType == ScrollType.Vertical ? (int)finalSize.Height : (int)finalSize.Width;
            int range = Math.Max(0, this.maximum - this.largeChange + 1 - this.minimum);
            int thumbLength = this.ThumbLength;
            int free = Math.Max(0, track - thumbLength);
            int offset = range == 0 ? 0 : (int)((long)free * (this.value - this.minimum) / range);
            offset = Math.Max(0, Math.Min(free, offset));
            this.thumb.Measure(finalSize);
            if (this.ScrollType == ScrollType.Vertical)
            {
                this.thumb.Arrange(new RectangleF(0, offset, finalSize.Width, thumbLength));
            }
            else
            {
                this.thumb.Arrange(new RectangleF(offset, 0, thumbLength, finalSize.Height));
            }

            return finalSize;
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            graphics.FillRectangle(new Rectangle(Point.Empty, this.Size), SystemColors.ScrollBar);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left)
            {
                return;
            }

            Rectangle t = this.thumb.ControlBoundingRectangle;
            bool before = this.ScrollType == ScrollType.Vertical ? e.Y < t.Top : e.X < t.Left;
            bool after = this.ScrollType == ScrollType.Vertical ? e.Y > t.Bottom : e.X > t.Right;
            if (before)
            {
                this.PerformLargeDecrement(1);
            }
            else if (after)
            {
                this.PerformLargeIncrement(1);
            }
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            int steps = e.Delta / 120;
            this.Value = this.Clamp(this.value - steps * this.smallChange * 3);
        }
    }
}
