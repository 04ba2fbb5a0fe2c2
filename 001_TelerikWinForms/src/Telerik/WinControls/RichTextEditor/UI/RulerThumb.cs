/*
 * Implements a small draggable ruler marker. It draws one of several polygon shapes chosen by its
 * thumb type and reports mouse drags in its parent's coordinates. A left press on an enabled thumb
 * captures the mouse, records the origin and raises DragStarted. Each move with the left button
 * held raises DragDelta with the step since the last reported point. Release raises DragCompleted
 * with the total offset from the origin, while losing capture or calling CancelDrag raises it
 * flagged as canceled. Changing the thumb type refreshes the tooltip and smoothing mode, and every
 * paint rebuilds both polygons from ThumbSize.
 */
using System;
using System.Drawing;
using Telerik.WinControls.RichTextEditor.UI;
using RenderingMouseEventArgs = System.Windows.Forms.MouseEventArgs;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class RulerThumb : FrameworkElement
	{
        /// <summary>
        /// Defaults to false; the setter is internal, so code outside the assembly can read the
        /// drag state but not change it.
        /// </summary>
        public static readonly RadProperty IsDraggingProperty =
        RadProperty.Register("IsDragging", typeof(bool), typeof(RulerThumb), new RadPropertyMetadata(false));

        /// <summary>
        /// Registered under the name "RulerThumbType" with LeftTabStop as the default; its change
        /// callback keeps the tooltip and smoothing mode in step with the type.
        /// </summary>
        public static readonly RadProperty TabStopTypeProperty =
        RadProperty.Register("RulerThumbType", typeof(RulerThumbType),
        typeof(RulerThumb), new RadPropertyMetadata(RulerThumbType.LeftTabStop, OnTabStopPropertyChanged));

        public static readonly RadProperty ToolTipTextProperty =
        RadProperty.Register("ToolTipText", typeof(string),
        typeof(RulerThumb), new RadPropertyMetadata(null));

        /// <summary>
        /// Parent-relative point where the current drag began; DragCompleted reports the distance
        /// from here, and an abandoned drag in OnMouseMove resets it to (0,0).
        /// </summary>
        private Point origin;
        /// <summary>
        /// Last parent-relative point already reported; DragDelta is measured from it, and it also
        /// serves as the end point for DragCompleted.
        /// </summary>
        private Point previousPosition;

        public RulerThumb()
        {
            // MeasureOverride returns this size as-is, and the tab-stop polygons use fixed x
            // coordinates up to 8, so they fit this default width.
            this.ThumbSize = new SizeF(8, 8);
        }

        public RulerThumb(RulerThumbType type) : this()
        {
            this.RulerThumbType = type;
        }

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.Padding = new System.Windows.Forms.Padding(-4, 9, 0, 0);
            this.StretchHorizontally = this.StretchVertically = false;
            this.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            // The thumb takes mouse input itself and does not pass it to its parent, so presses on
            // it reach OnMouseLeftButtonDown here.
            this.ShouldHandleMouseInput = true;
            this.NotifyParentOnMouseInput = false;
        }

        public SizeF ThumbSize
        {
            get;
            set;
        }

        public bool IsDragging
        {
            get { return (bool)base.GetValue(RulerThumb.IsDraggingProperty); }
            internal set { this.SetValue(RulerThumb.IsDraggingProperty, value); }
        }

        public RulerThumbType RulerThumbType
        {
            get { return (RulerThumbType)this.GetValue(RulerThumb.TabStopTypeProperty); }
            set { this.SetValue(RulerThumb.TabStopTypeProperty, value); }
        }

        private static void OnTabStopPropertyChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RulerThumb tabStop = (RulerThumb)o;
            tabStop.UpdateVisualState();
        }

        public string ToolTipText
        {
            get { return (string)this.GetValue(RulerThumb.ToolTipTextProperty); }
            set { this.SetValue(RulerThumb.ToolTipTextProperty, value); }
        }

        public event EventHandler<DragCompletedEventArgs> DragCompleted;
        public event EventHandler<DragDeltaEventArgs> DragDelta;
        public event EventHandler<DragStartedEventArgs> DragStarted;

        /// <summary>
        /// The base measure still runs, but its result is discarded, so the desired size is
        /// ThumbSize whatever space is available.
        /// </summary>
        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            base.MeasureOverride(availableSize);

            return this.ThumbSize;
        }

        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);

            // A release with no active drag, or on a disabled thumb, does nothing beyond the base
            // handling.
            if (this.IsDragging && this.Enabled)
            {
                // The flag is cleared before capture is released, so if releasing triggers
                // OnLostMouseCapture, CancelDrag finds no drag and raises no second, canceled
                // DragCompleted.
                this.IsDragging = false;
                this.ReleaseMouseCapture();
                this.RaiseDragCompleted(false);
            }
        }

        /// <summary>
        /// Any loss of capture while dragging ends the drag as canceled; when no drag is active,
        /// CancelDrag only releases capture.
        /// </summary>
        protected override void OnLostMouseCapture(RenderingMouseEventArgs e)
        {
            base.OnLostMouseCapture(e);
            this.CancelDrag();
        }

        /// <summary>
        /// The offset comes from the last point seen by OnMouseMove, not from the release point.
        /// For example, origin (10,4) and last move (25,4) give (15,0). A drag with no moves
        /// reports (0,0).
        /// </summary>
        private void RaiseDragCompleted(bool canceled)
        {
            EventHandler<DragCompletedEventArgs> handler = this.DragCompleted;
            if (handler != null)
            {
                DragCompletedEventArgs eventArgs = new DragCompletedEventArgs(
                    this.previousPosition.X - this.origin.X,
                    this.previousPosition.Y - this.origin.Y,
                    canceled);

                handler(this, eventArgs);
            }
        }

        /// <summary>
        /// Only the four tab-stop types set tooltip text; any other type leaves ToolTipText
        /// unchanged. Those same four types are drawn without anti-aliasing, and every other type
        /// gets AntiAlias, matching the InitializeFields default.
        /// </summary>
        private void UpdateVisualState()
        {
            switch (this.RulerThumbType)
            {
                case RulerThumbType.LeftTabStop:
                    this.ToolTipText = "Left Tab";
                    break;
                case RulerThumbType.CenterTabStop:
                    this.ToolTipText = "Center Tab";
                    break;
                case RulerThumbType.RightTabStop:
                    this.ToolTipText = "Right Tab";
                    break;
                case RulerThumbType.DecimalTabStop:
                    this.ToolTipText = "Decimal Tab";
                    break;
            }

            bool solid = this.RulerThumbType == RulerThumbType.LeftTabStop ||
                        this.RulerThumbType == RulerThumbType.RightTabStop ||
                        this.RulerThumbType == RulerThumbType.CenterTabStop ||
                        this.RulerThumbType == RulerThumbType.DecimalTabStop;

            this.SmoothingMode = solid ? System.Drawing.Drawing2D.SmoothingMode.None : System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
        }

        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            // A drag starts only if the event is unhandled, no drag is running, the thumb is
            // enabled and it has a parent. Marking the event handled keeps later handlers from
            // acting on the same press.
            if (!e.Handled && !this.IsDragging && this.Enabled && this.Parent != null)
            {
                e.Handled = true;
                Point currentPosition = e.GetPosition(this.Parent as UIElement);
                this.StartDragging(currentPosition);
            }

            base.OnMouseLeftButtonDown(e);
        }

        /// <summary>
        /// Only moves during a drag matter. With the left button held, each new parent-relative
        /// point raises DragDelta for the step from previousPosition: previous (10,4) and current
        /// (13,5) give (3,1). An unchanged point is skipped, so a zero delta is never raised. A
        /// parent that is not a UIElement makes moves do nothing.
        /// </summary>
        protected override void OnMouseMove(RenderingMouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (this.IsDragging)
            {
                if (e.Button == System.Windows.Forms.MouseButtons.Left)
                {
                    if (this.Parent is UIElement)
                    {
                        Point currentPosition = e.GetPosition(this.Parent as UIElement);
                        if (currentPosition != this.previousPosition)
                        {
                            EventHandler<DragDeltaEventArgs> handler = this.DragDelta;
                            if (handler != null)
                            {
                                handler(this, new DragDeltaEventArgs(
                                    (float)(currentPosition.X - this.previousPosition.X),
                                    (float)(currentPosition.Y - this.previousPosition.Y)));
                            }

                            this.previousPosition = currentPosition;
                        }
                    }
                }
                else
                {
                    // The left button is no longer down, so the drag is dropped here. This branch
                    // releases capture, resets IsDragging to its default and zeroes the origin,
                    // but it raises no DragCompleted itself.
                    if (this.Capture)
                    {
                        this.ReleaseMouseCapture();
                    }

                    this.ClearValue(RulerThumb.IsDraggingProperty);
                    this.origin.X = 0;
                    this.origin.Y = 0;
                }
            }
        }

        /// <summary>
        /// The order matters: capture comes first, then IsDragging is set before DragStarted is
        /// raised. A handler therefore sees an active drag, and the CancelDrag in the finally block
        /// has a drag to cancel. Origin and previousPosition start equal, so a canceled start
        /// reports a (0,0) offset.
        /// </summary>
        internal void StartDragging(Point origin)
        {
            this.CaptureMouse();
            this.IsDragging = true;
            this.origin = this.previousPosition = origin;

            // If a DragStarted handler fails, make sure that dragging is properly stopped
            bool success = false;
            try
            {
                // Raise Drag Started event
                EventHandler<DragStartedEventArgs> handler = this.DragStarted;
                if (handler != null)
                {
                    handler(this, new DragStartedEventArgs(
                        this.origin.X,
                        this.origin.Y));
                }

                success = true;
            }
            finally
            {
                if (!success)
                {
                    this.CancelDrag();
                }
            }
        }

        /// <summary>
        /// Refreshing here brings the tooltip and smoothing mode in line with the current type even
        /// if the type was never assigned after construction.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            this.UpdateVisualState();
        }

        /// <summary>
        /// Cancels an ongoing drag operation. The thumb's
        /// <see cref="DragCompleted"/> event will be raised
        /// and the distance traveled by the mouse since
        /// the drag started will be included in the event's
        /// <see cref="DragCompletedEventArgs"/>. If no drag
        /// operation is ongoing when this method is called,
        /// no event will be raised.
        /// </summary>
        public void CancelDrag()
        {
            if (this.IsDragging)
            {
                this.IsDragging = false;
                this.RaiseDragCompleted(true);
            }

            // Capture is released whether or not a drag was active.
            this.ReleaseMouseCapture();
        }

        /// <summary>
        /// The brush names are crossed: outerBrush carries innerShapeColor and fills the outer
        /// polygon, while innerBrush carries outerShapeColor and fills the inner one. For a
        /// non-tab-stop type, the outer polygon is filled white, the inner is filled gray
        /// (178,178,178) and the outer is outlined in black. The four tab-stop types are filled
        /// black with no outline. Alpha is 255 × Opacity, so 0.5 gives 127. Polygons with fewer
        /// than three points are skipped, which leaves left, right and center tab stops with only
        /// their outer shape.
        /// </summary>
        protected override void PaintCore(IPaintingContext context)
        {
            base.PaintCore(context);

            bool solid = this.RulerThumbType == RulerThumbType.LeftTabStop ||
                        this.RulerThumbType == RulerThumbType.RightTabStop ||
                        this.RulerThumbType == RulerThumbType.CenterTabStop ||
                        this.RulerThumbType == RulerThumbType.DecimalTabStop;
            Color outerShapeColor = solid ? Color.Black : Color.FromArgb(178, 178, 178);
            Color innerShapeColor = solid ? Color.Black : Color.White;
            Brush innerBrush = new SolidBrush(Color.FromArgb((int)(255 * this.Opacity), outerShapeColor));
            Brush outerBrush = new SolidBrush(Color.FromArgb((int)(255 * this.Opacity), innerShapeColor));
            Pen outerPen = new Pen(Color.FromArgb((int)(255 * this.Opacity), Color.Black));

            var outerShape = this.GetOuterShape();
            var innerShape = this.GetInnerShape();
            if (outerShape.Length > 2)
            {
                context.FillPolygon(outerShape, outerBrush);
            }

            if (innerShape.Length > 2)
            {
                context.FillPolygon(innerShape, innerBrush);
            }

            if (!solid && outerShape.Length > 2)
            {
                context.DrawPolygon(outerShape, outerPen);
            }
            innerBrush.Dispose();
            outerBrush.Dispose();
            outerPen.Dispose();
        }

        /// <summary>
        /// Gets the inner shape of the current thumb.
        /// </summary>
        private PointF[] GetInnerShape()
        {
            // Each inset shape sits 2 units inside its outer counterpart. With the default 8×8
            // size, FirstLineIndent gives (2,2),(6,2),(6,4),(4,6),(2,4), a pentagon pointing down.
            float offset = 2;
            if (this.RulerThumbType == RulerThumbType.FirstLineIndent)
            {
                PointF[] points = new PointF[5];
                points[0] = new PointF(offset, offset);
                points[1] = new PointF(this.ThumbSize.Width - offset, offset);
                points[2] = new PointF(this.ThumbSize.Width - offset, this.ThumbSize.Height / 2f);
                points[3] = new PointF(this.ThumbSize.Width / 2f, this.ThumbSize.Height - offset);
                points[4] = new PointF(offset, this.ThumbSize.Height / 2f);

                return points;
            }

            if (this.RulerThumbType == RulerThumbType.Indent ||
                this.RulerThumbType == RulerThumbType.RightIndent)
            {
                // This is the FirstLineIndent pentagon flipped vertically, so its point is at the
                // top; for 8×8: (2,6),(6,6),(6,4),(4,2),(2,4).
                PointF[] points = new PointF[5];
                points[0] = new PointF(offset, this.ThumbSize.Height - offset);
                points[1] = new PointF(this.ThumbSize.Width - offset, this.ThumbSize.Height - offset);
                points[2] = new PointF(this.ThumbSize.Width - offset, this.ThumbSize.Height / 2f);
                points[3] = new PointF(this.ThumbSize.Width / 2f, offset);
                points[4] = new PointF(offset, this.ThumbSize.Height / 2f);

                return points;
            }

            if (this.RulerThumbType == RulerThumbType.LeftTabStop ||
                this.RulerThumbType == RulerThumbType.RightTabStop ||
                this.RulerThumbType == RulerThumbType.CenterTabStop)
            {
                // An empty array makes PaintCore skip the inner fill for these three types.
                return new PointF[] { };
            }

            if (this.RulerThumbType == RulerThumbType.DecimalTabStop)
            {
                // This is a fixed 2×2 square at x 6–8 and y from Height−5 to Height−3; for 8×8
                // that is (6,3) to (8,5). It does not scale with width.
                PointF[] points = new PointF[4];
                points[0] = new PointF(6, this.ThumbSize.Height - 5);
                points[1] = new PointF(8, this.ThumbSize.Height - 5);
                points[2] = new PointF(8, this.ThumbSize.Height - 3);
                points[3] = new PointF(6, this.ThumbSize.Height - 3);

                return points;
            }
            else
            {
                // Every type not matched above gets a rectangle inset by 2 on each side, for
                // example (2,2)–(6,6) at 8×8.
                PointF[] points = new PointF[4];
                points[0] = new PointF(offset, offset);
                points[1] = new PointF(this.ThumbSize.Width - offset, offset);
                points[2] = new PointF(this.ThumbSize.Width - offset, this.ThumbSize.Height - offset);
                points[3] = new PointF(offset, this.ThumbSize.Height - offset);

                return points;
            }
        }

        /// <summary>
        /// Gets the outer (border) shape of the current thumb.
        /// </summary>
        private PointF[] GetOuterShape()
        {
            // This is a full-size pentagon pointing down; for 8×8: (0,0),(8,0),(8,4),(4,8),(0,4).
            if (this.RulerThumbType == RulerThumbType.FirstLineIndent)
            {
                PointF[] points = new PointF[5];

                points[0] = PointF.Empty;
                points[1] = new PointF(this.ThumbSize.Width, 0);
                points[2] = new PointF(this.ThumbSize.Width, this.ThumbSize.Height / 2f);
                points[3] = new PointF(this.ThumbSize.Width / 2f, this.ThumbSize.Height);
                points[4] = new PointF(0, this.ThumbSize.Height / 2f);

                return points;
            }

            if (this.RulerThumbType == RulerThumbType.Indent ||
                this.RulerThumbType == RulerThumbType.RightIndent)
            {
                PointF[] points = new PointF[5];

                points[0] = new PointF(0, this.ThumbSize.Height);
                points[1] = new PointF(this.ThumbSize.Width, this.ThumbSize.Height);
                points[2] = new PointF(this.ThumbSize.Width, this.ThumbSize.Height / 2f);
                points[3] = new PointF(this.ThumbSize.Width / 2f, 0);
                points[4] = new PointF(0, this.ThumbSize.Height / 2f);

                return points;
            }

            if (this.RulerThumbType == RulerThumbType.LeftTabStop)
            {
                // An L shape against the bottom-left corner with fixed x values. For 8×8 it gives
                // (0,3),(2,3),(2,6),(5,6),(5,8),(0,8): a 2-wide stem and a 5-wide foot.
                PointF[] points = new PointF[6];

                points[0] = new PointF(0, this.ThumbSize.Height - 5);
                points[1] = new PointF(2, this.ThumbSize.Height - 5);
                points[2] = new PointF(2, this.ThumbSize.Height - 2);
                points[3] = new PointF(5, this.ThumbSize.Height - 2);
                points[4] = new PointF(5, this.ThumbSize.Height);
                points[5] = new PointF(0, this.ThumbSize.Height);

                return points;
            }

            if (this.RulerThumbType == RulerThumbType.RightTabStop)
            {
                // This mirrors the left tab L from the right edge, so it follows ThumbSize.Width.
                // For 8×8 the foot spans x 3–8.
                PointF[] points = new PointF[6];

                points[0] = new PointF(this.ThumbSize.Width, this.ThumbSize.Height - 5);
                points[1] = new PointF(this.ThumbSize.Width - 2, this.ThumbSize.Height - 5);
                points[2] = new PointF(this.ThumbSize.Width - 2, this.ThumbSize.Height - 2);
                points[3] = new PointF(this.ThumbSize.Width - 5, this.ThumbSize.Height - 2);
                points[4] = new PointF(this.ThumbSize.Width - 5, this.ThumbSize.Height);
                points[5] = new PointF(this.ThumbSize.Width, this.ThumbSize.Height);

                return points;
            }

            if (this.RulerThumbType == RulerThumbType.CenterTabStop || this.RulerThumbType == RulerThumbType.DecimalTabStop)
            {
                // An inverted T with a fixed width of 8. The stem spans x 3–5 from Height−5 to
                // Height−2, and the base spans x 0–8 over the bottom 2 units. With a width other
                // than 8 it will not line up with the thumb bounds.
                PointF[] points = new PointF[8];

                points[0] = new PointF(0, this.ThumbSize.Height - 2);
                points[1] = new PointF(3, this.ThumbSize.Height - 2);
                points[2] = new PointF(3, this.ThumbSize.Height - 5);
                points[3] = new PointF(5, this.ThumbSize.Height - 5);
                points[4] = new PointF(5, this.ThumbSize.Height - 2);
                points[5] = new PointF(8, this.ThumbSize.Height - 2);
                points[6] = new PointF(8, this.ThumbSize.Height);
                points[7] = new PointF(0, this.ThumbSize.Height);

                return points;
            }

            else
            {
                // Every type not matched above gets the full ThumbSize rectangle.
                PointF[] points = new PointF[4];

                points[0] = PointF.Empty;
                points[1] = new PointF(this.ThumbSize.Width, 0);
                points[2] = new PointF(this.ThumbSize.Width, this.ThumbSize.Height);
                points[3] = new PointF(0, this.ThumbSize.Height);

                return points;
            }
        }
	}
}
