/*
 * Implements a small draggable handle drawn as a square or a circle. A left mouse press starts a
 * drag: it captures the mouse, inverts the element's TotalTransform, maps the press point through
 * that inverse and raises DragStarted. Each later move maps the pointer through the same stored
 * inverse and raises DragDelta with the change since the previous point. A release ends capture
 * and raises DragCompleted. isDragging, previousDragPoint and initialTransform carry state between
 * these handlers, while Alignment and IsRotateThumb choose the cursor, shape and position offset.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.Layouts;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class Thumb : FrameworkElement
    {
        /// <summary>
        /// Raised once per drag, carrying the press point mapped into the thumb's local
        /// coordinates.
        /// </summary>
        public event EventHandler<DragStartedEventArgs> DragStarted;

        /// <summary>
        /// Raised on each mouse move while dragging; the arguments hold the change from the
        /// previous point, not the total since the drag started.
        /// </summary>
        public event EventHandler<DragDeltaEventArgs> DragDelta;

        /// <summary>
        /// Raised on release; the only call passes false.
        /// </summary>
        public event EventHandler<DragCompletedEventArgs> DragCompleted;

        protected virtual void OnDragStarted(DragStartedEventArgs e)
        {
            if (this.DragStarted != null) {
                this.DragStarted(this, e);
            }
        }

        protected virtual void OnDragDelta(DragDeltaEventArgs e)
        {
            if (this.DragDelta != null) {
                this.DragDelta(this, e);
            }
        }

        protected virtual void OnDragCompleted(DragCompletedEventArgs e)
        {
            if (this.DragCompleted != null) {
                this.DragCompleted(this, e);
            }
        }

        private bool isRotateThumb;
        /// <summary>
        /// Setting this refreshes only the cursor; the position offset is recomputed only from the
        /// Alignment setter, which skips rotate thumbs.
        /// </summary>
        public bool IsRotateThumb {
            get { return isRotateThumb; }
            set {
                isRotateThumb = value;
                this.UpdateCursor();
            }
        }

        /// <summary>
        /// Serves as the measured size, the drawn bounds and the basis of the position offset;
        /// InitializeFields sets it to 8 by 8.
        /// </summary>
        public SizeF ThumbSize { get; set; }

        bool isDragging;
        PointF previousDragPoint;
        /// <summary>
        /// Inverse of TotalTransform captured at mouse down; every move in the drag is mapped
        /// through it, so deltas stay in the frame the drag began in.
        /// </summary>
        RadMatrix initialTransform;

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.StretchVertically = this.StretchHorizontally = false;
            this.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            this.ThumbSize = new SizeF(8, 8);
            // The thumb takes mouse input itself and does not notify its parent, so the drag
            // handlers below see the presses.
            this.ShouldHandleMouseInput = true;
            this.NotifyParentOnMouseInput = false;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // A second press during a drag is ignored, and only the left button starts one.
            if (!this.isDragging && e.Button == MouseButtons.Left)
            {
                this.isDragging = true;
                // Capture keeps move and up events arriving here after the pointer leaves the
                // small thumb.
                this.CaptureMouse();
                RadMatrix transform = this.TotalTransform;
                // The inverse maps the event position back through the element's total transform
                // into local coordinates.
                transform.Invert();
                PointF point = transform.TransformPoint(new PointF(e.X, e.Y));
                this.previousDragPoint = point;
                this.initialTransform = transform;
                this.OnDragStarted(new DragStartedEventArgs(point.X, point.Y));
                ((MouseButtonEventArgs)e).Handled = true;
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (this.isDragging)
            {
                this.ReleaseMouseCapture();
                this.isDragging = false;
                this.OnDragCompleted(new DragCompletedEventArgs(false));
                ((MouseButtonEventArgs)e).Handled = true;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (this.isDragging)
            {
                RadMatrix transfrom = this.TotalTransform;
                transfrom.Invert();

                PointF point = this.initialTransform.TransformPoint(new PointF(e.X, e.Y));

                // Example: a previous point of (10, 10) and a move mapped to (13, 8) give a delta
                // of (3, -2).
                double horizontalChange = point.X - this.previousDragPoint.X;
                double verticalChange = point.Y - this.previousDragPoint.Y;

                // Storing the new point makes each delta a step change rather than a running
                // total.
                this.previousDragPoint = point;

                this.OnDragDelta(new DragDeltaEventArgs((float)horizontalChange, (float)verticalChange));
                ((MouseButtonEventArgs)e).Handled = true;
            }
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            base.MeasureOverride(availableSize);
            // The thumb always asks for ThumbSize, whatever space is available.
            return this.ThumbSize;
        }

        protected override void PaintCore(IPaintingContext context)
        {
            base.PaintCore(context);
            Color thumbColor = this.IsRotateThumb ? System.Drawing.Color.GreenYellow : System.Drawing.Color.AliceBlue;
            Color thumbBorderColor = System.Drawing.Color.DarkBlue;
            
            // Opacity scales the alpha; for example, 0.5 gives (byte)127.5, which is 127.
            Brush b = new SolidBrush(Color.FromArgb((byte)(this.Opacity * 255), thumbColor));
            Pen p = new Pen(Color.FromArgb((byte)(this.Opacity * 255), thumbBorderColor));

            if (this.IsRotateThumb)
            {
                context.FillEllipse(new RectangleF(PointF.Empty, this.ThumbSize), b);
                context.DrawEllipse(new RectangleF(PointF.Empty, this.ThumbSize), p);
            }
            else
            {
                // Edge-midpoint thumbs are drawn as squares; corner thumbs and any other
                // alignment, such as MiddleCenter, are drawn as circles.
                if (this.Alignment == ContentAlignment.MiddleLeft ||
                    this.Alignment == ContentAlignment.MiddleRight ||
                    this.Alignment == ContentAlignment.TopCenter ||
                    this.Alignment == ContentAlignment.BottomCenter)
                {
                    context.FillRectangle(new RectangleF(PointF.Empty, this.ThumbSize), b);
                    context.DrawRectangle(new RectangleF(PointF.Empty, this.ThumbSize), p);
                }
                else
                {
                    context.FillEllipse(new RectangleF(PointF.Empty, this.ThumbSize), b);
                    context.DrawEllipse(new RectangleF(PointF.Empty, this.ThumbSize), p);
                }
            }

            // The brush and pen are created on every paint and released here.
            b.Dispose();
            p.Dispose();
        }

        public override ContentAlignment Alignment
        {
            get { return base.Alignment; }
            set {
                // Cursor and offset both derive from the alignment, so both are refreshed whenever
                // it changes.
                base.Alignment = value;
                this.UpdateCursor();
                this.UpdatePositionOffset();
            }
        }

        /// <summary>
        /// Moves the thumb outward by half its size along each axis where it sits on an edge. With
        /// an 8 by 8 thumb, TopLeft gives (-4, -4), MiddleRight gives (4, 0) and MiddleCenter gives
        /// (0, 0).
        /// </summary>
        private void UpdatePositionOffset()
        {
            // Rotate thumbs return early and keep the PositionOffset they already have.
            if (this.IsRotateThumb)
            {
                return;
            }

            float horizontalOffset = 0;
            float verticalOffset = 0;

            switch (this.Alignment)
            {
                case ContentAlignment.TopLeft:
                case ContentAlignment.MiddleLeft:
                case ContentAlignment.BottomLeft:
                    horizontalOffset = -this.ThumbSize.Width / 2;
                    break;                

                case ContentAlignment.TopRight:
                case ContentAlignment.MiddleRight:
                case ContentAlignment.BottomRight:
                    horizontalOffset = this.ThumbSize.Width / 2;
                    break;
            }


            switch (this.Alignment)
            {
                case ContentAlignment.TopLeft:
                case ContentAlignment.TopCenter:
                case ContentAlignment.TopRight:
                    verticalOffset = -this.ThumbSize.Height / 2;
                    break;

                case ContentAlignment.BottomLeft:
                case ContentAlignment.BottomCenter:
                case ContentAlignment.BottomRight:
                    verticalOffset = this.ThumbSize.Height / 2;
                    break;
            }

            this.PositionOffset = new SizeF(horizontalOffset, verticalOffset);
        }

        private void UpdateCursor()
        {
            if (this.IsRotateThumb)
            {
                this.Cursor = Cursors.Hand;
            }
            else
            {
                // MiddleCenter has no case here, so the cursor keeps its previous value.
                switch (this.Alignment)
                {
                    case ContentAlignment.TopLeft: 
                    case ContentAlignment.BottomRight:
                        this.Cursor = Cursors.SizeNWSE;
                        break;
                    case ContentAlignment.TopRight: 
                    case ContentAlignment.BottomLeft:
                        this.Cursor = Cursors.SizeNESW;
                        break;
                    case ContentAlignment.TopCenter:
                    case ContentAlignment.BottomCenter:
                        this.Cursor = Cursors.SizeNS;
                        break;
                    case ContentAlignment.MiddleLeft:
                    case ContentAlignment.MiddleRight:
                        this.Cursor = Cursors.SizeWE;
                        break;
                }
            }
        }
    }
}
