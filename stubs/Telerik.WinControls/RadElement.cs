// Stands in for the Telerik WinControls element tree (Telerik.WinControls.dll): RadElement, VisualElement,
// RadElementCollection, ElementVisibility and RootRadElement. Elements keep their properties and children, lay
// themselves out (measure/arrange with margin, padding, border, stretch and alignment), paint through IGraphics
// in local coordinates and take the mouse input the owning control routes to them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Telerik.WinControls.Paint;

namespace Telerik.WinControls
{
    public enum ElementVisibility
    {
        Visible,
        Hidden,
        Collapsed
    }

    public enum ElementState
    {
        Initial,
        Constructing,
        Constructed,
        Loading,
        Loaded,
        Unloaded,
        Disposing,
        Disposed
    }

    public enum TreeTraversalMode
    {
        BreadthFirst,
        DepthFirst
    }

    public class RoutedEvent
    {
        public RoutedEvent(string name, Type ownerType)
        {
            this.Name = name;
            this.OwnerType = ownerType;
        }

        public string Name { get; private set; }
        public Type OwnerType { get; private set; }
    }

    public class RoutedEventArgs : EventArgs
    {
        public RoutedEventArgs() { }
        public RoutedEventArgs(EventArgs originalEventArgs, RoutedEvent routedEvent)
        {
            this.OriginalEventArgs = originalEventArgs;
            this.RoutedEvent = routedEvent;
        }

        public EventArgs OriginalEventArgs { get; set; }
        public RoutedEvent RoutedEvent { get; set; }
        public bool Canceled { get; set; }
    }

    public class RadElement : RadObject
    {
        public static readonly RadProperty VisibilityProperty = RadProperty.Register("Visibility", typeof(ElementVisibility), typeof(RadElement), new RadElementPropertyMetadata(ElementVisibility.Visible, ElementPropertyOptions.AffectsParentMeasure | ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty BoundsProperty = RadProperty.Register("Bounds", typeof(Rectangle), typeof(RadElement), new RadElementPropertyMetadata(Rectangle.Empty, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty MarginProperty = RadProperty.Register("Margin", typeof(Padding), typeof(RadElement), new RadElementPropertyMetadata(Padding.Empty, ElementPropertyOptions.AffectsParentMeasure));
        public static readonly RadProperty PaddingProperty = RadProperty.Register("Padding", typeof(Padding), typeof(RadElement), new RadElementPropertyMetadata(Padding.Empty, ElementPropertyOptions.AffectsMeasure));
        public static readonly RadProperty BorderThicknessProperty = RadProperty.Register("BorderThickness", typeof(Padding), typeof(RadElement), new RadElementPropertyMetadata(Padding.Empty, ElementPropertyOptions.AffectsMeasure));
        public static readonly RadProperty AlignmentProperty = RadProperty.Register("Alignment", typeof(ContentAlignment), typeof(RadElement), new RadElementPropertyMetadata(ContentAlignment.TopLeft, ElementPropertyOptions.AffectsParentArrange));
        public static readonly RadProperty AutoSizeProperty = RadProperty.Register("AutoSize", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsParentMeasure));
        public static readonly RadProperty StretchHorizontallyProperty = RadProperty.Register("StretchHorizontally", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsParentArrange));
        public static readonly RadProperty StretchVerticallyProperty = RadProperty.Register("StretchVertically", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsParentArrange));
        public static readonly RadProperty MinSizeProperty = RadProperty.Register("MinSize", typeof(Size), typeof(RadElement), new RadElementPropertyMetadata(Size.Empty, ElementPropertyOptions.AffectsMeasure));
        public static readonly RadProperty MaxSizeProperty = RadProperty.Register("MaxSize", typeof(Size), typeof(RadElement), new RadElementPropertyMetadata(Size.Empty, ElementPropertyOptions.AffectsMeasure));
        public static readonly RadProperty TagProperty = RadProperty.Register("Tag", typeof(object), typeof(RadElement), new RadElementPropertyMetadata(null));
        public static readonly RadProperty EnabledProperty = RadProperty.Register("Enabled", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty ZIndexProperty = RadProperty.Register("ZIndex", typeof(int), typeof(RadElement), new RadElementPropertyMetadata(0, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty AngleTransformProperty = RadProperty.Register("AngleTransform", typeof(float), typeof(RadElement), new RadElementPropertyMetadata(0f, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty ScaleTransformProperty = RadProperty.Register("ScaleTransform", typeof(SizeF), typeof(RadElement), new RadElementPropertyMetadata(new SizeF(1f, 1f), ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty PositionOffsetProperty = RadProperty.Register("PositionOffset", typeof(SizeF), typeof(RadElement), new RadElementPropertyMetadata(SizeF.Empty, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty ShouldPaintProperty = RadProperty.Register("ShouldPaint", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty ClipDrawingProperty = RadProperty.Register("ClipDrawing", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(false, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty RightToLeftProperty = RadProperty.Register("RightToLeft", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(false, ElementPropertyOptions.AffectsLayout));
        public static readonly RadProperty IsMouseOverProperty = RadProperty.Register("IsMouseOver", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(false));
        public static readonly RadProperty ContainsMouseProperty = RadProperty.Register("ContainsMouse", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(false));
        public static readonly RadProperty IsFocusedProperty = RadProperty.Register("IsFocused", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(false));
        public static readonly RadProperty IsMouseDownProperty = RadProperty.Register("IsMouseDown", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(false));
        public static readonly RadProperty ShouldHandleMouseInputProperty = RadProperty.Register("ShouldHandleMouseInput", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(true));
        /// <summary>The element's style (a binding target; themes apply nothing beyond what the element draws).</summary>
        public static readonly RadProperty StyleProperty = RadProperty.Register("Style", typeof(object), typeof(RadElement), new RadElementPropertyMetadata(null, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty CanFocusProperty = RadProperty.Register("CanFocus", typeof(bool), typeof(RadElement), new RadElementPropertyMetadata(false));

        /// <summary>The element's style; null when none is set (a pooled element is reset to none).</summary>
        public object Style
        {
            get { return this.GetValue(StyleProperty); }
            set { this.SetValue(StyleProperty, value); }
        }

        public static readonly RoutedEvent MouseDownEvent = new RoutedEvent("MouseDown", typeof(RadElement));
        public static readonly RoutedEvent MouseUpEvent = new RoutedEvent("MouseUp", typeof(RadElement));
        public static readonly RoutedEvent MouseClickedEvent = new RoutedEvent("MouseClicked", typeof(RadElement));

        private readonly RadElementCollection children;
        private RadElement parent;
        private ComponentThemableElementTree elementTree;
        private SizeF desiredSize;
        private SizeF previousAvailable = new SizeF(-1, -1);
        private bool measureValid;
        private bool arrangeValid;
        private bool layoutSuspended;
        private string name = string.Empty;

        public RadElement()
        {
            this.children = new RadElementCollection(this);
            this.ElementState = ElementState.Constructing;
            this.InitializeFields();
            this.CreateChildElements();
            this.ElementState = ElementState.Constructed;
        }

        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event MouseEventHandler MouseMove;
        public event MouseEventHandler MouseWheel;
        public event EventHandler MouseEnter;
        public event EventHandler MouseLeave;
        public event EventHandler MouseHover;
        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public event EventHandler GotFocus;
        public event EventHandler LostFocus;
        public event EventHandler EnabledChanged;
        public event EventHandler VisibilityChanged;
        public event EventHandler LayoutUpdated;

        /// <summary>Sets field values before the children are created (called from the constructor).</summary>
        protected virtual void InitializeFields() { }

        /// <summary>Builds the children of this element (called from the constructor).</summary>
        protected virtual void CreateChildElements() { }

        #region Tree

        public ElementState ElementState { get; private set; }

        public bool IsLoaded { get { return this.ElementState == ElementState.Loaded; } }

        public string Name
        {
            get { return this.name; }
            set { this.name = value ?? string.Empty; }
        }

        public string Class { get; set; }

        public string AutomationID { get; set; }

        public string AccessibleName { get; set; }

        public string AccessibleDescription { get; set; }

        public RadElementCollection Children { get { return this.children; } }

        public RadElement Parent { get { return this.parent; } }

        public virtual ComponentThemableElementTree ElementTree
        {
            get { return this.elementTree; }
        }

        public bool IsElementVisible
        {
            get
            {
                for (RadElement e = this; e != null; e = e.parent)
                {
                    if (e.Visibility != ElementVisibility.Visible)
                    {
                        return false;
                    }
                }

                return true;
            }
        }

        protected virtual Type ThemeEffectiveType { get { return this.GetType(); } }

        public virtual bool ShouldApplyTheme { get; set; }

        internal void SetParent(RadElement newParent)
        {
            RadElement previous = this.parent;
            this.parent = newParent;
            this.SetElementTree(newParent == null ? null : newParent.elementTree);
            this.OnParentChanged(previous);
        }

        internal void SetElementTree(ComponentThemableElementTree tree)
        {
            if (this.elementTree == tree)
            {
                return;
            }

            ComponentThemableElementTree old = this.elementTree;
            this.elementTree = tree;
            foreach (RadElement child in this.children)
            {
                child.SetElementTree(tree);
            }

            if (tree != null && tree.IsLoaded)
            {
                this.Load();
            }
            else if (old != null && this.ElementState == ElementState.Loaded)
            {
                this.ElementState = ElementState.Unloaded;
                this.OnUnloaded(old);
            }
        }

        /// <summary>Marks this element (and, through SetElementTree, its children) loaded once its control has loaded.</summary>
        internal void Load()
        {
            if (this.ElementState != ElementState.Loaded)
            {
                this.ElementState = ElementState.Loaded;
                this.OnLoaded();
            }
        }

        internal void LoadTree()
        {
            this.Load();
            foreach (RadElement child in this.children)
            {
                child.LoadTree();
            }
        }

        protected virtual void OnParentChanged(RadElement previousParent)
        {
            this.InvalidateMeasure();
        }

        protected virtual void OnLoaded() { }

        protected virtual void OnUnloaded(ComponentThemableElementTree oldTree) { }

        public event ChildrenChangedEventHandler ChildrenChanged;

        protected internal virtual void OnChildrenChanged(RadElement child, ItemsChangeOperation changeOperation)
        {
            this.InvalidateMeasure();
            if (this.elementTree != null && this.elementTree.Control != null)
            {
                this.elementTree.Control.Invalidate();
            }

            ChildrenChangedEventHandler h = this.ChildrenChanged;
            if (h != null)
            {
                h(this, new ChildrenChangedEventArgs(child, changeOperation));
            }
        }

        public RadElement GetChildAt(int index)
        {
            return index >= 0 && index < this.children.Count ? this.children[index] : null;
        }

        public T FindAncestor<T>() where T : class
        {
            for (RadElement e = this.parent; e != null; e = e.parent)
            {
                T t = e as T;
                if (t != null)
                {
                    return t;
                }
            }

            return null;
        }

        public T FindDescendant<T>() where T : RadElement
        {
            foreach (RadElement e in this.GetDescendants(x => x is T, TreeTraversalMode.BreadthFirst))
            {
                return (T)e;
            }

            return null;
        }

        public RadElement FindDescendant(Predicate<RadElement> predicate)
        {
            foreach (RadElement e in this.GetDescendants(predicate, TreeTraversalMode.BreadthFirst))
            {
                return e;
            }

            return null;
        }

        public IEnumerable<RadElement> GetDescendants(Predicate<RadElement> predicate, TreeTraversalMode traverseMode)
        {
            if (traverseMode == TreeTraversalMode.BreadthFirst)
            {
                Queue<RadElement> queue = new Queue<RadElement>(this.children);
                while (queue.Count > 0)
                {
                    RadElement e = queue.Dequeue();
                    if (predicate == null || predicate(e))
                    {
                        yield return e;
                    }

                    foreach (RadElement c in e.children)
                    {
                        queue.Enqueue(c);
                    }
                }
            }
            else
            {
                foreach (RadElement c in this.children)
                {
                    if (predicate == null || predicate(c))
                    {
                        yield return c;
                    }

                    foreach (RadElement d in c.GetDescendants(predicate, traverseMode))
                    {
                        yield return d;
                    }
                }
            }
        }

        public IEnumerable<RadElement> ChildrenHierarchy
        {
            get { return this.GetDescendants(null, TreeTraversalMode.DepthFirst); }
        }

        public bool IsAncestorOf(RadElement element)
        {
            for (RadElement e = element == null ? null : element.parent; e != null; e = e.parent)
            {
                if (e == this)
                {
                    return true;
                }
            }

            return false;
        }

        #endregion

        #region Properties

        public ElementVisibility Visibility
        {
            get { return (ElementVisibility)this.GetValue(VisibilityProperty); }
            set { this.SetValue(VisibilityProperty, value); }
        }

        public Rectangle Bounds
        {
            get { return (Rectangle)this.GetValue(BoundsProperty); }
            set { this.SetValue(BoundsProperty, value); }
        }

        public Size Size
        {
            get { return this.Bounds.Size; }
            set
            {
                Rectangle b = this.Bounds;
                this.Bounds = new Rectangle(b.Location, value);
                this.InvalidateMeasure();
            }
        }

        public Point Location
        {
            get { return this.Bounds.Location; }
            set
            {
                Rectangle b = this.Bounds;
                this.Bounds = new Rectangle(value, b.Size);
            }
        }

        public virtual Padding Margin
        {
            get { return (Padding)this.GetValue(MarginProperty); }
            set { this.SetValue(MarginProperty, value); }
        }

        public virtual Padding Padding
        {
            get { return (Padding)this.GetValue(PaddingProperty); }
            set { this.SetValue(PaddingProperty, value); }
        }

        public virtual Padding BorderThickness
        {
            get { return (Padding)this.GetValue(BorderThicknessProperty); }
            set { this.SetValue(BorderThicknessProperty, value); }
        }

        public virtual ContentAlignment Alignment
        {
            get { return (ContentAlignment)this.GetValue(AlignmentProperty); }
            set { this.SetValue(AlignmentProperty, value); }
        }

        public virtual bool AutoSize
        {
            get { return (bool)this.GetValue(AutoSizeProperty); }
            set { this.SetValue(AutoSizeProperty, value); }
        }

        public virtual bool StretchHorizontally
        {
            get { return (bool)this.GetValue(StretchHorizontallyProperty); }
            set { this.SetValue(StretchHorizontallyProperty, value); }
        }

        public virtual bool StretchVertically
        {
            get { return (bool)this.GetValue(StretchVerticallyProperty); }
            set { this.SetValue(StretchVerticallyProperty, value); }
        }

        public virtual Size MinSize
        {
            get { return (Size)this.GetValue(MinSizeProperty); }
            set { this.SetValue(MinSizeProperty, value); }
        }

        public virtual Size MaxSize
        {
            get { return (Size)this.GetValue(MaxSizeProperty); }
            set { this.SetValue(MaxSizeProperty, value); }
        }

        public object Tag
        {
            get { return this.GetValue(TagProperty); }
            set { this.SetValue(TagProperty, value); }
        }

        public virtual bool Enabled
        {
            get
            {
                return (bool)this.GetValue(EnabledProperty) && (this.parent == null || this.parent.Enabled);
            }
            set { this.SetValue(EnabledProperty, value); }
        }

        public int ZIndex
        {
            get { return (int)this.GetValue(ZIndexProperty); }
            set { this.SetValue(ZIndexProperty, value); }
        }

        public float AngleTransform
        {
            get { return (float)this.GetValue(AngleTransformProperty); }
            set { this.SetValue(AngleTransformProperty, value); }
        }

        public SizeF ScaleTransform
        {
            get { return (SizeF)this.GetValue(ScaleTransformProperty); }
            set { this.SetValue(ScaleTransformProperty, value); }
        }

        public SizeF PositionOffset
        {
            get { return (SizeF)this.GetValue(PositionOffsetProperty); }
            set { this.SetValue(PositionOffsetProperty, value); }
        }

        public bool UseCenteredAngleTransform { get; set; }

        public bool ShouldPaint
        {
            get { return (bool)this.GetValue(ShouldPaintProperty); }
            set { this.SetValue(ShouldPaintProperty, value); }
        }

        public bool ClipDrawing
        {
            get { return (bool)this.GetValue(ClipDrawingProperty); }
            set { this.SetValue(ClipDrawingProperty, value); }
        }

        public virtual bool RightToLeft
        {
            get { return (bool)this.GetValue(RightToLeftProperty); }
            set { this.SetValue(RightToLeftProperty, value); }
        }

        public bool IsMouseOver
        {
            get { return (bool)this.GetValue(IsMouseOverProperty); }
        }

        public bool ContainsMouse
        {
            get { return (bool)this.GetValue(ContainsMouseProperty); }
        }

        public bool IsMouseDown
        {
            get { return (bool)this.GetValue(IsMouseDownProperty); }
        }

        public bool IsFocused
        {
            get { return (bool)this.GetValue(IsFocusedProperty); }
        }

        public bool ShouldHandleMouseInput
        {
            get { return (bool)this.GetValue(ShouldHandleMouseInputProperty); }
            set { this.SetValue(ShouldHandleMouseInputProperty, value); }
        }

        public bool NotifyParentOnMouseInput { get; set; }

        public virtual bool IsHitTestVisible { get; set; } = true;

        public bool CanFocus
        {
            get { return (bool)this.GetValue(CanFocusProperty); }
            set { this.SetValue(CanFocusProperty, value); }
        }

        public virtual bool IsFocusable { get; set; }

        public virtual string ToolTipText { get; set; }

        public bool Capture
        {
            get { return this.elementTree != null && this.elementTree.Behavior.ItemCapture == this; }
            set
            {
                if (this.elementTree == null)
                {
                    return;
                }

                if (value)
                {
                    this.elementTree.Behavior.ItemCapture = this;
                    if (this.elementTree.Control != null)
                    {
                        this.elementTree.Control.Capture = true;
                    }
                }
                else if (this.elementTree.Behavior.ItemCapture == this)
                {
                    this.elementTree.Behavior.ItemCapture = null;
                }
            }
        }

        #endregion

        #region Layout

        public SizeF DesiredSize { get { return this.desiredSize; } }

        public bool IsMeasureValid { get { return this.measureValid; } }

        public bool IsArrangeValid { get { return this.arrangeValid; } }

        public bool IsLayoutSuspended { get { return this.layoutSuspended; } }

        public void SuspendLayout() { this.layoutSuspended = true; }

        public void ResumeLayout(bool performLayout)
        {
            this.layoutSuspended = false;
            if (performLayout)
            {
                this.InvalidateMeasure(true);
            }
        }

        public void InvalidateMeasure()
        {
            this.InvalidateMeasure(false);
        }

        public void InvalidateMeasure(bool recursive)
        {
            this.measureValid = false;
            this.arrangeValid = false;
            if (recursive)
            {
                foreach (RadElement c in this.children)
                {
                    c.InvalidateMeasure(true);
                }
            }

            for (RadElement p = this.parent; p != null && p.measureValid; p = p.parent)
            {
                p.measureValid = false;
                p.arrangeValid = false;
            }

            this.RequestLayout();
        }

        public void InvalidateArrange()
        {
            this.InvalidateArrange(false);
        }

        public void InvalidateArrange(bool recursive)
        {
            this.arrangeValid = false;
            if (recursive)
            {
                foreach (RadElement c in this.children)
                {
                    c.InvalidateArrange(true);
                }
            }

            for (RadElement p = this.parent; p != null && p.arrangeValid; p = p.parent)
            {
                p.arrangeValid = false;
            }

            this.RequestLayout();
        }

        private void RequestLayout()
        {
            if (this.elementTree != null)
            {
                this.elementTree.RequestLayout();
            }
        }

        /// <summary>Lays out the whole tree this element belongs to now.</summary>
        public void UpdateLayout()
        {
            if (this.elementTree != null)
            {
                this.elementTree.PerformLayout();
            }
            else
            {
                RadElement root = this;
                while (root.parent != null)
                {
                    root = root.parent;
                }

                if (!root.measureValid)
                {
                    root.Measure(root.Size.IsEmpty ? new SizeF(float.PositiveInfinity, float.PositiveInfinity) : (SizeF)root.Size);
                }

                if (!root.arrangeValid)
                {
                    root.Arrange(new RectangleF(root.Location, root.desiredSize));
                }
            }
        }

        public virtual void Measure(SizeF availableSize)
        {
            if (this.Visibility == ElementVisibility.Collapsed)
            {
                this.desiredSize = SizeF.Empty;
                this.measureValid = true;
                return;
            }

            Padding margin = this.Margin;
            SizeF available = new SizeF(Math.Max(0, availableSize.Width - margin.Horizontal), Math.Max(0, availableSize.Height - margin.Vertical));
            Size max = this.MaxSize;
            if (max.Width > 0)
            {
                available.Width = Math.Min(available.Width, max.Width);
            }

            if (max.Height > 0)
            {
                available.Height = Math.Min(available.Height, max.Height);
            }

            SizeF size = this.MeasureOverride(available);
            if (!this.AutoSize)
            {
                size = this.Size;
            }

            Size min = this.MinSize;
            size.Width = Math.Max(size.Width, min.Width);
            size.Height = Math.Max(size.Height, min.Height);
            if (max.Width > 0)
            {
                size.Width = Math.Min(size.Width, max.Width);
            }

            if (max.Height > 0)
            {
                size.Height = Math.Min(size.Height, max.Height);
            }

            if (float.IsInfinity(size.Width) || float.IsNaN(size.Width))
            {
                size.Width = 0;
            }

            if (float.IsInfinity(size.Height) || float.IsNaN(size.Height))
            {
                size.Height = 0;
            }

            this.desiredSize = new SizeF(size.Width + margin.Horizontal, size.Height + margin.Vertical);
            this.previousAvailable = availableSize;
            this.measureValid = true;
        }

        protected virtual SizeF MeasureOverride(SizeF availableSize)
        {
            Padding inner = this.GetInnerPadding();
            SizeF childAvailable = new SizeF(Math.Max(0, availableSize.Width - inner.Horizontal), Math.Max(0, availableSize.Height - inner.Vertical));
            SizeF result = SizeF.Empty;
            foreach (RadElement child in this.children)
            {
                if (!this.ShouldMeasureChild(child))
                {
                    continue;
                }

                child.Measure(childAvailable);
                result.Width = Math.Max(result.Width, child.DesiredSize.Width);
                result.Height = Math.Max(result.Height, child.DesiredSize.Height);
            }

            result.Width += inner.Horizontal;
            result.Height += inner.Vertical;
            return result;
        }

        protected virtual bool ShouldMeasureChild(RadElement child)
        {
            return child.Visibility != ElementVisibility.Collapsed;
        }

        protected virtual bool ShouldArrangeChild(RadElement child)
        {
            return child.Visibility != ElementVisibility.Collapsed;
        }

        /// <summary>Padding plus border: the space children do not get.</summary>
        protected Padding GetInnerPadding()
        {
            return this.Padding + this.BorderThickness;
        }

        public virtual void Arrange(RectangleF finalRect)
        {
            if (this.Visibility == ElementVisibility.Collapsed)
            {
                this.arrangeValid = true;
                return;
            }

            if (!this.measureValid)
            {
                this.Measure(finalRect.Size);
            }

            Padding margin = this.Margin;
            RectangleF slot = new RectangleF(finalRect.X + margin.Left, finalRect.Y + margin.Top,
                Math.Max(0, finalRect.Width - margin.Horizontal), Math.Max(0, finalRect.Height - margin.Vertical));
            SizeF desired = new SizeF(Math.Max(0, this.desiredSize.Width - margin.Horizontal), Math.Max(0, this.desiredSize.Height - margin.Vertical));
            SizeF size = new SizeF(
                this.StretchHorizontally ? slot.Width : Math.Min(desired.Width, slot.Width),
                this.StretchVertically ? slot.Height : Math.Min(desired.Height, slot.Height));
            if (!this.AutoSize)
            {
                size = this.Size;
            }

            Size max = this.MaxSize;
            if (max.Width > 0)
            {
                size.Width = Math.Min(size.Width, max.Width);
            }

            if (max.Height > 0)
            {
                size.Height = Math.Min(size.Height, max.Height);
            }

            PointF location = AlignIn(slot, size, this.Alignment);
            SizeF arranged = this.ArrangeOverride(size);
            Rectangle bounds = new Rectangle((int)Math.Round(location.X), (int)Math.Round(location.Y), (int)Math.Round(arranged.Width), (int)Math.Round(arranged.Height));
            this.SetValue(BoundsProperty, bounds);
            this.arrangeValid = true;
        }

        protected virtual SizeF ArrangeOverride(SizeF finalSize)
        {
            RectangleF client = this.GetClientRectangle(finalSize);
            foreach (RadElement child in this.children)
            {
                if (this.ShouldArrangeChild(child))
                {
                    // A child that does not size itself keeps the place and size it was given.
                    Padding m = child.Margin;
                    child.Arrange(child.AutoSize ? client : new RectangleF(child.Location.X - m.Left, child.Location.Y - m.Top, child.Size.Width + m.Horizontal, child.Size.Height + m.Vertical));
                }
            }

            return finalSize;
        }

        protected virtual RectangleF GetClientRectangle(SizeF finalSize)
        {
            Padding inner = this.GetInnerPadding();
            return new RectangleF(inner.Left, inner.Top, Math.Max(0, finalSize.Width - inner.Horizontal), Math.Max(0, finalSize.Height - inner.Vertical));
        }

        private static PointF AlignIn(RectangleF slot, SizeF size, ContentAlignment alignment)
        {
            float x = slot.X;
            float y = slot.Y;
            switch (alignment)
            {
                case ContentAlignment.TopCenter:
                case ContentAlignment.MiddleCenter:
                case ContentAlignment.BottomCenter:
                    x += (slot.Width - size.Width) / 2f;
                    break;
                case ContentAlignment.TopRight:
                case ContentAlignment.MiddleRight:
                case ContentAlignment.BottomRight:
                    x += slot.Width - size.Width;
                    break;
            }

            switch (alignment)
            {
                case ContentAlignment.MiddleLeft:
                case ContentAlignment.MiddleCenter:
                case ContentAlignment.MiddleRight:
                    y += (slot.Height - size.Height) / 2f;
                    break;
                case ContentAlignment.BottomLeft:
                case ContentAlignment.BottomCenter:
                case ContentAlignment.BottomRight:
                    y += slot.Height - size.Height;
                    break;
            }

            return new PointF(x, y);
        }

        internal void RaiseLayoutUpdated()
        {
            EventHandler handler = this.LayoutUpdated;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }

            foreach (RadElement c in this.children)
            {
                c.RaiseLayoutUpdated();
            }
        }

        /// <summary>The element's rectangle in the coordinates of the hosting control.</summary>
        public Rectangle ControlBoundingRectangle
        {
            get
            {
                Rectangle b = this.Bounds;
                SizeF offset = this.PositionOffset;
                b.Offset((int)offset.Width, (int)offset.Height);
                if (this.parent != null)
                {
                    Point p = this.parent.ControlBoundingRectangle.Location;
                    b.Offset(p);
                }

                return b;
            }
        }

        public RadMatrix TotalTransform
        {
            get
            {
                RadMatrix m = RadMatrix.Identity;
                Rectangle b = this.Bounds;
                SizeF offset = this.PositionOffset;
                m.Translate(b.X + offset.Width, b.Y + offset.Height);
                SizeF scale = this.ScaleTransform;
                if (scale.Width != 1f || scale.Height != 1f)
                {
                    m.Scale(scale.Width, scale.Height);
                }

                if (this.parent != null)
                {
                    m.Multiply(this.parent.TotalTransform, MatrixOrder.Append);
                }

                return m;
            }
        }

        public Point PointToControl(Point point)
        {
            Rectangle r = this.ControlBoundingRectangle;
            return new Point(point.X + r.X, point.Y + r.Y);
        }

        public Point PointFromControl(Point point)
        {
            Rectangle r = this.ControlBoundingRectangle;
            return new Point(point.X - r.X, point.Y - r.Y);
        }

        public Point PointToScreen(Point point)
        {
            Point p = this.PointToControl(point);
            return this.elementTree != null && this.elementTree.Control != null ? this.elementTree.Control.PointToScreen(p) : p;
        }

        public Point PointFromScreen(Point point)
        {
            Point p = this.elementTree != null && this.elementTree.Control != null ? this.elementTree.Control.PointToClient(point) : point;
            return this.PointFromControl(p);
        }

        protected virtual void OnBoundsChanged(RadPropertyChangedEventArgs e)
        {
        }

        #endregion

        #region Painting

        public void Invalidate()
        {
            if (this.elementTree != null && this.elementTree.Control != null && this.elementTree.Control.IsHandleCreated)
            {
                this.elementTree.Control.Invalidate(this.ControlBoundingRectangle);
            }
        }

        public void InvalidateTransformations()
        {
            this.Invalidate();
        }

        /// <summary>Paints this element and its children; the graphics are moved to the element's own top-left corner.</summary>
        public void Paint(IGraphics graphics, Rectangle clipRectangle)
        {
            this.Paint(graphics, clipRectangle, 0f, new SizeF(1f, 1f), true);
        }

        public virtual void Paint(IGraphics graphics, Rectangle clipRectangle, float angle, SizeF scale, bool useRelativeTransformation)
        {
            if (this.Visibility != ElementVisibility.Visible || !this.IsInVisibleClipBounds(clipRectangle))
            {
                return;
            }

            Graphics g = graphics.UnderlayGraphics as Graphics;
            GraphicsState state = g != null ? g.Save() : null;
            try
            {
                Rectangle b = this.Bounds;
                SizeF offset = this.PositionOffset;
                SizeF ownScale = this.ScaleTransform;
                float ownAngle = this.AngleTransform;
                if (g != null)
                {
                    g.TranslateTransform(b.X + offset.Width, b.Y + offset.Height);
                    if (ownAngle != 0f)
                    {
                        float cx = this.UseCenteredAngleTransform ? b.Width / 2f : 0f;
                        float cy = this.UseCenteredAngleTransform ? b.Height / 2f : 0f;
                        g.TranslateTransform(cx, cy);
                        g.RotateTransform(ownAngle);
                        g.TranslateTransform(-cx, -cy);
                    }

                    if (ownScale.Width != 1f || ownScale.Height != 1f)
                    {
                        g.ScaleTransform(ownScale.Width, ownScale.Height);
                    }

                    if (this.ClipDrawing)
                    {
                        g.IntersectClip(new Rectangle(Point.Empty, b.Size));
                    }
                }

                SizeF totalScale = new SizeF(scale.Width * ownScale.Width, scale.Height * ownScale.Height);
                float totalAngle = angle + ownAngle;
                this.PrePaintElement(graphics);
                if (this.ShouldPaint)
                {
                    this.PaintElement(graphics, totalAngle, totalScale);
                }

                // The clip is not mapped through a scale or turn, so a transformed element's children are not culled by it.
                bool transformed = ownAngle != 0f || ownScale != new SizeF(1f, 1f);
                this.PaintChildren(graphics, transformed ? Rectangle.Empty : clipRectangle, totalAngle, totalScale, useRelativeTransformation);
                this.PostPaintChildren(graphics, clipRectangle, totalAngle, totalScale);
            }
            finally
            {
                if (g != null)
                {
                    g.Restore(state);
                }
            }
        }

        protected virtual void PrePaintElement(IGraphics graphics) { }

        protected virtual void PaintElement(IGraphics graphics, float angle, SizeF scale) { }

        protected virtual void PaintChildren(IGraphics graphics, Rectangle clipRectangle, float angle, SizeF scale, bool useRelativeTransformation)
        {
            List<RadElement> ordered = new List<RadElement>(this.children);
            StableSortByZIndex(ordered);
            foreach (RadElement child in ordered)
            {
                child.Paint(graphics, clipRectangle, angle, scale, useRelativeTransformation);
            }
        }

        protected virtual void PostPaintChildren(IGraphics graphics, Rectangle clipRectange, float angle, SizeF scale) { }

        protected virtual bool IsInVisibleClipBounds(Rectangle clipRectangle)
        {
            return clipRectangle.IsEmpty || clipRectangle.IntersectsWith(this.ControlBoundingRectangle) || this.ScaleTransform != new SizeF(1f, 1f) || this.AngleTransform != 0f;
        }

        private static void StableSortByZIndex(List<RadElement> list)
        {
            for (int i = 1; i < list.Count; i++)
            {
                RadElement item = list[i];
                int j = i - 1;
                while (j >= 0 && list[j].ZIndex > item.ZIndex)
                {
                    list[j + 1] = list[j];
                    j--;
                }

                list[j + 1] = item;
            }
        }

        /// <summary>Draws the element and its children into a bitmap of its size.</summary>
        public Bitmap GetAsBitmapEx(Color backColor, float totalAngle, SizeF totalScale)
        {
            Size size = this.Size;
            Bitmap bitmap = new Bitmap(Math.Max(1, (int)(size.Width * totalScale.Width)), Math.Max(1, (int)(size.Height * totalScale.Height)));
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                g.Clear(backColor);
                g.ScaleTransform(totalScale.Width, totalScale.Height);
                Rectangle b = this.Bounds;
                g.TranslateTransform(-b.X, -b.Y);
                this.Paint(new RadGdiGraphics(g), Rectangle.Empty, totalAngle, totalScale, true);
            }

            return bitmap;
        }

        #endregion

        #region Input

        /// <summary>True when the point (control coordinates) falls on this element.</summary>
        public virtual bool HitTest(Point point)
        {
            return this.ControlBoundingRectangle.Contains(point);
        }

        public bool Focus()
        {
            if (this.elementTree == null)
            {
                return false;
            }

            this.elementTree.Behavior.SetFocusedElement(this);
            return true;
        }

        internal void SetFocused(bool focused)
        {
            this.SetValue(IsFocusedProperty, focused);
            if (focused)
            {
                this.OnGotFocus(EventArgs.Empty);
            }
            else
            {
                this.OnLostFocus(EventArgs.Empty);
            }
        }

        internal void SetMouseOver(bool value)
        {
            this.SetValue(IsMouseOverProperty, value);
            this.SetValue(ContainsMouseProperty, value);
            if (value)
            {
                this.OnMouseEnter(EventArgs.Empty);
            }
            else
            {
                this.OnMouseLeave(EventArgs.Empty);
            }
        }

        internal void SetMouseDown(bool value)
        {
            this.SetValue(IsMouseDownProperty, value);
        }

        public void CallDoMouseDown(MouseEventArgs e) { this.OnMouseDown(e); }
        public void CallDoMouseUp(MouseEventArgs e) { this.OnMouseUp(e); }
        public void CallDoMouseMove(MouseEventArgs e) { this.OnMouseMove(e); }
        public void CallDoMouseWheel(MouseEventArgs e) { this.OnMouseWheel(e); }
        public void CallDoClick(EventArgs e) { this.OnClick(e); }
        public void CallDoDoubleClick(EventArgs e) { this.OnDoubleClick(e); }

        protected virtual void OnMouseDown(MouseEventArgs e)
        {
            MouseEventHandler h = this.MouseDown;
            if (h != null) { h(this, e); }
            this.BubbleMouse(e, MouseDownEvent);
        }

        protected virtual void OnMouseUp(MouseEventArgs e)
        {
            MouseEventHandler h = this.MouseUp;
            if (h != null) { h(this, e); }
            this.BubbleMouse(e, MouseUpEvent);
        }

        protected virtual void OnMouseMove(MouseEventArgs e)
        {
            MouseEventHandler h = this.MouseMove;
            if (h != null) { h(this, e); }
        }

        protected virtual void OnMouseWheel(MouseEventArgs e)
        {
            MouseEventHandler h = this.MouseWheel;
            if (h != null) { h(this, e); }
        }

        protected virtual void OnMouseEnter(EventArgs e)
        {
            EventHandler h = this.MouseEnter;
            if (h != null) { h(this, e); }
        }

        protected virtual void OnMouseLeave(EventArgs e)
        {
            EventHandler h = this.MouseLeave;
            if (h != null) { h(this, e); }
        }

        protected virtual void OnMouseHover(EventArgs e)
        {
            EventHandler h = this.MouseHover;
            if (h != null) { h(this, e); }
        }

        protected virtual void OnClick(EventArgs e)
        {
            EventHandler h = this.Click;
            if (h != null) { h(this, e); }
            this.BubbleMouse(e, MouseClickedEvent);
        }

        protected virtual void OnDoubleClick(EventArgs e)
        {
            EventHandler h = this.DoubleClick;
            if (h != null) { h(this, e); }
        }

        protected virtual void OnGotFocus(EventArgs e)
        {
            EventHandler h = this.GotFocus;
            if (h != null) { h(this, e); }
        }

        protected virtual void OnLostFocus(EventArgs e)
        {
            EventHandler h = this.LostFocus;
            if (h != null) { h(this, e); }
        }

        private void BubbleMouse(EventArgs e, RoutedEvent routedEvent)
        {
            if (this.parent != null)
            {
                this.parent.RaiseBubbleEvent(this, new RoutedEventArgs(e, routedEvent));
            }
        }

        /// <summary>Sends a routed event up the parents until one cancels it.</summary>
        public void RaiseBubbleEvent(RadElement sender, RoutedEventArgs args)
        {
            for (RadElement e = this; e != null && !args.Canceled; e = e.parent)
            {
                e.OnBubbleEvent(sender, args);
            }
        }

        protected virtual void OnBubbleEvent(RadElement sender, RoutedEventArgs args) { }

        #endregion

        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            if (e.Property == BoundsProperty)
            {
                Rectangle oldBounds = (Rectangle)e.OldValue;
                Rectangle newBounds = (Rectangle)e.NewValue;
                this.OnBoundsChanged(e);
                if (oldBounds.Size != newBounds.Size)
                {
                    this.arrangeValid = false;
                }
            }

            RadElementPropertyMetadata metadata = e.Metadata as RadElementPropertyMetadata;
            if (metadata != null)
            {
                ElementPropertyOptions o = metadata.Options;
                if ((o & (ElementPropertyOptions.AffectsMeasure | ElementPropertyOptions.AffectsLayout | ElementPropertyOptions.InvalidatesLayout)) != 0)
                {
                    this.InvalidateMeasure();
                }

                if ((o & ElementPropertyOptions.AffectsArrange) != 0)
                {
                    this.InvalidateArrange();
                }

                if (this.parent != null && (o & ElementPropertyOptions.AffectsParentMeasure) != 0)
                {
                    this.parent.InvalidateMeasure();
                }

                if (this.parent != null && (o & ElementPropertyOptions.AffectsParentArrange) != 0)
                {
                    this.parent.InvalidateArrange();
                }

                if ((o & ElementPropertyOptions.AffectsDisplay) != 0 && this.elementTree != null && this.elementTree.Control != null)
                {
                    this.elementTree.Control.Invalidate();
                }
            }

            if (e.Property == VisibilityProperty)
            {
                EventHandler h = this.VisibilityChanged;
                if (h != null) { h(this, EventArgs.Empty); }
            }
            else if (e.Property == EnabledProperty)
            {
                EventHandler h = this.EnabledChanged;
                if (h != null) { h(this, EventArgs.Empty); }
            }

            base.OnPropertyChanged(e);
        }

        protected override void DisposeManagedResources()
        {
            foreach (RadElement child in this.children.ToArray())
            {
                child.Dispose();
            }

            base.DisposeManagedResources();
        }

        public override string ToString()
        {
            return string.IsNullOrEmpty(this.name) ? this.GetType().Name : this.GetType().Name + " " + this.name;
        }
    }

    public enum ItemsChangeOperation
    {
        Inserted,
        Inserting,
        Removed,
        Removing,
        Set,
        Setting,
        Cleared,
        Clearing,
        Sorted,
        Sorting,
        BatchInsert
    }

    public class ChildrenChangedEventArgs : EventArgs
    {
        public ChildrenChangedEventArgs(RadElement child, ItemsChangeOperation changeOperation)
        {
            this.Child = child;
            this.ChangeOperation = changeOperation;
        }

        public RadElement Child { get; private set; }
        public ItemsChangeOperation ChangeOperation { get; private set; }
    }

    public delegate void ChildrenChangedEventHandler(object sender, ChildrenChangedEventArgs e);

    /// <summary>The children of an element: adding sets the parent and tree, removing clears them.</summary>
    public class RadElementCollection : Collection<RadElement>
    {
        private readonly RadElement owner;

        public RadElementCollection(RadElement owner)
        {
            this.owner = owner;
        }

        public RadElement Owner { get { return this.owner; } }

        public RadElement[] ToArray()
        {
            RadElement[] result = new RadElement[this.Count];
            this.CopyTo(result, 0);
            return result;
        }

        public void AddRange(params RadElement[] elements)
        {
            foreach (RadElement e in elements)
            {
                this.Add(e);
            }
        }

        public void Move(int oldIndex, int newIndex)
        {
            RadElement e = this[oldIndex];
            base.RemoveItem(oldIndex);
            base.InsertItem(newIndex, e);
            this.owner.OnChildrenChanged(e, ItemsChangeOperation.Set);
        }

        protected override void InsertItem(int index, RadElement item)
        {
            if (item.Parent != null && item.Parent != this.owner)
            {
                item.Parent.Children.Remove(item);
            }

            base.InsertItem(index, item);
            item.SetParent(this.owner);
            this.owner.OnChildrenChanged(item, ItemsChangeOperation.Inserted);
        }

        protected override void RemoveItem(int index)
        {
            RadElement item = this[index];
            base.RemoveItem(index);
            item.SetParent(null);
            this.owner.OnChildrenChanged(item, ItemsChangeOperation.Removed);
        }

        protected override void SetItem(int index, RadElement item)
        {
            RadElement old = this[index];
            base.SetItem(index, item);
            old.SetParent(null);
            item.SetParent(this.owner);
            this.owner.OnChildrenChanged(item, ItemsChangeOperation.Set);
        }

        protected override void ClearItems()
        {
            // Clearing an empty collection changes nothing, so it lays nothing out again.
            if (this.Count == 0)
            {
                return;
            }

            RadElement[] items = this.ToArray();
            base.ClearItems();
            foreach (RadElement item in items)
            {
                item.SetParent(null);
            }

            this.owner.OnChildrenChanged(null, ItemsChangeOperation.Cleared);
        }
    }

    /// <summary>An element with colours and a font, inherited from the parent until set.</summary>
    public class VisualElement : RadElement
    {
        public static readonly RadProperty BackColorProperty = RadProperty.Register("BackColor", typeof(Color), typeof(VisualElement), new RadElementPropertyMetadata(Color.Empty, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty ForeColorProperty = RadProperty.Register("ForeColor", typeof(Color), typeof(VisualElement), new RadElementPropertyMetadata(Color.Empty, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty FontProperty = RadProperty.Register("Font", typeof(Font), typeof(VisualElement), new RadElementPropertyMetadata(null, ElementPropertyOptions.AffectsLayout | ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty OpacityProperty = RadProperty.Register("Opacity", typeof(double), typeof(VisualElement), new RadElementPropertyMetadata(1.0, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty SmoothingModeProperty = RadProperty.Register("SmoothingMode", typeof(SmoothingMode), typeof(VisualElement), new RadElementPropertyMetadata(SmoothingMode.Default, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty TextProperty = RadProperty.Register("Text", typeof(string), typeof(VisualElement), new RadElementPropertyMetadata(string.Empty, ElementPropertyOptions.AffectsMeasure | ElementPropertyOptions.AffectsDisplay));

        /// <summary>The element's text (elements that draw text override it).</summary>
        public virtual string Text
        {
            get { return (string)this.GetValue(TextProperty); }
            set { this.SetValue(TextProperty, value); }
        }

        public virtual Color BackColor
        {
            get { return (Color)this.GetValue(BackColorProperty); }
            set { this.SetValue(BackColorProperty, value); }
        }

        public virtual Color ForeColor
        {
            get
            {
                Color c = (Color)this.GetValue(ForeColorProperty);
                if (c.IsEmpty && this.GetValueSource(ForeColorProperty) != ValueSource.Local)
                {
                    VisualElement p = this.Parent as VisualElement;
                    if (p != null)
                    {
                        return p.ForeColor;
                    }

                    return this.ElementTree != null && this.ElementTree.Control != null ? this.ElementTree.Control.ForeColor : SystemColors.ControlText;
                }

                return c;
            }
            set { this.SetValue(ForeColorProperty, value); }
        }

        public virtual Font Font
        {
            get
            {
                Font f = (Font)this.GetValue(FontProperty);
                if (f == null)
                {
                    VisualElement p = this.Parent as VisualElement;
                    if (p != null)
                    {
                        return p.Font;
                    }

                    return this.ElementTree != null && this.ElementTree.Control != null ? this.ElementTree.Control.Font : Control.DefaultFont;
                }

                return f;
            }
            set { this.SetValue(FontProperty, value); }
        }

        public double Opacity
        {
            get { return (double)this.GetValue(OpacityProperty); }
            set { this.SetValue(OpacityProperty, value); }
        }

        public SmoothingMode SmoothingMode
        {
            get { return (SmoothingMode)this.GetValue(SmoothingModeProperty); }
            set { this.SetValue(SmoothingModeProperty, value); }
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            Graphics g = graphics.UnderlayGraphics as Graphics;
            if (g != null)
            {
                g.SmoothingMode = this.SmoothingMode;
            }
        }
    }

    /// <summary>The root of a control's element tree; it fills the control.</summary>
    public class RootRadElement : VisualElement
    {
        public bool ApplyShapeToControl { get; set; }

        /// <summary>The bounds of the hosting control as the designer last saw them.</summary>
        public Rectangle ControlBounds { get; set; }

        public ElementShape Shape { get; set; }

        public RadControl Control
        {
            get { return this.ElementTree == null ? null : this.ElementTree.Control as RadControl; }
        }
    }
}
