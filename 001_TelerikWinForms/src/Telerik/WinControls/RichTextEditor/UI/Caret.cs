/*
 * Draws the rich text editor's insertion caret as an element in the element tree, and makes it
 * blink. A Windows Forms timer flips performPaint on each tick and invalidates a region around the
 * caret. PaintCore draws the caret only while that flag is set and the element is visible. Show,
 * Hide, SuspendBlinking and ResumeBlinking drive the timer and the visibility, while SetStyle
 * sizes the caret from the measured height of a sample glyph at a given font size. The scale from
 * the last PaintElement call is kept so that both the invalidated region and the drawn rectangle
 * follow it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.Design;
using Telerik.WinControls.Paint;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class Caret : FrameworkElement
    {
        /// <summary>
        /// Caret bounds in element coordinates; the width starts at 2 and the height comes from
        /// SetStyle.
        /// </summary>
        RectangleF rectangle;
        /// <summary>
        /// True while the caret should be drawn; each timer tick flips it, which makes the caret
        /// blink.
        /// </summary>
        bool performPaint;
        System.Windows.Forms.Timer timer;
        Color color;
        /// <summary>
        /// Scale from the last PaintElement call; Timer_Tick reuses it to size the invalidated
        /// area.
        /// </summary>
        SizeF scale;

        public event EventHandler<TextInsertedEventArgs> TextInserted;

        public event EventHandler<ImeCaretMovedEventArgs> ImeCaretMoved;

        protected virtual void OnImeCaretMoved(ImeCaretMovedEventArgs args)
        {
            if (this.ImeCaretMoved != null)
            {
                this.ImeCaretMoved(this, args);
            }
        }

        protected virtual void OnTextInserted(object sender, TextInsertedEventArgs e)
        {
            if (this.TextInserted != null)
            {
                // Passes on the given sender rather than this caret.
                this.TextInserted(sender, e);
            }
        }

        public Caret()
        {
            this.rectangle = new RectangleF(PointF.Empty, new SizeF(2, 0));

            this.performPaint = true;
            this.color = Colors.Black;
            this.scale = new SizeF(1, 1);
            
            // A blink time of zero or less falls back to 700 ms, because a Windows Forms timer
            // needs a positive interval.
            int blink = SystemInformation.CaretBlinkTime;
            if (blink <= 0)
            {
                blink = 700;
            }

            timer = new System.Windows.Forms.Timer();
            timer.Enabled = false;
            timer.Interval = blink;
            timer.Tick += new EventHandler(this.Timer_Tick);

            // The caret starts collapsed, so nothing is drawn and the timer stays off until Show
            // is called.
            this.IsBlinking = true;

            // Gives the caret a starting height from a sample glyph at font size 12.
            SetStyle(12, false, Colors.Black);
        }

        ~Caret()
        {
            this.Dispose(false);
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Only the disposing path releases the timer, and the finalizer path does nothing. The
        /// timer is set to null so that DisposeManagedResources skips it on a later call.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.timer.Dispose();
                this.timer = null;
            }
        }

        /// <summary>
        /// The element tree disposes its elements through this; the blink timer goes with the
        /// caret, so it no longer ticks on a closed editor.
        /// </summary>
        protected override void DisposeManagedResources()
        {
            if (this.timer != null)
            {
                this.Dispose(true);
            }

            base.DisposeManagedResources();
        }

        public PointF Position
        {
            get
            {
                return this.rectangle.Location;
            }

            set
            {
                if (this.rectangle.Location != value)
                {
                    this.rectangle.Location = value;
                }
            }
        }

        public float Height
        {
            get
            {
                return this.rectangle.Height;
            }

            set
            {
                if (this.rectangle.Height != value)
                {
                    this.rectangle.Height = value;
                }
            }
        }

        public float Width
        {
            get
            {
                return this.rectangle.Width;
            }

            set
            {
                if (this.rectangle.Width != value)
                {
                    this.rectangle.Width = value;
                }
            }
        }

        public Color Color
        {
            get
            {
                return this.color;
            }

            set
            {
                this.color = value;
            }
        }
        /// <summary>
        /// Maps directly onto Visibility: true collapses the element and false makes it visible.
        /// This is how Show and Hide turn the caret on and off.
        /// </summary>
        public bool IsBlinking
        {
            get
            {
                return this.Visibility == ElementVisibility.Collapsed;
            }

            set
            {
                if (value)
                {
                    this.Visibility = ElementVisibility.Collapsed;
                }
                else
                {
                    this.Visibility = ElementVisibility.Visible;
                }
            }
        }

        public bool Focusable
        {
            get;
            set;
        }

        public float CaretBaseLineOffset
        {
            get;
            set;
        }

        public InputStates InputState
        {
            get;
            set;
        }

        internal float CaretHeight
        {
            get;
            private set;
        }

        public void Show()
        {
            this.IsBlinking = false;
            // performPaint is cleared so that the direct Timer_Tick call flips it back to true and
            // invalidates at once. The timer is then restarted, so the caret stays drawn for a
            // full interval before the next toggle.
            this.performPaint = false;
            this.Timer_Tick(null, EventArgs.Empty);
            this.timer.Stop();
            this.timer.Start();
        }

        public void Hide()
        {
            // Collapsing the element stops drawing, and a tick that still arrives stops the timer
            // itself.
            this.IsBlinking = true;
            this.timer.Stop();
        }

        public void SuspendBlinking()
        {
            this.timer.Stop();
            // Keeps the caret drawn steadily while the timer is stopped.
            this.performPaint = true;
        }

        public void ResumeBlinking()
        {
            this.timer.Start();
        }

        public void SetStyle(double fontSize, bool isItalic, Color caretColor)
        {
            string value = "X";
            Telerik.WinForms.Documents.Model.Span span = new Telerik.WinForms.Documents.Model.Span();
            span.FontSize = fontSize;
            BoxMeasurementInfo measurementInfo = Telerik.WinForms.Documents.Layout.RadTextMeasurer.Measure(value, span, Telerik.WinForms.Documents.Core.TextMeasurer.SubStringPosition.None);
            WinForms.Documents.Model.SizeF caretSize = measurementInfo.Size;
            float fontHeight = caretSize.Height;
            // Two pixels are added to the glyph height. With a measured height of 16, the caret
            // rectangle is 18 tall while CaretHeight stays 16.
            this.rectangle.Height = fontHeight + 2;
            this.CaretHeight = fontHeight;
            this.CaretBaseLineOffset = measurementInfo.BaselineOffset;
            this.Color = caretColor;
        }

        private void Timer_Tick(object sender, EventArgs e)
        {
            this.performPaint = !this.performPaint;
            // A tick while the caret is not visible stops the timer and resets performPaint to
            // true instead of invalidating.
            if (this.Visibility != ElementVisibility.Visible)
            {
                this.timer.Stop();
                this.performPaint = true;
                return;
            }

            if (this.ElementTree != null && this.ElementTree.Control != null)
            {
                // The region starts one caret width to the left of and one height above the caret.
                // Its size is the scaled caret size plus two widths and two heights. With width 2,
                // height 18 and scale 1, it starts 2 left and 18 up and measures 6 by 54. Child
                // controls are not invalidated.
                this.ElementTree.Control.Invalidate(new Region(new System.Drawing.Rectangle(this.ControlBoundingRectangle.X + (int)this.rectangle.X - (int)this.rectangle.Width,
                    this.ControlBoundingRectangle.Y + (int)this.rectangle.Y - (int)this.rectangle.Height, (int)(this.rectangle.Width * this.scale.Width + 2 * this.rectangle.Width), (int)(this.rectangle.Height * this.scale.Height + 2 * this.rectangle.Height))),
                     false);
            }
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            // Stores the scale for PaintCore and for the next tick's invalidation.
            this.scale = scale;
            base.PaintElement(graphics, angle, scale);
        }

        protected override void PaintCore(IPaintingContext context)
        {
            if (this.performPaint && Visibility == ElementVisibility.Visible)
            {
                RectangleF absolutePosition = new RectangleF(this.ControlBoundingRectangle.X + rectangle.X - 1, this.ControlBoundingRectangle.Y + rectangle.Y,
                    rectangle.Width * this.scale.Width, rectangle.Height * this.scale.Height);

                // Black is drawn by inverting the pixels at the scaled control position. Any other
                // color is filled with a brush at the unscaled element-local rectangle, and the
                // brush is disposed even if the fill throws.
                if (color == Colors.Black)
                {
                    context.InvertRectangle(absolutePosition);
                }
                else
                {
                    RectangleF caretRectangle = new RectangleF(rectangle.X - 1, rectangle.Y, rectangle.Width, rectangle.Height);
                    System.Drawing.SolidBrush brush = new SolidBrush(color);
                    try
                    {
                        context.FillRectangle(caretRectangle, brush);
                    }
                    finally
                    {
                        if (brush != null)
                            ((IDisposable)(brush)).Dispose();
                    }

                }
            }
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            base.MeasureOverride(availableSize);
            // Reports the caret rectangle size, not the children's desired size.
            return this.rectangle.Size;
        }
    }
}
