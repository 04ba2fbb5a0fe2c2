// Stands in for RadControl, ComponentThemableElementTree, ComponentInputBehavior and IComponentTreeHandler of the
// Telerik WinControls core (Telerik.WinControls.dll): a WinForms Control that hosts a RootRadElement, lays the
// element tree out to its client area, paints it and routes mouse input and focus to the elements.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.Paint;

namespace Telerik.WinControls
{
    public interface IComponentTreeHandler
    {
        ComponentThemableElementTree ElementTree { get; }
        ComponentInputBehavior Behavior { get; }
        RootRadElement RootElement { get; }
        string ThemeName { get; set; }
    }

    /// <summary>The element tree of one control: its root, theme name and layout pass.</summary>
    public class ComponentThemableElementTree
    {
        private readonly IComponentTreeHandler owner;
        private readonly Control control;
        private RootRadElement rootElement;
        private bool layoutPending;

        public ComponentThemableElementTree(IComponentTreeHandler owner)
        {
            this.owner = owner;
            this.control = owner as Control;
            this.IsLoaded = !(owner is RadControl);
        }

        /// <summary>Elements load (OnLoaded) when their RadControl gets its window; other hosts load at once.</summary>
        public bool IsLoaded { get; private set; }

        internal void LoadElements()
        {
            this.IsLoaded = true;
            if (this.rootElement != null)
            {
                this.rootElement.LoadTree();
            }
        }

        public IComponentTreeHandler ComponentTreeHandler { get { return this.owner; } }

        public Control Control { get { return this.control; } }

        public ComponentInputBehavior Behavior { get { return this.owner.Behavior; } }

        public string ThemeName
        {
            get { return this.owner.ThemeName; }
            set { this.owner.ThemeName = value; }
        }

        public int StyleVersion { get; private set; }

        public bool EnableApplicationThemeName { get; set; } = true;

        public RootRadElement RootElement
        {
            get { return this.rootElement; }
            internal set
            {
                this.rootElement = value;
                value.SetElementTree(this);
            }
        }

        /// <summary>Themes apply nothing beyond what WinForms draws; the call only marks the element as styled.</summary>
        public void ApplyThemeToElement(RadElement element)
        {
            // In Telerik, this call looks up the element's style in the theme named by ThemeName
            // and applies its property settings. In this stub, raising StyleVersion by one is its
            // only effect, and the element argument is not read.
            this.StyleVersion++;
        }

        internal void RequestLayout()
        {
            if (this.layoutPending)
            {
                return;
            }

            this.layoutPending = true;
            if (this.control != null && this.control.IsHandleCreated)
            {
                this.control.Invalidate();
            }
        }

        /// <summary>Measures and arranges the tree to the control's client area.</summary>
        public void PerformLayout()
        {
            this.layoutPending = false;
            // A layout asked for while one is running (an element updating itself from its own
            // measure) is taken in by the running one.
            if (this.rootElement == null || this.inLayout)
            {
                return;
            }

            this.inLayout = true;
            try
            {
                Size size = this.control != null ? this.control.ClientSize : this.rootElement.Size;
                this.rootElement.Measure(size);
                this.rootElement.Arrange(new RectangleF(PointF.Empty, size));
            }
            finally
            {
                this.inLayout = false;
            }

            this.layoutPending = false;
            this.rootElement.RaiseLayoutUpdated();
        }

        private bool inLayout;

        internal bool LayoutPending { get { return this.layoutPending; } }

        public RadElement GetElementAtPoint(Point point)
        {
            return this.GetElementAtPoint(this.rootElement, point, null);
        }

        public RadElement GetElementAtPoint(Point point, Predicate<RadElement> predicate)
        {
            return this.GetElementAtPoint(this.rootElement, point, null, predicate);
        }

        public RadElement GetElementAtPoint(RadElement parent, Point point, List<RadElement> foundElements)
        {
            return this.GetElementAtPoint(parent, point, foundElements, null);
        }

        /// <summary>The topmost visible element containing the point (control coordinates) that fits the predicate.</summary>
        private RadElement GetElementAtPoint(RadElement parent, Point point, List<RadElement> foundElements, Predicate<RadElement> predicate)
        {
            if (parent == null || parent.Visibility != ElementVisibility.Visible)
            {
                return null;
            }

            // Reverse paint order: higher z-index first, and among equals the later child (painted on top).
            List<RadElement> children = new List<RadElement>(parent.Children);
            for (int i = 1; i < children.Count; i++)
            {
                RadElement item = children[i];
                int j = i - 1;
                while (j >= 0 && children[j].ZIndex > item.ZIndex)
                {
                    children[j + 1] = children[j];
                    j--;
                }

                children[j + 1] = item;
            }

            for (int i = children.Count - 1; i >= 0; i--)
            {
                RadElement child = children[i];
                if (child.Visibility != ElementVisibility.Visible)
                {
                    continue;
                }

                RadElement found = this.GetElementAtPoint(child, point, foundElements, predicate);
                if (found != null)
                {
                    return found;
                }
            }

            if (parent.HitTest(point) && parent.ShouldHandleMouseInput && (predicate == null || predicate(parent)))
            {
                if (foundElements != null)
                {
                    foundElements.Add(parent);
                }

                return parent;
            }

            return null;
        }
    }

    /// <summary>Routes the control's mouse input to the elements: hover, capture, press, click and wheel.</summary>
    public class ComponentInputBehavior
    {
        private readonly IComponentTreeHandler owner;
        private RadElement pressedElement;

        private readonly bool dispatchesClicks;
        private readonly bool dispatchesDoubleClicks;

        public ComponentInputBehavior(IComponentTreeHandler owner)
        {
            this.owner = owner;
            this.Enable = true;

            // A derived behavior that overrides OnClick/OnDoubleClick routes clicks to elements itself.
            this.dispatchesClicks = this.GetType().GetMethod("OnClick", new[] { typeof(EventArgs) }).DeclaringType == typeof(ComponentInputBehavior);
            this.dispatchesDoubleClicks = this.GetType().GetMethod("OnDoubleClick", new[] { typeof(EventArgs) }).DeclaringType == typeof(ComponentInputBehavior);
        }

        public IComponentTreeHandler Owner { get { return this.owner; } }

        public Control OwnerControl { get { return this.owner as Control; } }

        public bool Enable { get; set; }

        public bool DisableMouseEvents { get; set; }

        /// <summary>The element that receives all mouse input while it holds capture.</summary>
        public RadElement ItemCapture { get; set; }

        /// <summary>The element under the mouse.</summary>
        public RadElement SelectedElement { get; private set; }

        public RadElement FocusedElement { get; private set; }

        public RadElement CurrentFocusedElement { get { return this.FocusedElement; } }

        internal void SetFocusedElement(RadElement element)
        {
            if (this.FocusedElement == element)
            {
                return;
            }

            RadElement old = this.FocusedElement;
            this.FocusedElement = element;
            if (old != null)
            {
                old.SetFocused(false);
            }

            Control c = this.OwnerControl;
            if (c != null && !c.Focused && c.CanFocus)
            {
                c.Focus();
            }

            if (element != null)
            {
                element.SetFocused(true);
            }
        }

        private RadElement Target(Point location)
        {
            if (this.ItemCapture != null)
            {
                return this.ItemCapture;
            }

            return this.owner.ElementTree.GetElementAtPoint(location);
        }

        private void UpdateHover(Point location)
        {
            RadElement over = this.owner.ElementTree.GetElementAtPoint(location);
            if (over == this.SelectedElement)
            {
                return;
            }

            HashSet<RadElement> newChain = new HashSet<RadElement>();
            for (RadElement e = over; e != null; e = e.Parent)
            {
                newChain.Add(e);
            }

            for (RadElement e = this.SelectedElement; e != null; e = e.Parent)
            {
                if (!newChain.Contains(e) && e.IsMouseOver)
                {
                    e.SetMouseOver(false);
                }
            }

            this.SelectedElement = over;
            RadControl radControl = this.OwnerControl as RadControl;
            if (radControl != null)
            {
                radControl.ShowElementToolTip(over);
            }

            List<RadElement> chain = new List<RadElement>();
            for (RadElement e = over; e != null; e = e.Parent)
            {
                chain.Insert(0, e);
            }

            foreach (RadElement e in chain)
            {
                if (!e.IsMouseOver)
                {
                    e.SetMouseOver(true);
                }
            }
        }

        public virtual bool OnMouseDown(MouseEventArgs e)
        {
            if (!this.Enable || this.DisableMouseEvents)
            {
                return false;
            }

            RadElement target = this.Target(e.Location);
            this.pressedElement = target;
            if (target != null)
            {
                target.SetMouseDown(true);
                if (target.IsFocusable || target.CanFocus)
                {
                    target.Focus();
                }

                Dispatch(target, x => x.CallDoMouseDown(e));
            }

            return false;
        }

        public virtual bool OnMouseUp(MouseEventArgs e)
        {
            if (!this.Enable || this.DisableMouseEvents)
            {
                return false;
            }

            RadElement target = this.Target(e.Location);
            RadElement pressed = this.pressedElement;
            this.pressedElement = null;
            if (pressed != null)
            {
                pressed.SetMouseDown(false);
            }

            if (this.ItemCapture != null && (e.Button & MouseButtons.Left) != 0)
            {
                Control c = this.OwnerControl;
                if (c != null)
                {
                    c.Capture = false;
                }
            }

            if (target != null)
            {
                Dispatch(target, x => x.CallDoMouseUp(e));
            }

            return false;
        }

        public virtual bool OnMouseMove(MouseEventArgs e)
        {
            if (!this.Enable || this.DisableMouseEvents)
            {
                return false;
            }

            this.UpdateHover(e.Location);
            RadElement target = this.Target(e.Location);
            if (target != null)
            {
                Dispatch(target, x => x.CallDoMouseMove(e));
            }

            return false;
        }

        public virtual bool OnMouseWheel(MouseEventArgs e)
        {
            if (!this.Enable || this.DisableMouseEvents)
            {
                return false;
            }

            RadElement target = this.FocusedElement ?? this.Target(e.Location);
            if (target != null)
            {
                Dispatch(target, x => x.CallDoMouseWheel(e));
            }

            return false;
        }

        /// <summary>Clicks reach the element under the mouse (or holding capture).</summary>
        public virtual bool OnClick(EventArgs e)
        {
            if (!this.Enable || this.DisableMouseEvents)
            {
                return false;
            }

            MouseEventArgs me = e as MouseEventArgs;
            RadElement target = me != null ? this.Target(me.Location) : this.SelectedElement;
            if (target != null && target.Enabled && this.dispatchesClicks)
            {
                target.CallDoClick(e);
            }

            return false;
        }

        public virtual bool OnDoubleClick(EventArgs e)
        {
            if (!this.Enable || this.DisableMouseEvents)
            {
                return false;
            }

            MouseEventArgs me = e as MouseEventArgs;
            RadElement target = me != null ? this.Target(me.Location) : this.SelectedElement;
            if (target != null && target.Enabled && this.dispatchesDoubleClicks)
            {
                target.CallDoDoubleClick(e);
            }

            return false;
        }

        public virtual bool OnMouseLeave(EventArgs e)
        {
            for (RadElement el = this.SelectedElement; el != null; el = el.Parent)
            {
                if (el.IsMouseOver)
                {
                    el.SetMouseOver(false);
                }
            }

            this.SelectedElement = null;
            return false;
        }

        public virtual bool OnMouseEnter(EventArgs e)
        {
            return false;
        }

        // Elements that ask for it pass their mouse input on to the parents as well.
        private static void Dispatch(RadElement target, Action<RadElement> call)
        {
            call(target);
            for (RadElement e = target; e.NotifyParentOnMouseInput && e.Parent != null; e = e.Parent)
            {
                call(e.Parent);
            }
        }
    }

    /// <summary>A WinForms control hosting a Telerik element tree.</summary>
    [ToolboxItem(false)]
    public class RadControl : Control, IComponentTreeHandler, ISupportInitialize
    {
        private readonly ComponentThemableElementTree elementTree;
        private ComponentInputBehavior behavior;
        private string themeName = string.Empty;
        private int initializing;

        public RadControl()
        {
            this.SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.Selectable, true);
            this.elementTree = new ComponentThemableElementTree(this);
            RootRadElement root = this.CreateRootElement();
            this.elementTree.RootElement = root;
            this.CreateChildItems(root);
        }

        public event EventHandler ThemeNameChanged;

        protected virtual RootRadElement CreateRootElement()
        {
            return new RootRadElement();
        }

        /// <summary>Adds the control's elements under the root (called from the constructor).</summary>
        protected virtual void CreateChildItems(RadElement parent) { }

        protected virtual ComponentInputBehavior CreateBehavior()
        {
            return new ComponentInputBehavior(this);
        }

        [Browsable(false)]
        public ComponentThemableElementTree ElementTree { get { return this.elementTree; } }

        [Browsable(false)]
        public RootRadElement RootElement { get { return this.elementTree.RootElement; } }

        [Browsable(false)]
        public ComponentInputBehavior Behavior
        {
            get
            {
                if (this.behavior == null)
                {
                    this.behavior = this.CreateBehavior();
                }

                return this.behavior;
            }
        }

        /// <summary>The theme's name; themes apply nothing beyond what WinForms draws.</summary>
        [DefaultValue("")]
        public string ThemeName
        {
            get { return this.themeName; }
            set
            {
                value = value ?? string.Empty;
                if (this.themeName != value)
                {
                    this.themeName = value;
                    this.elementTree.ApplyThemeToElement(this.RootElement);
                    EventHandler h = this.ThemeNameChanged;
                    if (h != null) { h(this, EventArgs.Empty); }
                }
            }
        }

        public RadElement GetChildAt(int index)
        {
            return this.RootElement.GetChildAt(index);
        }

        public virtual string ThemeClassName
        {
            get { return this.GetType().FullName; }
            // This stub ignores the value given to the setter, so ThemeClassName always reports
            // the control type's full name. In Telerik, a class name that is set is kept and used
            // to pick the control's styles from the theme.
            set { }
        }

        [Browsable(false)]
        public bool IsLoaded { get; private set; }

        [Browsable(false)]
        public bool IsInitializing { get { return this.initializing > 0; } }

        public bool EnableAnalytics { get; set; }

        public bool EnableTheming { get; set; } = true;

        public virtual void BeginInit()
        {
            this.initializing++;
        }

        public virtual void EndInit()
        {
            if (this.initializing > 0)
            {
                this.initializing--;
            }
        }

        /// <summary>Scales a size designed at 96 DPI to the current DPI.</summary>
        protected Size GetDpiScaledSize(Size size)
        {
            float scale = 1f;
            try
            {
                using (Graphics g = Graphics.FromHwnd(IntPtr.Zero))
                {
                    scale = g.DpiX / 96f;
                }
            }
            catch (Exception)
            {
            }

            return new Size((int)Math.Round(size.Width * scale), (int)Math.Round(size.Height * scale));
        }

        /// <summary>Runs once, when the control first gets its window: lays the tree out to the control's size.</summary>
        protected virtual void OnLoad(Size desiredSize)
        {
            this.elementTree.PerformLayout();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (!this.IsLoaded)
            {
                this.IsLoaded = true;
                this.elementTree.LoadElements();
                this.OnLoad(this.Size);
            }
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            this.elementTree.PerformLayout();
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            this.elementTree.PerformLayout();
            this.Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (this.elementTree.LayoutPending || !this.RootElement.IsArrangeValid)
            {
                this.elementTree.PerformLayout();
            }

            base.OnPaint(e);
            this.RootElement.Paint(new RadGdiGraphics(e.Graphics), e.ClipRectangle);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (this.CanFocus && !this.Focused)
            {
                this.Focus();
            }

            this.Behavior.OnMouseDown(e);
            base.OnMouseDown(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            this.Behavior.OnMouseUp(e);
            base.OnMouseUp(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            this.Behavior.OnMouseMove(e);
            base.OnMouseMove(e);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            this.Behavior.OnMouseWheel(e);
            base.OnMouseWheel(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            this.Behavior.OnMouseLeave(e);
            base.OnMouseLeave(e);
        }

        protected override void OnClick(EventArgs e)
        {
            this.Behavior.OnClick(e);
            base.OnClick(e);
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            this.Behavior.OnDoubleClick(e);
            base.OnDoubleClick(e);
        }

        private ToolTip toolTip;

        /// <summary>Shows the ToolTipText of the element under the mouse (or of its nearest ancestor that has one).</summary>
        internal void ShowElementToolTip(RadElement element)
        {
            string text = null;
            for (RadElement e = element; e != null && string.IsNullOrEmpty(text); e = e.Parent)
            {
                text = e.ToolTipText;
            }

            if (string.IsNullOrEmpty(text))
            {
                if (this.toolTip != null)
                {
                    this.toolTip.SetToolTip(this, null);
                }

                return;
            }

            if (this.toolTip == null)
            {
                this.toolTip = new ToolTip();
            }

            if (this.toolTip.GetToolTip(this) != text)
            {
                this.toolTip.SetToolTip(this, text);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.toolTip != null)
                {
                    this.toolTip.Dispose();
                }

                this.RootElement.Dispose();
            }

            base.Dispose(disposing);
        }
    }
}
