/*
 * Gives rich text editor elements WPF-style properties on top of the element system. Double Width
 * and Height map onto the integer Size. Alignment, brush and cursor settings live in fields that
 * raise a change notification only when the value differs, and FlowDirection follows RightToLeft.
 * Layout applies the template once, on the first measure, and narrows the client rectangle by the
 * border thickness whenever a border brush is set. Painting fills the background from the
 * Background brush or a visible BackColor, hands a GDI painting context to Paint, and after the
 * children draws the four border strips; the drop interface accepts nothing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.Paint;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class FrameworkElement : UIElement, ISupportDrop
    {
        /// <summary>
        /// The Width and Height accessors below work on Size, and the Cursor and
        /// RenderTransformOrigin accessors work on private fields, so none of them reads or writes
        /// these registered properties.
        /// </summary>
        public static readonly RadProperty RenderTransformProperty = RadProperty.Register("RenderTransform", typeof(RenderTransform), typeof(FrameworkElement), new RadPropertyMetadata(null));
        public static readonly RadProperty RenderTransformOriginProperty = RadProperty.Register("RenderTransformOrigin", typeof(PointF), typeof(FrameworkElement), new RadPropertyMetadata(null));
        public static readonly RadProperty CursorProperty = RadProperty.Register("Cursor", typeof(Cursor), typeof(FrameworkElement), new RadPropertyMetadata(Cursors.Default));
        public static readonly RadProperty ForegroundProperty = RadProperty.Register("Foreground", typeof(Color), typeof(FrameworkElement), new RadPropertyMetadata(SystemColors.ControlText));
        public static readonly RadProperty HeightProperty = RadProperty.Register("Height", typeof(double), typeof(FrameworkElement), new RadPropertyMetadata(0));
        public static readonly RadProperty WidthProperty = RadProperty.Register("Width", typeof(double), typeof(FrameworkElement), new RadPropertyMetadata(0));
        /// <summary>The direction text flows in; it follows RightToLeft.</summary>
        public static readonly RadProperty FlowDirectionProperty = RadProperty.Register("FlowDirection", typeof(FlowDirection), typeof(FrameworkElement), new RadPropertyMetadata(FlowDirection.LeftToRight));

        private bool isTemplateApplied;
        private Cursor cursor;
        private Point renderTransformOrigin;
        private Thickness mouseOverBorderThickness;
        private Brush borderBrush;
        private Brush background;
        private HorizontalAlignment horizontalAlignment;
        private VerticalAlignment verticalAlignment;
        private HorizontalAlignment horizontalContentAlignment;
        private VerticalAlignment verticalContentAlignment;

        public FrameworkElement()
        {
            this.ShouldPaint = true;
        }

        /// <summary>
        /// BackColor starts transparent, so PaintElement fills nothing until a Background brush or
        /// a BackColor with nonzero alpha is set.
        /// </summary>
        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.UseCenteredAngleTransform = true;
            this.BackColor = Colors.Transparent;
        }

        /// <summary>
        /// Copies each RightToLeft change into FlowDirectionProperty, so the registered value
        /// matches what the FlowDirection getter computes from RightToLeft.
        /// </summary>
        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if (e.Property == RightToLeftProperty)
            {
                this.SetValue(FlowDirectionProperty, (bool)e.NewValue ? FlowDirection.RightToLeft : FlowDirection.LeftToRight);
            }
        }

        public virtual FlowDirection FlowDirection
        {
            get
            {
                return this.RightToLeft ? FlowDirection.RightToLeft : FlowDirection.LeftToRight;
            }
        }

        /// <summary>
        /// Rounds with Math.Round's default to-even rule, so 10.5 becomes 10 and 11.5 becomes 12,
        /// while Height is kept by truncation. Any non-NaN value turns AutoSize off, even when the
        /// size does not change.
        /// </summary>
        public double Width
        {
            get
            {
                return this.Size.Width;
            }
            set
            {
                if (this.Width != value)
                {
                    this.Size = new System.Drawing.Size((int)Math.Round(value), (int)this.Height);
                }

                if (!double.IsNaN(value))
                {
                    this.AutoSize = false;
                }
            }
        }

        /// <summary>
        /// Mirrors Width: the new height is rounded to even at .5 and the width is truncated. Any
        /// non-NaN value turns AutoSize off.
        /// </summary>
        public double Height
        {
            get
            {
                return this.Size.Height;
            }
            set
            {
                if (this.Height != value)
                {
                    this.Size = new System.Drawing.Size((int)this.Width, (int)Math.Round(value));
                }

                if (!double.IsNaN(value))
                {
                    this.AutoSize = false;
                }
            }
        }

        /// <summary>
        /// Read from ControlBoundingRectangle rather than from Size as Height is, so the two can
        /// differ.
        /// </summary>
        public double ActualHeight
        {
            get
            {
                return this.ControlBoundingRectangle.Height;
            }
        }

        public double ActualWidth
        {
            get
            {
                return this.ControlBoundingRectangle.Width;
            }
        }

        /// <summary>
        /// Kept in a field rather than in CursorProperty; setting an equal value raises no
        /// notification.
        /// </summary>
        public Cursor Cursor
        {
            get
            {
                return this.cursor;
            }
            set
            {
                if (this.cursor != value)
                {
                    this.cursor = value;
                    this.OnNotifyPropertyChanged("Cursor");
                }
            }
        }

        public Point RenderTransformOrigin
        {
            get
            {
                return this.renderTransformOrigin;
            }
            set
            {
                if (this.renderTransformOrigin != value)
                {
                    this.renderTransformOrigin = value;
                    this.OnNotifyPropertyChanged("RenderTransformOrigin");
                }
            }
        }

        public Thickness MouseOverBorderThickness
        {
            get
            {
                return this.mouseOverBorderThickness;
            }
            set
            {
                if (this.mouseOverBorderThickness != value)
                {
                    this.mouseOverBorderThickness = value;
                    this.OnNotifyPropertyChanged("MouseOverBorderThickness");
                }
            }
        }

        /// <summary>
        /// Compared by reference, since Brush defines no equality operator, so a different brush
        /// object of the same color still raises the notification. A non-null value also turns on
        /// the border inset in GetClientRectangle and the border strips in PostPaintChildren.
        /// </summary>
        public Brush BorderBrush
        {
            get
            {
                return this.borderBrush;
            }
            set
            {
                if (this.borderBrush != value)
                {
                    this.borderBrush = value;
                    this.OnNotifyPropertyChanged("BorderBrush");
                }
            }
        }

        /// <summary>
        /// When set, it wins over BackColor in PaintElement.
        /// </summary>
        public Brush Background
        {
            get
            {
                return this.background;
            }
            set
            {
                if (this.background != value)
                {
                    this.background = value;
                    this.OnNotifyPropertyChanged("Background");
                }
            }
        }

        public HorizontalAlignment HorizontalAlignment
        {
            get
            {
                return this.horizontalAlignment;
            }
            set
            {
                if (this.horizontalAlignment != value)
                {
                    this.horizontalAlignment = value;
                    this.OnNotifyPropertyChanged("HorizontalAlignment");
                }
            }
        }

        public VerticalAlignment VerticalAlignment
        {
            get
            {
                return this.verticalAlignment;
            }
            set
            {
                if (this.verticalAlignment != value)
                {
                    this.verticalAlignment = value;
                    this.OnNotifyPropertyChanged("VerticalAlignment");
                }
            }
        }

        public HorizontalAlignment HorizontalContentAlignment
        {
            get
            {
                return this.horizontalContentAlignment;
            }
            set
            {
                if (this.horizontalContentAlignment != value)
                {
                    this.horizontalContentAlignment = value;
                    this.OnNotifyPropertyChanged("HorizontalContentAlignment");
                }
            }
        }

        public VerticalAlignment VerticalContentAlignment
        {
            get
            {
                return this.verticalContentAlignment;
            }
            set
            {
                if (this.verticalContentAlignment != value)
                {
                    this.verticalContentAlignment = value;
                    this.OnNotifyPropertyChanged("VerticalContentAlignment");
                }
            }
        }

        /// <summary>
        /// Overrides should call this base method, because the flag it sets is what stops
        /// MeasureOverride from calling it on every measure.
        /// </summary>
        public virtual void OnApplyTemplate()
        {
            isTemplateApplied = true;
        }

        /// <summary>
        /// Applies the template on the first measure only, before the base measure runs.
        /// </summary>
        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            if (!isTemplateApplied)
            {
                this.OnApplyTemplate();
            }

            return base.MeasureOverride(availableSize);
        }

        /// <summary>
        /// Example: a rectangle 10 wide with left and right borders of 4 and 8 would be -2 wide
        /// after the inset and is clamped to 0. Without a border brush, only the clamp applies.
        /// </summary>
        protected override RectangleF GetClientRectangle(SizeF finalSize)
        {
            RectangleF result = base.GetClientRectangle(finalSize);

            if (this.BorderBrush != null)
            {
                result.X += this.BorderThickness.Left;
                result.Y += this.BorderThickness.Top;
                result.Width -= this.BorderThickness.Left + this.BorderThickness.Right;
                result.Height -= this.BorderThickness.Top + this.BorderThickness.Bottom;
            }

            result.Width = Math.Max(0, result.Width);
            result.Height = Math.Max(0, result.Height);
            return result;
        }

        /// <summary>
        /// The base paint runs first, then the fill covers the local area from (0,0) with
        /// Bounds.Size. Paint gets a context built from the GDI+ Graphics, which requires graphics
        /// to be a RadGdiGraphics.
        /// </summary>
        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            Graphics underlayGraphics = (Graphics)graphics.UnderlayGraphics;

            if (this.Background != null)
            {
                underlayGraphics.FillRectangle(this.Background, new System.Drawing.Rectangle(System.Drawing.Point.Empty, this.Bounds.Size));
            }
            else if (this.BackColor.A > 0)
            {
                // Without a Background brush the element's BackColor fills it (a page is white).
                using (SolidBrush fill = new SolidBrush(this.BackColor))
                {
                    underlayGraphics.FillRectangle(fill, new System.Drawing.Rectangle(System.Drawing.Point.Empty, this.Bounds.Size));
                }
            }

            this.Paint(new GDIPaintingContext(((RadGdiGraphics)graphics).Graphics));
        }

        /// <summary>
        /// Draws once base child painting is done. The top and bottom strips span the full width
        /// and the left and right strips the full height, so each corner is filled twice. Example:
        /// Bounds of 100 by 50 with a right thickness of 2 gives a right strip from x 98 to 100, 50
        /// high.
        /// </summary>
        protected override void PostPaintChildren(IGraphics graphics, System.Drawing.Rectangle clipRectange, float angle, SizeF scale)
        {
            base.PostPaintChildren(graphics, clipRectange, angle, scale);

            if (this.BorderBrush != null)
            {
                Graphics underlayGraphics = (Graphics)graphics.UnderlayGraphics;

                RectangleF leftBorderRectangle = new RectangleF(PointF.Empty, new SizeF(this.BorderThickness.Left, this.Bounds.Height));
                RectangleF rightBorderRectangle = new RectangleF(new PointF(this.Bounds.Width - this.BorderThickness.Right, 0), new SizeF(this.BorderThickness.Right, this.Bounds.Height));
                RectangleF topBorderRectangle = new RectangleF(PointF.Empty, new SizeF(this.Bounds.Width, this.BorderThickness.Top));
                // The bottom edge is placed using Bounds.Height from 0, like the other edges use
                // Width or Height from 0, so it stays at the local bottom whatever Bounds.Y is.
                RectangleF bottomBorderRectangle = new RectangleF(new PointF(0, this.Bounds.Height - this.BorderThickness.Bottom), new SizeF(this.Bounds.Width, this.BorderThickness.Bottom));

                underlayGraphics.FillRectangle(this.BorderBrush, topBorderRectangle);
                underlayGraphics.FillRectangle(this.BorderBrush, leftBorderRectangle);
                underlayGraphics.FillRectangle(this.BorderBrush, rightBorderRectangle);
                underlayGraphics.FillRectangle(this.BorderBrush, bottomBorderRectangle);
            }
        }

        /// <summary>
        /// Only stored; the drag methods below do not read it.
        /// </summary>
        private bool allowDrop;
        public bool AllowDrop
        {
            get
            {
                return this.allowDrop;
            }
            set
            {
                this.allowDrop = value;
            }
        }

        /// <summary>
        /// Drops are ignored.
        /// </summary>
        public void DragDrop(System.Drawing.Point dropLocation, ISupportDrag dragObject)
        {
        }

        /// <summary>
        /// Refuses every drag.
        /// </summary>
        public bool DragOver(System.Drawing.Point currentMouseLocation, ISupportDrag dragObject)
        {
            return false;
        }

        public void DragEnter(System.Drawing.Point currentMouseLocation, ISupportDrag dragObject)
        {
        }

        public void DragLeave(System.Drawing.Point oldMouseLocation, ISupportDrag dragObject)
        {
        }
    }
}
