// Stands in for the Telerik WinForms page view (Telerik.WinControls.UI): RadPageView, RadPageViewPage, the strip
// and backstage view elements (RadPageViewElement, RadPageViewStripElement, StripViewItemContainer,
// StripViewItemLayout, StripViewButtonsPanel, RadPageViewStripItem) and their events. The view is a RadControl:
// the strip of item elements is laid out, painted and clicked as elements; the pages are child panels of which
// only the selected one shows, in the content area.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.Paint;

namespace Telerik.WinControls.UI
{
    public enum PageViewMode
    {
        Strip,
        Stack,
        Outlook,
        ExplorerBar,
        Backstage
    }

    public enum PageViewItemDragMode
    {
        None,
        Preview,
        Immediate
    }

    [Flags]
    public enum StripViewButtons
    {
        None = 0,
        LeftScroll = 1,
        RightScroll = 2,
        Close = 4,
        ItemList = 8,
        Scroll = LeftScroll | RightScroll,
        Auto = 16,
        All = Scroll | Close | ItemList
    }

    public enum StripViewAlignment
    {
        Top,
        Bottom,
        Left,
        Right
    }

    public class RadPageViewEventArgs : EventArgs
    {
        public RadPageViewEventArgs(RadPageViewPage page) { this.Page = page; }
        public RadPageViewPage Page { get; private set; }
    }

    public class RadPageViewCancelEventArgs : CancelEventArgs
    {
        public RadPageViewCancelEventArgs(RadPageViewPage page) { this.Page = page; }
        public RadPageViewPage Page { get; private set; }
    }

    public class RadPageViewIndexChangedEventArgs : RadPageViewEventArgs
    {
        public RadPageViewIndexChangedEventArgs(RadPageViewPage page, int oldIndex, int newIndex) : base(page)
        {
            this.OldIndex = oldIndex;
            this.NewIndex = newIndex;
        }

        public int OldIndex { get; private set; }
        public int NewIndex { get; private set; }
    }

    public class RadPageViewItemSelectedEventArgs : EventArgs
    {
        public RadPageViewItemSelectedEventArgs(RadPageViewItem previousItem, RadPageViewItem selectedItem)
        {
            this.PreviousItem = previousItem;
            this.SelectedItem = selectedItem;
        }

        public RadPageViewItem PreviousItem { get; private set; }
        public RadPageViewItem SelectedItem { get; private set; }
    }

    public class RadPageViewItemSelectingEventArgs : CancelEventArgs
    {
        public RadPageViewItemSelectingEventArgs(RadPageViewItem selectedItem, RadPageViewItem nextItem)
        {
            this.SelectedItem = selectedItem;
            this.NextItem = nextItem;
        }

        public RadPageViewItem SelectedItem { get; private set; }
        public RadPageViewItem NextItem { get; private set; }
    }

    /// <summary>The close (and other) buttons of a strip or of one item.</summary>
    public class StripViewButtonsPanel : StackLayoutElement
    {
        private RadButtonElement closeButton;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.StretchHorizontally = false;
            this.StretchVertically = false;
            this.Alignment = ContentAlignment.MiddleRight;
            this.closeButton = new RadButtonElement();
            this.closeButton.Text = "\u00D7";
            this.closeButton.Padding = new Padding(2, 0, 2, 0);
            this.Children.Add(this.closeButton);
        }

        public RadButtonElement CloseButton { get { return this.closeButton; } }
    }

    /// <summary>An item of a page view strip: the tab of a page (or of a ribbon tab).</summary>
    public class RadPageViewItem : LightVisualElement
    {
        public static readonly RadProperty IsSelectedProperty = RadProperty.Register("IsSelected", typeof(bool), typeof(RadPageViewItem), new RadElementPropertyMetadata(false, ElementPropertyOptions.AffectsDisplay));

        private StripViewButtonsPanel buttonsPanel;

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.DrawText = true;
            this.Padding = new Padding(6, 4, 6, 4);
            this.TextAlignment = ContentAlignment.MiddleLeft;
            this.StretchHorizontally = false;
            this.BorderColor = Color.Transparent;
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.buttonsPanel = new StripViewButtonsPanel();
            this.buttonsPanel.Visibility = ElementVisibility.Collapsed;
            this.buttonsPanel.CloseButton.Click += (s, e) =>
            {
                RadPageViewElement owner = this.Owner;
                if (owner != null)
                {
                    owner.CloseItem(this);
                }
            };
            this.Children.Add(this.buttonsPanel);
        }

        public StripViewButtonsPanel ButtonsPanel { get { return this.buttonsPanel; } }

        public RadPageViewPage Page { get; internal set; }

        public RadPageViewElement Owner { get { return this.FindAncestor<RadPageViewElement>(); } }

        public Padding FillPadding { get; set; }

        public bool IsSelected
        {
            get { return (bool)this.GetValue(IsSelectedProperty); }
            internal set { this.SetValue(IsSelectedProperty, value); }
        }

        public override string Text
        {
            get { return this.Page != null ? this.Page.Text : base.Text; }
            set
            {
                if (this.Page != null)
                {
                    this.Page.Text = value;
                }

                base.Text = value;
            }
        }

        internal void SyncFromPage()
        {
            if (this.Page != null)
            {
                base.Text = this.Page.Text;
                this.Image = this.Page.Image;
                this.ToolTipText = this.Page.ToolTipText;
            }
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            SizeF size = base.MeasureOverride(availableSize);
            if (this.Page != null && !this.Page.ItemSize.IsEmpty)
            {
                size = new SizeF(Math.Max(size.Width, this.Page.ItemSize.Width), Math.Max(size.Height, this.Page.ItemSize.Height));
            }

            if (this.buttonsPanel.Visibility != ElementVisibility.Collapsed)
            {
                size.Width += this.buttonsPanel.DesiredSize.Width + 2;
            }

            return size;
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            Rectangle area = new Rectangle(Point.Empty, this.Size);
            Color back = this.BackColor;
            if (this.IsSelected)
            {
                graphics.FillRectangle(area, back.IsEmpty ? SystemColors.Window : back);
            }
            else if (this.IsMouseOver && this.Enabled)
            {
                graphics.FillRectangle(area, SystemColors.ControlLight);
            }
            else if (!back.IsEmpty)
            {
                graphics.FillRectangle(area, back);
            }

            base.PaintElement(graphics, angle, scale);
            Color border = this.BorderColor;
            if (this.IsSelected && border.A > 0)
            {
                graphics.DrawRectangle(new Rectangle(0, 0, area.Width - 1, area.Height - 1), border);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            RadPageViewElement owner = this.Owner;
            if (e.Button == MouseButtons.Left && owner != null && this.Enabled && !this.buttonsPanel.CloseButton.IsMouseOver)
            {
                owner.SelectItem(this);
                // The Preview and Immediate drag modes behave alike here: the page moves as soon
                // as the mouse crosses another item. Telerik's Preview mode instead shows a drag
                // preview and moves the page on drop.
                if (owner.ItemDragMode != PageViewItemDragMode.None && this.Page != null)
                {
                    this.Capture = true;
                }
            }
        }

        /// <summary>While dragged, the item's page moves to the place of the item under the mouse.</summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            RadPageViewElement owner = this.Owner;
            if (!this.Capture || owner == null || (Control.MouseButtons & MouseButtons.Left) == 0 || this.Parent == null)
            {
                return;
            }

            foreach (RadElement sibling in this.Parent.Children)
            {
                RadPageViewItem other = sibling as RadPageViewItem;
                if (other != null && other != this && other.Page != null && other.ControlBoundingRectangle.Contains(e.Location))
                {
                    RadPageView view = this.Page.Owner;
                    if (view != null)
                    {
                        view.ChangePageIndex(this.Page, view.Pages.IndexOf(other.Page));
                    }

                    break;
                }
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            this.Capture = false;
        }
    }

    public class RadPageViewStripItem : RadPageViewItem
    {
        public RadPageViewStripItem() { }
        public RadPageViewStripItem(string text) { this.Text = text; }
    }

    /// <summary>Lays the items out in a row (or a column for a vertical strip).</summary>
    public class StripViewItemLayout : StackLayoutElement
    {
    }

    /// <summary>The part of the strip that holds the item layout and the buttons panel.</summary>
    public class StripViewItemContainer : LightVisualElement
    {
        private StripViewItemLayout itemLayout;
        private StripViewButtonsPanel buttonsPanel;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.itemLayout = new StripViewItemLayout();
            this.itemLayout.StretchHorizontally = false;
            this.itemLayout.StretchVertically = false;
            this.itemLayout.Alignment = ContentAlignment.TopLeft;
            // This panel's close button gets no click handler, so clicking it closes no page. In
            // Telerik, the strip's close button closes the selected page.
            this.buttonsPanel = new StripViewButtonsPanel();
            this.Children.Add(this.itemLayout);
            this.Children.Add(this.buttonsPanel);
        }

        public StripViewItemLayout ItemLayout { get { return this.itemLayout; } }

        public StripViewButtonsPanel ButtonsPanel { get { return this.buttonsPanel; } }

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.BackColor = SystemColors.Control;
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            Color back = this.BackColor;
            if (!back.IsEmpty && back.A > 0)
            {
                graphics.FillRectangle(new Rectangle(Point.Empty, this.Size), back);
            }

            base.PaintElement(graphics, angle, scale);
        }
    }

    /// <summary>A view of items with one selected and a content area beside them.</summary>
    public class RadPageViewElement : LightVisualElement
    {
        private LightVisualElement contentArea;
        private RadPageViewItem selectedItem;

        /// <summary>Creates the content area; the derived view places it among its children.</summary>
        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.contentArea = new LightVisualElement();
            this.contentArea.DrawFill = true;
            this.contentArea.ShouldHandleMouseInput = false;
        }

        public event EventHandler<RadPageViewItemSelectingEventArgs> ItemSelecting;
        public event EventHandler<RadPageViewItemSelectedEventArgs> ItemSelected;

        internal event Action<RadPageViewItem> ItemClosing;

        public LightVisualElement ContentArea { get { return this.contentArea; } }

        public RadPageViewItem SelectedItem
        {
            get { return this.selectedItem; }
            set { this.SelectItem(value); }
        }

        public virtual IEnumerable<RadPageViewItem> Items
        {
            get { yield break; }
        }

        public bool ShowItemCloseButton { get; set; }

        public PageViewItemDragMode ItemDragMode { get; set; }

        internal Rectangle ContentRectangle { get; set; }

        public void SelectItem(RadPageViewItem item)
        {
            if (item == this.selectedItem)
            {
                return;
            }

            EventHandler<RadPageViewItemSelectingEventArgs> selecting = this.ItemSelecting;
            if (selecting != null)
            {
                RadPageViewItemSelectingEventArgs args = new RadPageViewItemSelectingEventArgs(this.selectedItem, item);
                selecting(this, args);
                if (args.Cancel)
                {
                    return;
                }
            }

            RadPageViewItem previous = this.selectedItem;
            if (previous != null)
            {
                previous.IsSelected = false;
            }

            this.selectedItem = item;
            if (item != null)
            {
                item.IsSelected = true;
            }

            this.OnItemSelected(previous, item);
            EventHandler<RadPageViewItemSelectedEventArgs> selected = this.ItemSelected;
            if (selected != null)
            {
                selected(this, new RadPageViewItemSelectedEventArgs(previous, item));
            }

            this.InvalidateMeasure();
            this.Invalidate();
        }

        protected virtual void OnItemSelected(RadPageViewItem previous, RadPageViewItem selected)
        {
        }

        internal void CloseItem(RadPageViewItem item)
        {
            Action<RadPageViewItem> h = this.ItemClosing;
            if (h != null)
            {
                h(item);
            }
        }

        /// <summary>A removed item that was selected leaves nothing selected (and nothing in the content area).</summary>
        internal void ClearSelectionIf(RadPageViewItem item)
        {
            if (this.selectedItem == item)
            {
                this.selectedItem = null;
                item.IsSelected = false;
                this.OnItemSelected(item, null);
            }
        }
    }

    /// <summary>Items in a strip along one side; the content area takes the rest.</summary>
    public class RadPageViewStripElement : RadPageViewElement
    {
        private StripViewItemContainer itemContainer;
        private bool showItemCloseButton;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.itemContainer = new StripViewItemContainer();
            this.Children.Add(this.itemContainer);
            this.Children.Add(this.ContentArea);
        }

        public StripViewItemContainer ItemContainer { get { return this.itemContainer; } }

        /// <summary>
        /// StripButtons is only stored. Whatever the flags, the strip shows just the buttons
        /// panel's close button, with no scroll or item-list buttons. Telerik shows the buttons the
        /// flags name.
        /// </summary>
        public StripViewButtons StripButtons { get; set; } = StripViewButtons.Auto;

        public StripViewAlignment StripAlignment { get; set; } = StripViewAlignment.Top;

        public new bool ShowItemCloseButton
        {
            get { return this.showItemCloseButton; }
            set
            {
                this.showItemCloseButton = value;
                base.ShowItemCloseButton = value;
                foreach (RadPageViewItem item in this.Items)
                {
                    item.ButtonsPanel.Visibility = value ? ElementVisibility.Visible : ElementVisibility.Collapsed;
                }

                this.InvalidateMeasure();
            }
        }

        public override IEnumerable<RadPageViewItem> Items
        {
            get
            {
                foreach (RadElement e in this.itemContainer.ItemLayout.Children)
                {
                    RadPageViewItem item = e as RadPageViewItem;
                    if (item != null)
                    {
                        yield return item;
                    }
                }
            }
        }

        protected bool IsVertical
        {
            get { return this.StripAlignment == StripViewAlignment.Left || this.StripAlignment == StripViewAlignment.Right; }
        }

        public void AddItem(RadPageViewItem item)
        {
            this.InsertItem(this.itemContainer.ItemLayout.Children.Count, item);
        }

        public void InsertItem(int index, RadPageViewItem item)
        {
            item.ButtonsPanel.Visibility = this.showItemCloseButton ? ElementVisibility.Visible : ElementVisibility.Collapsed;
            this.itemContainer.ItemLayout.Children.Insert(Math.Min(index, this.itemContainer.ItemLayout.Children.Count), item);
        }

        public void RemoveItem(RadPageViewItem item)
        {
            this.itemContainer.ItemLayout.Children.Remove(item);
            this.ClearSelectionIf(item);
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            this.itemContainer.ItemLayout.Orientation = this.IsVertical ? Orientation.Vertical : Orientation.Horizontal;
            this.itemContainer.Measure(availableSize);
            this.ContentArea.Measure(availableSize);
            return this.itemContainer.DesiredSize;
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            SizeF strip = this.itemContainer.DesiredSize;
            Size min = this.itemContainer.MinSize;
            RectangleF stripRect;
            RectangleF content;
            if (this.IsVertical)
            {
                float w = Math.Max(strip.Width, min.Width);
                stripRect = this.StripAlignment == StripViewAlignment.Left ? new RectangleF(0, 0, w, finalSize.Height) : new RectangleF(finalSize.Width - w, 0, w, finalSize.Height);
                content = this.StripAlignment == StripViewAlignment.Left ? new RectangleF(w, 0, Math.Max(0, finalSize.Width - w), finalSize.Height) : new RectangleF(0, 0, Math.Max(0, finalSize.Width - w), finalSize.Height);
            }
            else
            {
                float h = Math.Max(strip.Height, min.Height);
                stripRect = this.StripAlignment == StripViewAlignment.Top ? new RectangleF(0, 0, finalSize.Width, h) : new RectangleF(0, finalSize.Height - h, finalSize.Width, h);
                content = this.StripAlignment == StripViewAlignment.Top ? new RectangleF(0, h, finalSize.Width, Math.Max(0, finalSize.Height - h)) : new RectangleF(0, 0, finalSize.Width, Math.Max(0, finalSize.Height - h));
            }

            this.itemContainer.Arrange(stripRect);
            this.ContentArea.Arrange(content);
            this.ContentRectangle = Rectangle.Round(content);
            return finalSize;
        }
    }

    /// <summary>The Office backstage: the page items in a column on the left.</summary>
    public class RadPageViewBackstageElement : RadPageViewStripElement
    {
        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.StripAlignment = StripViewAlignment.Left;
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.ItemContainer.ItemLayout.StretchHorizontally = true;
        }
    }

    /// <summary>A page of a RadPageView: a panel shown in the content area while its item is selected.</summary>
    [ToolboxItem(false)]
    public class RadPageViewPage : Panel
    {
        private RadPageViewItem item;
        private Image image;
        private string toolTipText;
        private SizeF itemSize;

        public RadPageViewPage()
        {
            this.item = new RadPageViewStripItem();
            this.item.Page = this;
        }

        public RadPageViewPage(string text) : this()
        {
            this.Text = text;
        }

        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override string Text
        {
            get { return base.Text; }
            set
            {
                base.Text = value;
                this.SyncItem();
            }
        }

        public RadPageViewItem Item { get { return this.item; } }

        public RadPageView Owner { get { return this.Parent as RadPageView; } }

        public Image Image
        {
            get { return this.image; }
            set { this.image = value; this.SyncItem(); }
        }

        public string ToolTipText
        {
            get { return this.toolTipText; }
            set { this.toolTipText = value; this.SyncItem(); }
        }

        public SizeF ItemSize
        {
            get { return this.itemSize; }
            set { this.itemSize = value; this.SyncItem(); }
        }

        public string Title { get; set; }

        public string Description { get; set; }

        private void SyncItem()
        {
            this.item.SyncFromPage();
            this.item.InvalidateMeasure();
            if (this.item.Parent != null)
            {
                this.item.Parent.InvalidateMeasure();
            }
        }
    }

    public class RadPageViewPageCollection : IList<RadPageViewPage>
    {
        private readonly RadPageView owner;
        private readonly List<RadPageViewPage> pages = new List<RadPageViewPage>();

        internal RadPageViewPageCollection(RadPageView owner)
        {
            this.owner = owner;
        }

        public RadPageViewPage this[int index]
        {
            get { return this.pages[index]; }
            set { throw new NotSupportedException(); }
        }

        public RadPageViewPage this[string name]
        {
            get { return this.pages.Find(p => p.Name == name); }
        }

        public int Count { get { return this.pages.Count; } }

        public bool IsReadOnly { get { return false; } }

        public void Add(RadPageViewPage page) { this.Insert(this.pages.Count, page); }

        public void AddRange(params RadPageViewPage[] pages)
        {
            foreach (RadPageViewPage p in pages)
            {
                this.Add(p);
            }
        }

        public void Insert(int index, RadPageViewPage page)
        {
            if (index < 0 || index > this.pages.Count)
            {
                throw new ArgumentOutOfRangeException("index");
            }

            this.pages.Insert(index, page);
            this.owner.OnPageInserted(index, page);
        }

        public bool Remove(RadPageViewPage page)
        {
            int index = this.pages.IndexOf(page);
            if (index < 0)
            {
                return false;
            }

            return this.owner.RemovePageAt(index);
        }

        public void RemoveAt(int index) { this.owner.RemovePageAt(index); }

        internal void RemoveInternal(int index) { this.pages.RemoveAt(index); }

        public void Clear()
        {
            for (int i = this.pages.Count - 1; i >= 0; i--)
            {
                this.RemoveAt(i);
            }
        }

        public bool Contains(RadPageViewPage page) { return this.pages.Contains(page); }

        public void CopyTo(RadPageViewPage[] array, int arrayIndex) { this.pages.CopyTo(array, arrayIndex); }

        public int IndexOf(RadPageViewPage page) { return this.pages.IndexOf(page); }

        public IEnumerator<RadPageViewPage> GetEnumerator() { return this.pages.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return this.GetEnumerator(); }

        internal void ChangeIndex(RadPageViewPage page, int newIndex)
        {
            this.pages.Remove(page);
            this.pages.Insert(newIndex, page);
        }
    }

    /// <summary>A tabbed (or backstage) view of pages.</summary>
    public class RadPageView : RadControl
    {
        private readonly RadPageViewPageCollection pages;
        private RadPageViewStripElement viewElement;
        private PageViewMode viewMode = PageViewMode.Strip;
        private RadPageViewPage selectedPage;

        public RadPageView()
        {
            this.pages = new RadPageViewPageCollection(this);
        }

        public event EventHandler SelectedPageChanged;
        public event EventHandler<RadPageViewEventArgs> PageAdded;
        public event EventHandler<RadPageViewCancelEventArgs> PageRemoving;
        public event EventHandler<RadPageViewEventArgs> PageRemoved;
        public event EventHandler<RadPageViewIndexChangedEventArgs> PageIndexChanged;

        protected override void CreateChildItems(RadElement parent)
        {
            base.CreateChildItems(parent);
            this.SetViewElement(new RadPageViewStripElement(), parent);
        }

        private void SetViewElement(RadPageViewStripElement element, RadElement parent)
        {
            RadPageViewStripElement old = this.viewElement;
            if (old != null)
            {
                old.ItemSelected -= this.OnViewItemSelected;
                old.ItemClosing -= this.OnViewItemClosing;
                parent.Children.Remove(old);
            }

            this.viewElement = element;
            element.ItemSelected += this.OnViewItemSelected;
            element.ItemClosing += this.OnViewItemClosing;
            element.ShowItemCloseButton = old != null && old.ShowItemCloseButton;
            parent.Children.Insert(0, element);
            if (old != null && this.pages != null)
            {
                foreach (RadPageViewPage p in this.pages)
                {
                    old.RemoveItem(p.Item);
                    element.AddItem(p.Item);
                }

                if (this.selectedPage != null)
                {
                    element.SelectItem(this.selectedPage.Item);
                }
            }
        }

        [Browsable(false)]
        public RadPageViewElement ViewElement { get { return this.viewElement; } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RadPageViewPageCollection Pages { get { return this.pages; } }

        [DefaultValue(PageViewMode.Strip)]
        public PageViewMode ViewMode
        {
            get { return this.viewMode; }
            set
            {
                if (this.viewMode == value)
                {
                    return;
                }

                this.viewMode = value;
                // Only Backstage gets its own element; Stack, Outlook and ExplorerBar all use the
                // plain strip element. Telerik lays the pages out as a stack, an Outlook pane or
                // an explorer bar for those modes.
                this.SetViewElement(value == PageViewMode.Backstage ? new RadPageViewBackstageElement() : new RadPageViewStripElement(), this.RootElement);
                this.PerformLayout();
            }
        }

        public RadPageViewPage DefaultPage { get; set; }

        public RadPageViewPage SelectedPage
        {
            get { return this.selectedPage; }
            set
            {
                if (value != null && !this.pages.Contains(value))
                {
                    return;
                }

                this.viewElement.SelectItem(value == null ? null : value.Item);
            }
        }

        private void OnViewItemSelected(object sender, RadPageViewItemSelectedEventArgs e)
        {
            RadPageViewPage page = e.SelectedItem == null ? null : e.SelectedItem.Page;
            if (page == this.selectedPage || (page != null && !this.pages.Contains(page)))
            {
                return;
            }

            this.selectedPage = page;
            this.UpdatePageVisibility();
            EventHandler h = this.SelectedPageChanged;
            if (h != null) { h(this, EventArgs.Empty); }
        }

        private void OnViewItemClosing(RadPageViewItem item)
        {
            if (item.Page != null)
            {
                this.pages.Remove(item.Page);
            }
        }

        private bool addingPage;

        /// <summary>A page added as a child control (as the designer does) becomes a page of the view.</summary>
        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            RadPageViewPage page = e.Control as RadPageViewPage;
            if (page != null && !this.addingPage && !this.pages.Contains(page))
            {
                this.pages.Add(page);
            }
        }

        protected override void OnControlRemoved(ControlEventArgs e)
        {
            base.OnControlRemoved(e);
            RadPageViewPage page = e.Control as RadPageViewPage;
            if (page != null && !this.addingPage && this.pages.Contains(page))
            {
                int index = this.pages.IndexOf(page);
                this.pages.RemoveInternal(index);
                this.viewElement.RemoveItem(page.Item);
                if (page == this.selectedPage)
                {
                    this.selectedPage = null;
                    if (this.pages.Count > 0)
                    {
                        this.SelectedPage = this.pages[Math.Min(index, this.pages.Count - 1)];
                    }
                }
            }
        }

        internal void OnPageInserted(int index, RadPageViewPage page)
        {
            page.Visible = false;
            this.addingPage = true;
            try
            {
                if (page.Parent != this)
                {
                    this.Controls.Add(page);
                }
            }
            finally
            {
                this.addingPage = false;
            }

            this.viewElement.InsertItem(index, page.Item);
            page.Item.SyncFromPage();
            EventHandler<RadPageViewEventArgs> added = this.PageAdded;
            if (added != null) { added(this, new RadPageViewEventArgs(page)); }
            if (this.selectedPage == null)
            {
                this.SelectedPage = page;
            }

            this.PerformLayout();
        }

        /// <summary>Removes a page unless PageRemoving cancels; the next page (or the previous) becomes selected.</summary>
        internal bool RemovePageAt(int index)
        {
            RadPageViewPage page = this.pages[index];
            EventHandler<RadPageViewCancelEventArgs> removing = this.PageRemoving;
            if (removing != null)
            {
                RadPageViewCancelEventArgs args = new RadPageViewCancelEventArgs(page);
                removing(this, args);
                if (args.Cancel)
                {
                    return false;
                }
            }

            bool wasSelected = page == this.selectedPage;
            this.pages.RemoveInternal(index);
            this.viewElement.RemoveItem(page.Item);
            this.addingPage = true;
            try
            {
                this.Controls.Remove(page);
            }
            finally
            {
                this.addingPage = false;
            }

            if (wasSelected)
            {
                this.selectedPage = null;
                RadPageViewPage next = this.pages.Count == 0 ? null : this.pages[Math.Min(index, this.pages.Count - 1)];
                if (next != null)
                {
                    this.SelectedPage = next;
                }
                else
                {
                    EventHandler h = this.SelectedPageChanged;
                    if (h != null) { h(this, EventArgs.Empty); }
                }
            }

            EventHandler<RadPageViewEventArgs> removed = this.PageRemoved;
            if (removed != null) { removed(this, new RadPageViewEventArgs(page)); }
            this.PerformLayout();
            return true;
        }

        /// <summary>Moves a page to another index (as dragging its item does).</summary>
        public void ChangePageIndex(RadPageViewPage page, int newIndex)
        {
            int oldIndex = this.pages.IndexOf(page);
            if (oldIndex < 0 || oldIndex == newIndex)
            {
                return;
            }

            this.pages.ChangeIndex(page, newIndex);
            this.viewElement.RemoveItem(page.Item);
            this.viewElement.InsertItem(newIndex, page.Item);
            if (page == this.selectedPage)
            {
                this.viewElement.SelectItem(page.Item);
            }

            EventHandler<RadPageViewIndexChangedEventArgs> h = this.PageIndexChanged;
            if (h != null) { h(this, new RadPageViewIndexChangedEventArgs(page, oldIndex, newIndex)); }
        }

        private void UpdatePageVisibility()
        {
            foreach (RadPageViewPage p in this.pages)
            {
                p.Visible = p == this.selectedPage;
            }

            this.PlaceSelectedPage();
        }

        private void PlaceSelectedPage()
        {
            if (this.selectedPage != null)
            {
                Rectangle content = this.viewElement.ContentRectangle;
                if (content.Width > 0 && content.Height > 0)
                {
                    this.selectedPage.Bounds = content;
                }

                this.selectedPage.BringToFront();
            }
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            this.PlaceSelectedPage();
        }

        protected override Size DefaultSize { get { return new Size(400, 300); } }
    }
}
