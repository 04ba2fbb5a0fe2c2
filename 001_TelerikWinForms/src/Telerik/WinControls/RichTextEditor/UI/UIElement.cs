using System;
using System.Windows.Forms;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// The base of the editor's own UI elements (pages, text blocks, adorners, layers): a core element with the
    /// WPF-like members the editor's code uses.
    /// </summary>
    public partial class UIElement : VisualElement
    {
        public static readonly RadProperty ClipProperty = RadProperty.Register("Clip", typeof(Geometry), typeof(UIElement), new RadElementPropertyMetadata(null, ElementPropertyOptions.AffectsDisplay));

        private Dispatcher dispatcher;

        public event EventHandler<MouseButtonEventArgs> MouseLeftButtonDown;

        public event EventHandler<MouseButtonEventArgs> MouseLeftButtonUp;

        public event EventHandler<MouseButtonEventArgs> MouseRightButtonUp;

        public event EventHandler<MouseButtonEventArgs> MouseDoubleClick;

        /// <summary>
        /// The shape outside of which the element is not drawn; null for none.
        /// </summary>
        public Geometry Clip
        {
            get { return (Geometry)this.GetValue(ClipProperty); }
            set { this.SetValue(ClipProperty, value); }
        }

        /// <summary>
        /// Runs work on the UI thread of the control hosting this element.
        /// </summary>
        public Dispatcher Dispatcher
        {
            get
            {
                if (this.dispatcher == null)
                {
                    this.dispatcher = new Dispatcher(this);
                }

                return this.dispatcher;
            }
        }

        /// <summary>
        /// Mouse events keep coming to this element until ReleaseMouseCapture.
        /// </summary>
        public void CaptureMouse()
        {
            this.Capture = true;
        }

        public void ReleaseMouseCapture()
        {
            bool hadCapture = this.Capture;
            this.Capture = false;
            if (hadCapture)
            {
                this.OnLostMouseCapture(new MouseEventArgs(MouseButtons.None, 0, 0, 0, 0));
            }
        }

        /// <summary>
        /// True when this element or one inside it has the keyboard focus.
        /// </summary>
        public bool IsKeyboardFocusWithin()
        {
            if (this.IsFocused)
            {
                return true;
            }

            foreach (RadElement element in this.GetDescendants(e => e.IsFocused, TreeTraversalMode.BreadthFirst))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Paints the element's own content (shapes, text, images) on the context.
        /// </summary>
        public void Paint(IPaintingContext context)
        {
            if (this.CanPaint(context))
            {
                this.PaintCore(context);
            }
        }

        /// <summary>
        /// False when the element has nothing to paint on the context (e.g. while it is hidden).
        /// </summary>
        protected virtual bool CanPaint(IPaintingContext context)
        {
            return true;
        }

        protected virtual void PaintCore(IPaintingContext context)
        {
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button == MouseButtons.Left)
            {
                this.OnMouseLeftButtonDown(this.RaiseMouseButtonEvent(this.MouseLeftButtonDown, e));
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (e.Button == MouseButtons.Left)
            {
                this.OnMouseLeftButtonUp(this.RaiseMouseButtonEvent(this.MouseLeftButtonUp, e));
            }
            else if (e.Button == MouseButtons.Right)
            {
                this.RaiseMouseButtonEvent(this.MouseRightButtonUp, e);
            }
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            MouseEventArgs mouseArgs = e as MouseEventArgs;
            if (mouseArgs == null)
            {
                // A plain double click carries no position: take the mouse's, in control coordinates.
                System.Drawing.Point location = this.ElementTree != null && this.ElementTree.Control != null
                    ? this.ElementTree.Control.PointToClient(Control.MousePosition) : System.Drawing.Point.Empty;
                mouseArgs = new MouseEventArgs(MouseButtons.Left, 2, location.X, location.Y, 0);
            }

            this.RaiseMouseButtonEvent(this.MouseDoubleClick, mouseArgs);
        }

        /// <summary>Raises the event; returns the arguments (handlers may mark them handled).</summary>
        private MouseButtonEventArgs RaiseMouseButtonEvent(EventHandler<MouseButtonEventArgs> handler, MouseEventArgs e)
        {
            MouseButtonEventArgs args = e as MouseButtonEventArgs ?? new MouseButtonEventArgs(e);
            if (handler != null)
            {
                handler(this, args);
            }

            return args;
        }

        /// <summary>The primary button went down on the element (after MouseLeftButtonDown was raised).</summary>
        protected virtual void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
        }

        /// <summary>The primary button was released over the element (after MouseLeftButtonUp was raised).</summary>
        protected virtual void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
        }

        /// <summary>The element lost the mouse capture it had taken with CaptureMouse.</summary>
        protected virtual void OnLostMouseCapture(MouseEventArgs e)
        {
        }
    }
}
