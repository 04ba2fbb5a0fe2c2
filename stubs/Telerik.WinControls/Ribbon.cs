// Stands in for the Telerik WinForms ribbon (Telerik.WinControls.UI): RadRibbonBar, RadRibbonBarElement, its caption
// with the system buttons, the application (File) button, RibbonTabStripElement, RibbonTab, RadRibbonBarGroup,
// RadRibbonBarButtonGroup, ContextualTabGroup and the backstage view. The ribbon is a RadControl docked at the top:
// the tab row selects a tab, whose groups of buttons, drop-downs and button groups show in the content area below;
// the elements paint and take clicks as elements. Themes apply nothing beyond this drawing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.Paint;
using Telerik.WinControls.Primitives;

namespace Telerik.WinControls
{
    public class CollectionChangedEventArgs : EventArgs
    {
        public CollectionChangedEventArgs(object target, int index, ItemsChangeOperation operation)
        {
            this.Target = target;
            this.Index = index;
            this.Operation = operation;
        }

        public object Target { get; private set; }
        public int Index { get; private set; }
        public ItemsChangeOperation Operation { get; private set; }
    }

    public delegate void CollectionChangedEventHandler(CollectionBase sender, CollectionChangedEventArgs e);
}

namespace Telerik.WinControls.UI
{
    public enum ApplicationMenuStyle
    {
        ApplicationMenu,
        BackstageView
    }

    public enum DropDownButtonArrowPosition
    {
        Right,
        Left,
        Top,
        Bottom
    }

    /// <summary>The tab shapes of the designer: kept so forms that declare them load.</summary>
    public class OfficeShape : ElementShape
    {
        public OfficeShape() { }
        public OfficeShape(IContainer container) { container.Add(new ShapeComponent()); }

        public bool RightToLeft { get; set; }

        /// <summary>
        /// The stub draws a plain rounded rectangle of radius 4, and RightToLeft never changes the
        /// path. Telerik's OfficeShape traces the Office tab outline instead and mirrors it for
        /// right-to-left layouts.
        /// </summary>
        public override System.Drawing.Drawing2D.GraphicsPath CreatePath(Rectangle bounds)
        {
            return new RoundRectShape(4).CreatePath(bounds);
        }
    }

    public class TabOffice12Shape : ElementShape
    {
        public TabOffice12Shape() { }
        public TabOffice12Shape(IContainer container) { container.Add(new ShapeComponent()); }

        public override System.Drawing.Drawing2D.GraphicsPath CreatePath(Rectangle bounds)
        {
            // The stub draws a plain rounded rectangle of radius 3 rather than the Office 2007 tab
            // outline that Telerik's TabOffice12Shape traces.
            return new RoundRectShape(3).CreatePath(bounds);
        }
    }

    internal sealed class ShapeComponent : Component
    {
    }

    /// <summary>A tab of the ribbon; its Items are the groups shown while it is selected.</summary>
    public class RibbonTab : RadPageViewStripItem
    {
        private RadItemOwnerCollection items;
        private StackLayoutElement contentLayout;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.contentLayout = new StackLayoutElement();
            this.contentLayout.Orientation = Orientation.Horizontal;
            this.contentLayout.ElementSpacing = 2;
            this.contentLayout.StretchHorizontally = false;
            this.contentLayout.Alignment = ContentAlignment.TopLeft;
            this.contentLayout.Padding = new Padding(2, 2, 2, 2);
            this.items = new RadItemOwnerCollection(this.contentLayout);
        }

        public RibbonTab() { }

        public RibbonTab(string text) { this.Text = text; }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public virtual RadItemOwnerCollection Items { get { return this.items; } }

        internal StackLayoutElement ContentLayout { get { return this.contentLayout; } }

        internal ContextualTabGroup ContextualGroup { get; set; }

        protected internal virtual bool CanBeAddedToContextualGroup { get { return true; } }

        /// <summary>Selecting a tab shows its groups.</summary>
        public new bool IsSelected
        {
            get { return base.IsSelected; }
            set
            {
                RadPageViewElement owner = this.Owner;
                if (value && owner != null)
                {
                    owner.SelectItem(this);
                }
                else if (!value && owner != null && owner.SelectedItem == this)
                {
                    owner.SelectItem(null);
                }
            }
        }

        /// <summary>Hidden while its contextual group is hidden.</summary>
        internal bool IsShown
        {
            get
            {
                return this.Visibility == ElementVisibility.Visible
                    && (this.ContextualGroup == null || this.ContextualGroup.Visibility == ElementVisibility.Visible);
            }
        }

        private bool HiddenByGroup
        {
            get { return this.ContextualGroup != null && this.ContextualGroup.Visibility != ElementVisibility.Visible; }
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            return this.HiddenByGroup ? SizeF.Empty : base.MeasureOverride(availableSize);
        }

        public override bool HitTest(Point point)
        {
            return !this.HiddenByGroup && base.HitTest(point);
        }

        public override void Paint(IGraphics graphics, Rectangle clipRectangle, float angle, SizeF scale, bool useRelativeTransformation)
        {
            if (!this.HiddenByGroup)
            {
                base.Paint(graphics, clipRectangle, angle, scale, useRelativeTransformation);
            }
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            RadRibbonBar ribbon = this.ElementTree == null ? null : this.ElementTree.Control as RadRibbonBar;
            if (ribbon != null)
            {
                ribbon.Expanded = !ribbon.Expanded;
            }
        }
    }

    /// <summary>A group of a ribbon tab: its items in a row above its caption, with an optional dialog button.</summary>
    public class RadRibbonBarGroup : RadItem
    {
        private RadItemOwnerCollection items;
        private FillPrimitive bodyFill;
        private BorderPrimitive groupBorder;
        private LightVisualElement captionElement;
        private FillPrimitive captionFill;
        private RadButtonElement dialogButton;
        private StackLayoutElement itemsLayout;

        public event EventHandler DialogButtonClick;

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.StretchHorizontally = false;
            this.StretchVertically = true;
            this.Margin = new Padding(1, 0, 1, 0);
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.bodyFill = new FillPrimitive();
            this.bodyFill.ZIndex = -2;
            this.groupBorder = new BorderPrimitive();
            this.groupBorder.BoxStyle = BorderBoxStyle.FourBorders;
            this.groupBorder.LeftWidth = 0;
            this.groupBorder.TopWidth = 0;
            this.groupBorder.BottomWidth = 0;
            this.groupBorder.RightWidth = 1;
            this.groupBorder.RightColor = SystemColors.ControlDark;
            this.groupBorder.ForeColor = Color.Transparent;

            // The dialog button sits four levels under the group: group > caption > layout > holder > button.
            this.captionElement = new LightVisualElement();
            this.captionElement.TextAlignment = ContentAlignment.MiddleCenter;
            this.captionElement.ShouldHandleMouseInput = false;
            this.captionFill = new FillPrimitive();
            this.captionFill.ZIndex = -1;
            StackLayoutElement captionLayout = new StackLayoutElement();
            captionLayout.StretchHorizontally = false;
            captionLayout.Alignment = ContentAlignment.MiddleRight;
            LightVisualElement holder = new LightVisualElement();
            this.dialogButton = new RadButtonElement();
            this.dialogButton.Text = "\u2198";
            this.dialogButton.Padding = new Padding(1);
            this.dialogButton.Visibility = ElementVisibility.Collapsed;
            this.dialogButton.Click += (s, e) =>
            {
                EventHandler h = this.DialogButtonClick;
                if (h != null) { h(s, e); }
            };
            holder.Children.Add(this.dialogButton);
            captionLayout.Children.Add(holder);
            this.captionElement.Children.Add(this.captionFill);
            this.captionElement.Children.Add(captionLayout);

            this.itemsLayout = new StackLayoutElement();
            this.itemsLayout.Orientation = Orientation.Horizontal;
            this.itemsLayout.ElementSpacing = 2;
            this.itemsLayout.StretchHorizontally = false;
            // The items take the group's height (a large button shows its image above its text).
            this.itemsLayout.StretchVertically = true;
            this.itemsLayout.Alignment = ContentAlignment.TopCenter;
            this.itemsLayout.Padding = new Padding(3, 2, 3, 0);
            this.items = new RadItemOwnerCollection(this.itemsLayout);

            this.Children.Add(this.bodyFill);
            this.Children.Add(this.groupBorder);
            this.Children.Add(this.captionElement);
            this.Children.Add(this.itemsLayout);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RadItemOwnerCollection Items { get { return this.items; } }

        public FillPrimitive BodyFill { get { return this.bodyFill; } }

        public BorderPrimitive GroupBorder { get { return this.groupBorder; } }

        public FillPrimitive CaptionFill { get { return this.captionFill; } }

        public RadButtonElement DialogButton { get { return this.dialogButton; } }

        public bool ShowDialogButton
        {
            get { return this.dialogButton.Visibility == ElementVisibility.Visible; }
            set { this.dialogButton.Visibility = value ? ElementVisibility.Visible : ElementVisibility.Collapsed; }
        }

        /// <summary>
        /// CollapsedImage and CollapsingPriority are only stored here, so a group never collapses.
        /// Telerik's ribbon collapses groups into a single drop-down button that shows
        /// CollapsedImage when a tab runs out of width, choosing the groups by CollapsingPriority.
        /// </summary>
        public Image CollapsedImage { get; set; }

        public int CollapsingPriority { get; set; }

        public Orientation Orientation
        {
            get { return this.itemsLayout.Orientation; }
            set { this.itemsLayout.Orientation = value; }
        }

        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if (e.Property == TextProperty && this.captionElement != null)
            {
                this.captionElement.Text = this.Text;
            }
        }

        private const int CaptionHeight = 18;

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            SizeF itemsArea = new SizeF(float.PositiveInfinity, Math.Max(0, availableSize.Height - CaptionHeight));
            this.itemsLayout.Measure(itemsArea);
            this.captionElement.Measure(new SizeF(float.PositiveInfinity, CaptionHeight));
            this.bodyFill.Measure(availableSize);
            this.groupBorder.Measure(availableSize);
            float width = Math.Max(this.itemsLayout.DesiredSize.Width, this.captionElement.DesiredSize.Width + (this.ShowDialogButton ? 16 : 0)) + 6;
            return new SizeF(width, this.itemsLayout.DesiredSize.Height + CaptionHeight);
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            RectangleF full = new RectangleF(PointF.Empty, finalSize);
            this.bodyFill.Arrange(full);
            this.groupBorder.Arrange(full);
            this.itemsLayout.Arrange(new RectangleF(0, 0, finalSize.Width, Math.Max(0, finalSize.Height - CaptionHeight)));
            this.captionElement.Arrange(new RectangleF(0, Math.Max(0, finalSize.Height - CaptionHeight), finalSize.Width, CaptionHeight));
            return finalSize;
        }
    }

    /// <summary>A small stack of items (buttons, drop-down lists) inside a ribbon group.</summary>
    public class RadRibbonBarButtonGroup : RadItem
    {
        private StackLayoutElement layout;
        private RadItemOwnerCollection items;

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.StretchHorizontally = false;
            this.StretchVertically = false;
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.layout = new StackLayoutElement();
            this.layout.Orientation = Orientation.Horizontal;
            this.layout.StretchHorizontally = false;
            this.layout.StretchVertically = false;
            this.items = new RadItemOwnerCollection(this.layout);
            this.Children.Add(this.layout);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RadItemOwnerCollection Items { get { return this.items; } }

        public Orientation Orientation
        {
            get { return this.layout.Orientation; }
            set { this.layout.Orientation = value; }
        }

        /// <summary>
        /// ShowBorder and ShowBackColor are only stored. Nothing in this stub draws a border or
        /// background fill for the button group, which Telerik's button group does when these are
        /// set.
        /// </summary>
        public bool ShowBorder { get; set; }

        public bool ShowBackColor { get; set; }
    }

    /// <summary>A group of tabs shown only for a context; its header sits above its tabs.</summary>
    public class ContextualTabGroup : RadItem
    {
        private readonly RadItemCollection tabItems = new TabItemsCollection();
        private FillPrimitive fill;
        private BorderPrimitive border;
        private TextPrimitive textPrimitive;

        public ContextualTabGroup()
        {
            ((TabItemsCollection)this.tabItems).Group = this;
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.fill = new FillPrimitive();
            this.border = new BorderPrimitive();
            this.border.ForeColor = Color.Transparent;
            this.textPrimitive = new TextPrimitive();
            this.textPrimitive.TextAlignment = ContentAlignment.MiddleCenter;
            this.Children.Add(this.fill);
            this.Children.Add(this.border);
            this.Children.Add(this.textPrimitive);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RadItemCollection TabItems { get { return this.tabItems; } }

        /// <summary>
        /// BaseColor is only stored here, so neither the header nor its tabs are tinted with it.
        /// Telerik's contextual groups take their colour from it.
        /// </summary>
        public Color BaseColor { get; set; }

        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if (e.Property == TextProperty && this.textPrimitive != null)
            {
                this.textPrimitive.Text = this.Text;
            }
            else if (e.Property == VisibilityProperty)
            {
                // Showing or hiding the group shows or hides its tabs.
                foreach (RadItem tab in this.tabItems)
                {
                    tab.Visibility = this.Visibility;
                    tab.InvalidateMeasure();
                }

                RadElement strip = this.Parent;
                if (strip != null)
                {
                    strip.InvalidateMeasure(true);
                }

                if (this.ElementTree != null && this.ElementTree.Control != null)
                {
                    this.ElementTree.Control.PerformLayout();
                    this.ElementTree.Control.Invalidate();
                }
            }
        }

        /// <summary>A group whose tabs are all hidden has no header to draw.</summary>
        public override void Paint(IGraphics graphics, Rectangle clipRectangle, float angle, SizeF scale, bool useRelativeTransformation)
        {
            if (this.Size.Width > 0 && this.Size.Height > 0)
            {
                base.Paint(graphics, clipRectangle, angle, scale, useRelativeTransformation);
            }
        }

        private sealed class TabItemsCollection : RadItemCollection
        {
            public ContextualTabGroup Group { get; set; }

            internal override void OnItemInserted(int index, RadItem item)
            {
                RibbonTab tab = item as RibbonTab;
                if (tab != null)
                {
                    tab.ContextualGroup = this.Group;
                    tab.InvalidateMeasure();
                }
            }

            internal override void OnItemRemoved(RadItem item)
            {
                RibbonTab tab = item as RibbonTab;
                if (tab != null && tab.ContextualGroup == this.Group)
                {
                    tab.ContextualGroup = null;
                }
            }
        }
    }

    /// <summary>The command tabs of a ribbon; adding or removing one shows or drops it in the tab strip.</summary>
    public class RibbonTabCollection : CollectionBase, IEnumerable<RibbonTab>
    {
        private readonly RadRibbonBarElement owner;

        internal RibbonTabCollection(RadRibbonBarElement owner)
        {
            this.owner = owner;
        }

        public event CollectionChangedEventHandler CollectionChanged;

        public RadItem this[int index]
        {
            get { return (RadItem)this.List[index]; }
        }

        public void Add(RadItem tab) { this.List.Add(tab); }

        public void AddRange(params RadItem[] tabs)
        {
            foreach (RadItem t in tabs)
            {
                this.Add(t);
            }
        }

        public void Insert(int index, RadItem tab) { this.List.Insert(index, tab); }

        public void Remove(RadItem tab) { this.List.Remove(tab); }

        public bool Contains(RadItem tab) { return this.List.Contains(tab); }

        public int IndexOf(RadItem tab) { return this.List.IndexOf(tab); }

        protected override void OnValidate(object value)
        {
            if (!(value is RibbonTab))
            {
                throw new ArgumentException("Only ribbon tabs can be command tabs.", "value");
            }
        }

        protected override void OnInsertComplete(int index, object value)
        {
            this.owner.TabStripElement.InsertItem(index, (RibbonTab)value);
            this.Raise(value, index, ItemsChangeOperation.Inserted);
            if (this.owner.TabStripElement.SelectedItem == null && ((RibbonTab)value).IsShown)
            {
                this.owner.TabStripElement.SelectItem((RibbonTab)value);
            }
        }

        protected override void OnRemoveComplete(int index, object value)
        {
            this.owner.TabStripElement.RemoveItem((RibbonTab)value);
            this.Raise(value, index, ItemsChangeOperation.Removed);
        }

        private List<RibbonTab> clearing;

        protected override void OnClear()
        {
            this.clearing = new List<RibbonTab>();
            foreach (RibbonTab t in this.List)
            {
                this.clearing.Add(t);
                this.owner.TabStripElement.RemoveItem(t);
            }
        }

        /// <summary>Clearing reports each removed tab, so every CollectionChanged carries its tab.</summary>
        protected override void OnClearComplete()
        {
            List<RibbonTab> removed = this.clearing ?? new List<RibbonTab>();
            this.clearing = null;
            for (int i = 0; i < removed.Count; i++)
            {
                this.Raise(removed[i], i, ItemsChangeOperation.Removed);
            }
        }

        private void Raise(object target, int index, ItemsChangeOperation operation)
        {
            CollectionChangedEventHandler h = this.CollectionChanged;
            if (h != null)
            {
                h(this, new CollectionChangedEventArgs(target, index, operation));
            }
        }

        public new IEnumerator<RibbonTab> GetEnumerator()
        {
            foreach (RibbonTab t in this.List)
            {
                yield return t;
            }
        }
    }

    /// <summary>The tab strip of the ribbon: the tabs in a row and the selected tab's groups in the content area.</summary>
    public class RibbonTabStripElement : RadPageViewStripElement
    {
        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.StripButtons = StripViewButtons.None;
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.ItemContainer.ButtonsPanel.Visibility = ElementVisibility.Collapsed;

            // The tab row shows the ribbon control's own background (BackColor / BackgroundImage).
            this.ItemContainer.BackColor = Color.Empty;
            this.ContentArea.BackColor = SystemColors.Window;
        }

        /// <summary>The tabs in the strip, in order.</summary>
        public IList<RadItem> TabItems
        {
            get
            {
                List<RadItem> result = new List<RadItem>();
                foreach (RadPageViewItem item in this.Items)
                {
                    result.Add(item);
                }

                return result;
            }
        }

        internal bool ContentVisible { get; set; } = true;

        protected override void OnItemSelected(RadPageViewItem previous, RadPageViewItem selected)
        {
            base.OnItemSelected(previous, selected);
            this.ContentArea.Children.Clear();
            RibbonTab tab = selected as RibbonTab;
            if (tab != null)
            {
                this.ContentArea.Children.Add(tab.ContentLayout);
            }
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            SizeF result = base.ArrangeOverride(finalSize);
            this.ContentArea.Visibility = this.ContentVisible ? ElementVisibility.Visible : ElementVisibility.Hidden;
            return result;
        }
    }

    /// <summary>The caption row of the ribbon: the caption text and the form's minimise, maximise and close buttons.</summary>
    public class RadRibbonBarCaption : LightVisualElement
    {
        private StackLayoutElement systemButtons;
        private RadButtonElement minimizeButton;
        private RadButtonElement maximizeButton;
        private RadButtonElement closeButton;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.TextAlignment = ContentAlignment.MiddleCenter;
            this.systemButtons = new StackLayoutElement();
            this.systemButtons.Alignment = ContentAlignment.TopRight;
            this.systemButtons.StretchHorizontally = false;
            this.minimizeButton = new RadButtonElement { Text = "\u2013" };
            this.maximizeButton = new RadButtonElement { Text = "\u25A1" };
            this.closeButton = new RadButtonElement { Text = "\u00D7" };
            this.minimizeButton.Click += (s, e) => this.WithForm(f => f.WindowState = FormWindowState.Minimized);
            this.maximizeButton.Click += (s, e) => this.WithForm(f => f.WindowState = f.WindowState == FormWindowState.Maximized ? FormWindowState.Normal : FormWindowState.Maximized);
            this.closeButton.Click += (s, e) => this.WithForm(f => f.Close());
            this.systemButtons.Children.Add(this.minimizeButton);
            this.systemButtons.Children.Add(this.maximizeButton);
            this.systemButtons.Children.Add(this.closeButton);
            this.Children.Add(this.systemButtons);
        }

        public RadButtonElement MinimizeButton { get { return this.minimizeButton; } }

        public RadButtonElement MaximizeButton { get { return this.maximizeButton; } }

        public RadButtonElement CloseButton { get { return this.closeButton; } }

        public StackLayoutElement SystemButtons { get { return this.systemButtons; } }

        private Point dragStart;
        private Point formStart;

        /// <summary>The caption moves its form when dragged, and a double click maximises or restores it.</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button == MouseButtons.Left)
            {
                this.WithForm(f =>
                {
                    this.dragStart = Control.MousePosition;
                    this.formStart = f.Location;
                    this.Capture = true;
                });
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (this.Capture && (Control.MouseButtons & MouseButtons.Left) != 0)
            {
                Point now = Control.MousePosition;
                this.WithForm(f =>
                {
                    if (f.WindowState == FormWindowState.Normal)
                    {
                        f.Location = new Point(this.formStart.X + now.X - this.dragStart.X, this.formStart.Y + now.Y - this.dragStart.Y);
                    }
                });
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            this.Capture = false;
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            this.WithForm(f => f.WindowState = f.WindowState == FormWindowState.Maximized ? FormWindowState.Normal : FormWindowState.Maximized);
        }

        private void WithForm(Action<Form> action)
        {
            Control c = this.ElementTree == null ? null : this.ElementTree.Control;
            Form f = c == null ? null : c.FindForm();
            if (f != null)
            {
                action(f);
            }
        }
    }

    /// <summary>The application (File) button at the left of the tab row.</summary>
    public class RadApplicationMenuButtonElement : RadDropDownButtonElement
    {
        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.Text = "File";
            this.StretchHorizontally = false;
            this.DisplayStyle = DisplayStyle.ImageAndText;
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.Padding = new Padding(8, 2, 8, 2);
            this.ArrowButton.Visibility = ElementVisibility.Collapsed;
        }

        protected override bool OpensOnClick(EventArgs e)
        {
            return this.Items.Count > 0;
        }
    }

    /// <summary>The ribbon's main element: caption, tab row with the application and expand buttons, content area.</summary>
    public class RadRibbonBarElement : LightVisualElement
    {
        private RadRibbonBarCaption caption;
        private RibbonTabStripElement tabStrip;
        private RadApplicationMenuButtonElement applicationButton;
        private RadButtonElement expandButton;
        private RibbonTabCollection commandTabs;
        private RadItemOwnerCollection contextualTabGroups;
        private bool expanded = true;

        internal const int CaptionHeight = 26;
        internal const int TabRowHeight = 26;
        internal const int ContentHeight = 100;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.caption = new RadRibbonBarCaption();
            this.tabStrip = new RibbonTabStripElement();
            this.applicationButton = new RadApplicationMenuButtonElement();
            this.expandButton = new RadButtonElement();
            this.expandButton.Text = "\u02C4";
            this.expandButton.StretchHorizontally = false;
            this.expandButton.Click += (s, e) => this.Expanded = !this.Expanded;
            this.commandTabs = new RibbonTabCollection(this);
            this.contextualTabGroups = new RadItemOwnerCollection(this);
            this.Children.Add(this.tabStrip);
            this.Children.Add(this.caption);
            this.Children.Add(this.applicationButton);
            this.Children.Add(this.expandButton);
        }

        public event EventHandler ExpandedStateChanged;

        public RadRibbonBarCaption RibbonCaption { get { return this.caption; } }

        public RibbonTabStripElement TabStripElement { get { return this.tabStrip; } }

        public RadApplicationMenuButtonElement ApplicationButtonElement { get { return this.applicationButton; } }

        public RadButtonElement ExpandButton { get { return this.expandButton; } }

        public RibbonTabCollection CommandTabs { get { return this.commandTabs; } }

        public RadItemOwnerCollection ContextualTabGroups { get { return this.contextualTabGroups; } }

        public bool ShowCaption { get; set; } = true;

        public bool Expanded
        {
            get { return this.expanded; }
            set
            {
                if (this.expanded == value)
                {
                    return;
                }

                this.expanded = value;
                this.tabStrip.ContentVisible = value;
                this.expandButton.Text = value ? "\u02C4" : "\u02C5";
                this.InvalidateMeasure(true);
                EventHandler h = this.ExpandedStateChanged;
                if (h != null) { h(this, EventArgs.Empty); }
            }
        }

        internal int RequiredHeight
        {
            get { return (this.ShowCaption ? CaptionHeight : 0) + TabRowHeight + (this.expanded ? ContentHeight : 0); }
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            foreach (RadElement child in this.Children)
            {
                child.Measure(availableSize);
            }

            return new SizeF(float.IsInfinity(availableSize.Width) ? 400 : availableSize.Width, this.RequiredHeight);
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            float top = 0;
            if (this.ShowCaption)
            {
                this.caption.Visibility = ElementVisibility.Visible;
                this.caption.Arrange(new RectangleF(0, 0, finalSize.Width, CaptionHeight));
                top = CaptionHeight;
            }
            else
            {
                this.caption.Visibility = ElementVisibility.Collapsed;
            }

            float appWidth = Math.Max(48, this.applicationButton.DesiredSize.Width);
            this.applicationButton.Arrange(new RectangleF(0, top, appWidth, TabRowHeight));
            float expandWidth = Math.Max(22, this.expandButton.DesiredSize.Width);
            this.expandButton.Arrange(new RectangleF(finalSize.Width - expandWidth, top, expandWidth, TabRowHeight));
            this.tabStrip.ItemContainer.ItemLayout.Margin = new Padding((int)appWidth + 2, 0, (int)expandWidth, 0);
            this.tabStrip.ItemContainer.MinSize = new Size(0, TabRowHeight);
            float stripHeight = TabRowHeight + (this.expanded ? ContentHeight : 0);
            this.tabStrip.Measure(new SizeF(finalSize.Width, stripHeight));
            this.tabStrip.Arrange(new RectangleF(0, top, finalSize.Width, Math.Max(stripHeight, finalSize.Height - top)));

            // Each visible contextual group's header spans its visible tabs, in the caption row.
            foreach (RadItem item in this.contextualTabGroups)
            {
                ContextualTabGroup group = item as ContextualTabGroup;
                if (group == null || group.Visibility != ElementVisibility.Visible)
                {
                    continue;
                }

                float left = float.MaxValue, right = float.MinValue;
                foreach (RadItem t in group.TabItems)
                {
                    RibbonTab tab = t as RibbonTab;
                    if (tab != null && tab.IsShown && tab.Parent != null)
                    {
                        Rectangle r = tab.Bounds;
                        Point origin = tab.Parent.ControlBoundingRectangle.Location;
                        Point self = this.ControlBoundingRectangle.Location;
                        left = Math.Min(left, r.Left + origin.X - self.X);
                        right = Math.Max(right, r.Right + origin.X - self.X);
                    }
                }

                if (left < right)
                {
                    group.Measure(new SizeF(right - left, CaptionHeight));
                    group.Arrange(new RectangleF(left, 0, right - left, this.ShowCaption ? CaptionHeight : 4));
                }
                else
                {
                    group.Arrange(RectangleF.Empty);
                }
            }

            return finalSize;
        }
    }

    /// <summary>The Office ribbon: tabs of groups of commands, at the top of its form.</summary>
    public class RadRibbonBar : RadControl
    {
        private RadRibbonBarElement ribbonBarElement;
        private RadRibbonBarBackstageView backstageControl;

        public RadRibbonBar()
        {
            this.Dock = DockStyle.Top;
            this.ribbonBarElement.ExpandedStateChanged += (s, e) =>
            {
                this.UpdateHeight();
                EventHandler h = this.ExpandedStateChanged;
                if (h != null) { h(this, EventArgs.Empty); }
            };
            this.ribbonBarElement.ApplicationButtonElement.Click += (s, e) => this.OnApplicationButtonClick();
            this.UpdateHeight();
        }

        public event EventHandler ExpandedStateChanged;

        protected override void CreateChildItems(RadElement parent)
        {
            base.CreateChildItems(parent);
            this.ribbonBarElement = new RadRibbonBarElement();
            parent.Children.Add(this.ribbonBarElement);
        }

        [Browsable(false)]
        public RadRibbonBarElement RibbonBarElement { get { return this.ribbonBarElement; } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RibbonTabCollection CommandTabs { get { return this.ribbonBarElement.CommandTabs; } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RadItemOwnerCollection ContextualTabGroups { get { return this.ribbonBarElement.ContextualTabGroups; } }

        public RibbonTab SelectedCommandTab
        {
            get { return this.ribbonBarElement.TabStripElement.SelectedItem as RibbonTab; }
        }

        public bool Expanded
        {
            get { return this.ribbonBarElement.Expanded; }
            set { this.ribbonBarElement.Expanded = value; }
        }

        public RadButtonElement ExpandButton { get { return this.ribbonBarElement.ExpandButton; } }

        public ApplicationMenuStyle ApplicationMenuStyle { get; set; }

        public RadRibbonBarBackstageView BackstageControl
        {
            get { return this.backstageControl; }
            set
            {
                this.backstageControl = value;
                if (value != null)
                {
                    value.Owner = this;
                }
            }
        }

        public Image StartButtonImage
        {
            get { return this.ribbonBarElement.ApplicationButtonElement.Image; }
            set { this.ribbonBarElement.ApplicationButtonElement.Image = value; }
        }

        [DefaultValue(true)]
        public bool ShowCaption
        {
            get { return this.ribbonBarElement.ShowCaption; }
            set
            {
                this.ribbonBarElement.ShowCaption = value;
                this.UpdateHeight();
            }
        }

        /// <summary>
        /// EnableKeyMap is only stored, and no key tips appear when Alt is pressed. Telerik's
        /// ribbon shows those tips while this is true.
        /// </summary>
        public bool EnableKeyMap { get; set; } = true;

        public override string Text
        {
            get { return base.Text; }
            set
            {
                base.Text = value;
                this.ribbonBarElement.RibbonCaption.Text = value;
            }
        }

        private void UpdateHeight()
        {
            int height = this.ribbonBarElement.RequiredHeight;
            if (this.Height != height)
            {
                this.Height = height;
            }

            this.ElementTree.PerformLayout();
            this.Invalidate();
        }

        private void OnApplicationButtonClick()
        {
            if (this.ApplicationMenuStyle == ApplicationMenuStyle.BackstageView && this.backstageControl != null)
            {
                if (this.backstageControl.IsShown)
                {
                    this.backstageControl.HidePopup();
                }
                else
                {
                    this.backstageControl.ShowPopup();
                }
            }
        }

        /// <summary>
        /// Any height that is asked for, whether by code, docking or the designer, is replaced by
        /// the fixed sum of the row constants. That gives 26 + 26 + 100 = 152 when expanded with
        /// the caption, 52 when collapsed with the caption, and 126 when expanded without it.
        /// Telerik's ribbon instead takes its height from the layout of its elements.
        /// </summary>
        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
        {
            // The ribbon keeps the height its caption, tab row and (when expanded) content need.
            if (this.ribbonBarElement != null)
            {
                height = this.ribbonBarElement.RequiredHeight;
            }

            base.SetBoundsCore(x, y, width, height, specified);
        }

        protected override Size DefaultSize { get { return new Size(400, RadRibbonBarElement.CaptionHeight + RadRibbonBarElement.TabRowHeight + RadRibbonBarElement.ContentHeight); } }
    }

    /// <summary>The backstage of a ribbon: a panel over the form below the ribbon's caption, shown from the File button.</summary>
    [ToolboxItem(false)]
    public class RadRibbonBarBackstageView : UserControl
    {
        public RadRibbonBarBackstageView()
        {
            this.Visible = false;
        }

        public event EventHandler BackstageViewOpened;
        public event EventHandler BackstageViewClosed;

        public RadRibbonBar Owner { get; internal set; }

        public bool IsShown { get { return this.Visible; } }

        public string ThemeName { get; set; }

        public void ShowPopup()
        {
            Form form = this.Owner == null ? null : this.Owner.FindForm();
            if (form != null && this.Parent != form)
            {
                form.Controls.Add(this);
            }

            if (this.Owner != null && form != null)
            {
                Point top = form.PointToClient(this.Owner.PointToScreen(new Point(0, this.Owner.ShowCaption ? RadRibbonBarElement.CaptionHeight : 0)));
                this.Bounds = new Rectangle(0, top.Y, form.ClientSize.Width, Math.Max(0, form.ClientSize.Height - top.Y));
            }

            this.Visible = true;
            this.BringToFront();
            EventHandler h = this.BackstageViewOpened;
            if (h != null) { h(this, EventArgs.Empty); }
        }

        public void HidePopup()
        {
            this.Visible = false;
            EventHandler h = this.BackstageViewClosed;
            if (h != null) { h(this, EventArgs.Empty); }
        }
    }
}
