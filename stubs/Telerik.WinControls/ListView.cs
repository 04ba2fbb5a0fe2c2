// Stands in for the Telerik WinForms list view (Telerik.WinControls.UI): RadListView, RadListViewElement, the list
// and icon views (SimpleListViewElement, IconListViewElement), ListViewDataItem and the visual items. The view is a
// RadControl: data items (added or bound) are shown by visual items created for the visible rows, in a column
// (list) or a grid of cells (icons), scrolled by a vertical scroll bar; clicking selects, the mouse raises item events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.Paint;

namespace Telerik.WinControls
{
    public class ToolTipTextNeededEventArgs : EventArgs
    {
        public ToolTipTextNeededEventArgs(ToolTip toolTip, string toolTipText)
        {
            this.ToolTip = toolTip;
            this.ToolTipText = toolTipText;
        }

        public ToolTip ToolTip { get; private set; }
        public string ToolTipText { get; set; }
        public Point Offset { get; set; }
    }

    public delegate void ToolTipTextNeededEventHandler(object sender, ToolTipTextNeededEventArgs e);
}

namespace Telerik.WinControls.UI
{
    public enum ListViewType
    {
        ListView,
        IconsView,
        DetailsView
    }

    public class ListViewDataItem
    {
        private string text;

        public ListViewDataItem() { }
        public ListViewDataItem(string text) { this.text = text; }
        public ListViewDataItem(object value) { this.Value = value; }

        public RadListViewElement Owner { get; internal set; }

        public object DataBoundItem { get; internal set; }

        public string Text
        {
            get
            {
                if (this.text == null && this.DataBoundItem != null && this.Owner != null)
                {
                    return this.Owner.GetDisplayText(this.DataBoundItem);
                }

                return this.text ?? (this.Value == null ? string.Empty : this.Value.ToString());
            }
            set { this.text = value; }
        }

        public object Value { get; set; }

        public object Tag { get; set; }

        public Image Image { get; set; }

        public bool Selected { get; internal set; }

        public bool Visible { get; set; } = true;

        public override string ToString() { return this.Text; }
    }

    public class ListViewItemEventArgs : EventArgs
    {
        public ListViewItemEventArgs(ListViewDataItem item) { this.Item = item; }
        public ListViewDataItem Item { get; private set; }
    }

    public class ListViewItemMouseEventArgs : ListViewItemEventArgs
    {
        public ListViewItemMouseEventArgs(ListViewDataItem item, MouseEventArgs originalEventArgs) : base(item) { this.OriginalEventArgs = originalEventArgs; }
        public MouseEventArgs OriginalEventArgs { get; private set; }
    }

    public delegate void ListViewItemEventHandler(object sender, ListViewItemEventArgs e);
    public delegate void ListViewItemMouseEventHandler(object sender, ListViewItemMouseEventArgs e);

    public class ListViewVisualItemCreatingEventArgs : EventArgs
    {
        public ListViewVisualItemCreatingEventArgs(BaseListViewVisualItem visualItem) { this.VisualItem = visualItem; }
        public BaseListViewVisualItem VisualItem { get; set; }
    }

    public delegate void ListViewVisualItemCreatingEventHandler(object sender, ListViewVisualItemCreatingEventArgs e);

    /// <summary>The element that shows one data item of a list view.</summary>
    public class BaseListViewVisualItem : LightVisualElement
    {
        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.DrawText = true;
            this.TextAlignment = ContentAlignment.MiddleLeft;
            this.Padding = new Padding(2);
        }

        public ListViewDataItem Data { get; private set; }

        public virtual void Attach(ListViewDataItem data, object context)
        {
            this.Data = data;
            this.SynchronizeProperties();
        }

        public virtual void Detach()
        {
            this.Data = null;
        }

        protected virtual void SynchronizeProperties()
        {
            if (this.Data != null)
            {
                this.Text = this.Data.Text;
                this.Image = this.Data.Image;
            }
        }

        internal void Synchronize() { this.SynchronizeProperties(); }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            if (this.Data != null && this.Data.Selected)
            {
                graphics.FillRectangle(new Rectangle(Point.Empty, this.Size), SystemColors.GradientInactiveCaption);
            }
            else if (this.IsMouseOver)
            {
                graphics.FillRectangle(new Rectangle(Point.Empty, this.Size), SystemColors.ControlLight);
            }

            base.PaintElement(graphics, angle, scale);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (this.Data != null && this.Data.Owner != null && e.Button == MouseButtons.Left)
            {
                this.Data.Owner.SelectedItem = this.Data;
            }
        }
    }

    public class SimpleListViewVisualItem : BaseListViewVisualItem
    {
    }

    public class IconListViewVisualItem : BaseListViewVisualItem
    {
    }

    /// <summary>Places the visual items of the visible rows and scrolls with its vertical bar.</summary>
    public class BaseListViewElement : LightVisualElement
    {
        private readonly List<BaseListViewVisualItem> visualItems = new List<BaseListViewVisualItem>();

        internal BaseListViewElement(RadListViewElement owner)
        {
            this.Owner = owner;
            this.VScrollBar.ValueChanged += (s, e) => { this.InvalidateArrange(); this.Invalidate(); };
        }

        public RadListViewElement Owner { get; private set; }

        public RadScrollBarElement VScrollBar { get { return this.vScrollBarField ?? (this.vScrollBarField = this.CreateScrollBar()); } }

        private RadScrollBarElement vScrollBarField;

        private RadScrollBarElement CreateScrollBar()
        {
            RadScrollBarElement bar = new RadScrollBarElement();
            bar.ScrollType = ScrollType.Vertical;
            bar.ZIndex = 10;
            this.Children.Add(bar);
            return bar;
        }

        protected virtual int GetColumns(float width)
        {
            return 1;
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            this.VScrollBar.Measure(availableSize);
            return new SizeF(float.IsInfinity(availableSize.Width) ? 100 : availableSize.Width, float.IsInfinity(availableSize.Height) ? 100 : availableSize.Height);
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            RadScrollBarElement bar = this.VScrollBar;
            Size itemSize = this.Owner.ItemSize;
            float barWidth = bar.DesiredSize.Width;
            float width = Math.Max(0, finalSize.Width - barWidth);
            int columns = Math.Max(1, this.GetColumns(width));
            int itemHeight = Math.Max(1, itemSize.Height);
            int itemWidth = columns == 1 ? (int)width : Math.Max(1, itemSize.Width);
            List<ListViewDataItem> items = this.Owner.VisibleItems();
            int rows = (items.Count + columns - 1) / columns;
            int visibleRows = Math.Max(1, (int)(finalSize.Height / itemHeight));
            bar.Minimum = 0;
            bar.LargeChange = visibleRows;
            bar.SmallChange = 1;
            bar.Maximum = Math.Max(0, rows - 1);
            bar.Visibility = rows > visibleRows ? ElementVisibility.Visible : ElementVisibility.Hidden;
            int firstRow = bar.Clamp(bar.Value);
            bar.Arrange(new RectangleF(finalSize.Width - barWidth, 0, barWidth, finalSize.Height));

            int first = firstRow * columns;
            int count = Math.Min(items.Count - first, (visibleRows + 1) * columns);
            while (this.visualItems.Count < Math.Max(0, count))
            {
                BaseListViewVisualItem visual = this.Owner.CreateVisualItem();
                this.visualItems.Add(visual);
                this.Children.Add(visual);
            }

            for (int i = 0; i < this.visualItems.Count; i++)
            {
                BaseListViewVisualItem visual = this.visualItems[i];
                if (i < count)
                {
                    ListViewDataItem data = items[first + i];
                    if (visual.Data != data)
                    {
                        if (visual.Data != null)
                        {
                            visual.Detach();
                        }

                        visual.Attach(data, null);
                    }

                    visual.Visibility = ElementVisibility.Visible;
                    int row = i / columns;
                    int column = i % columns;
                    RectangleF slot = new RectangleF(column * itemWidth, row * itemHeight, itemWidth, itemHeight);
                    visual.Measure(slot.Size);
                    visual.Arrange(slot);
                }
                else
                {
                    if (visual.Data != null)
                    {
                        visual.Detach();
                    }

                    visual.Visibility = ElementVisibility.Collapsed;
                }
            }

            return finalSize;
        }

        internal void ResetVisualItems()
        {
            foreach (BaseListViewVisualItem v in this.visualItems)
            {
                if (v.Data != null)
                {
                    v.Detach();
                }

                this.Children.Remove(v);
                v.Dispose();
            }

            this.visualItems.Clear();
            this.InvalidateMeasure();
        }

        internal void SynchronizeVisualItems()
        {
            foreach (BaseListViewVisualItem v in this.visualItems)
            {
                if (v.Data != null)
                {
                    v.Synchronize();
                }
            }

            this.Invalidate();
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            RadScrollBarElement bar = this.VScrollBar;
            bar.Value = bar.Clamp(bar.Value - Math.Sign(e.Delta) * 3);
        }
    }

    public class SimpleListViewElement : BaseListViewElement
    {
        internal SimpleListViewElement(RadListViewElement owner) : base(owner) { }
    }

    public class IconListViewElement : BaseListViewElement
    {
        internal IconListViewElement(RadListViewElement owner) : base(owner) { }

        protected override int GetColumns(float width)
        {
            return (int)(width / Math.Max(1, this.Owner.ItemSize.Width));
        }
    }

    /// <summary>The list view's main element: items, selection, view type and the current view element.</summary>
    public class RadListViewElement : LightVisualElement
    {
        private readonly ListViewDataItemCollection items;
        private readonly List<ListViewDataItem> selectedItems = new List<ListViewDataItem>();
        private BaseListViewElement viewElement;
        private ListViewType viewType = ListViewType.ListView;
        private Size itemSize = new Size(200, 20);
        private object dataSource;
        private string displayMember;

        public RadListViewElement()
        {
            this.items = new ListViewDataItemCollection(this);
            this.SetView();
        }

        internal RadListView ListView { get; set; }

        public event EventHandler SelectedItemChanged;

        public ListViewDataItemCollection Items { get { return this.items; } }

        public BaseListViewElement ViewElement { get { return this.viewElement; } }

        public ListViewType ViewType
        {
            get { return this.viewType; }
            set
            {
                if (this.viewType != value)
                {
                    this.viewType = value;
                    this.SetView();
                }
            }
        }

        public Size ItemSize
        {
            get { return this.itemSize; }
            set
            {
                this.itemSize = new Size(value.Width, value.Height <= 0 ? 20 : value.Height);
                this.InvalidateMeasure(true);
            }
        }

        /// <summary>
        /// MultiSelect is only stored and nothing here reads it. A left click always replaces the
        /// selection with a single item. Telerik's list view adds items with Ctrl or Shift when
        /// MultiSelect is on.
        /// </summary>
        public bool MultiSelect { get; set; }

        public ListViewDataItem SelectedItem
        {
            get { return this.selectedItems.Count == 0 ? null : this.selectedItems[this.selectedItems.Count - 1]; }
            set
            {
                if (this.SelectedItem == value && this.selectedItems.Count <= 1)
                {
                    return;
                }

                foreach (ListViewDataItem i in this.selectedItems)
                {
                    i.Selected = false;
                }

                this.selectedItems.Clear();
                if (value != null)
                {
                    value.Selected = true;
                    this.selectedItems.Add(value);
                }

                this.Invalidate();
                EventHandler h = this.SelectedItemChanged;
                if (h != null) { h(this, EventArgs.Empty); }
            }
        }

        public IList<ListViewDataItem> SelectedItems { get { return new SelectedItemsView(this); } }

        internal object DataSource
        {
            get { return this.dataSource; }
            set { this.dataSource = value; this.Rebind(); }
        }

        internal string DisplayMember
        {
            get { return this.displayMember; }
            set { this.displayMember = value; this.SynchronizeVisualItems(); }
        }

        internal string ValueMember { get; set; }

        internal string GetDisplayText(object item)
        {
            if (string.IsNullOrEmpty(this.displayMember))
            {
                return Convert.ToString(item);
            }

            PropertyDescriptor p = TypeDescriptor.GetProperties(item)[this.displayMember];
            return p == null ? Convert.ToString(item) : Convert.ToString(p.GetValue(item));
        }

        private void Rebind()
        {
            this.items.ClearInternal();
            IEnumerable source = this.dataSource as IEnumerable;
            IListSource listSource = this.dataSource as IListSource;
            if (listSource != null)
            {
                source = listSource.GetList();
            }

            if (source != null)
            {
                foreach (object o in source)
                {
                    ListViewDataItem item = new ListViewDataItem();
                    item.DataBoundItem = o;
                    if (!string.IsNullOrEmpty(this.ValueMember))
                    {
                        PropertyDescriptor p = TypeDescriptor.GetProperties(o)[this.ValueMember];
                        item.Value = p == null ? o : p.GetValue(o);
                    }

                    this.items.AddInternal(item);
                }
            }

            IBindingList bindingList = source as IBindingList;
            if (bindingList != null)
            {
                bindingList.ListChanged -= this.OnListChanged;
                bindingList.ListChanged += this.OnListChanged;
            }

            System.Collections.Specialized.INotifyCollectionChanged observable = source as System.Collections.Specialized.INotifyCollectionChanged;
            if (observable != null)
            {
                observable.CollectionChanged -= this.OnCollectionChanged;
                observable.CollectionChanged += this.OnCollectionChanged;
            }

            this.ItemsChanged();
        }

        private void OnCollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            this.Rebind();
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.ItemChanged)
            {
                this.SynchronizeVisualItems();
            }
            else
            {
                this.Rebind();
            }
        }

        private void SetView()
        {
            if (this.viewElement != null)
            {
                this.viewElement.ResetVisualItems();
                this.Children.Remove(this.viewElement);
            }

            // Any view type other than IconsView gets the plain list element, so DetailsView shows
            // a single column of text. Telerik's details view shows items in rows with columns.
            this.viewElement = this.viewType == ListViewType.IconsView ? (BaseListViewElement)new IconListViewElement(this) : new SimpleListViewElement(this);
            this.Children.Add(this.viewElement);
        }

        internal List<ListViewDataItem> VisibleItems()
        {
            List<ListViewDataItem> result = new List<ListViewDataItem>();
            foreach (ListViewDataItem i in this.items)
            {
                if (i.Visible)
                {
                    result.Add(i);
                }
            }

            return result;
        }

        internal BaseListViewVisualItem CreateVisualItem()
        {
            BaseListViewVisualItem visual = this.ListView == null ? null : this.ListView.RaiseVisualItemCreating(this.viewType);
            if (visual == null)
            {
                visual = this.viewType == ListViewType.IconsView ? (BaseListViewVisualItem)new IconListViewVisualItem() : new SimpleListViewVisualItem();
            }

            visual.MouseEnter += (s, e) => this.RaiseItemEvent(visual, 0, null);
            visual.MouseLeave += (s, e) => this.RaiseItemEvent(visual, 1, null);
            visual.MouseUp += (s, e) => this.RaiseItemEvent(visual, 2, e);
            return visual;
        }

        private void RaiseItemEvent(BaseListViewVisualItem visual, int kind, MouseEventArgs e)
        {
            if (visual.Data != null && this.ListView != null)
            {
                this.ListView.RaiseItemEvent(visual, kind, e);
            }
        }

        public void SynchronizeVisualItems()
        {
            if (this.viewElement != null)
            {
                this.viewElement.SynchronizeVisualItems();
            }
        }

        internal void ItemsChanged()
        {
            this.selectedItems.RemoveAll(i => i.Owner != this);
            if (this.viewElement != null)
            {
                this.viewElement.InvalidateMeasure();
                this.viewElement.InvalidateArrange();
                this.viewElement.Invalidate();
            }

            if (this.ElementTree != null && this.ElementTree.Control != null)
            {
                this.ElementTree.Control.Invalidate();
            }
        }

        private sealed class SelectedItemsView : Collection<ListViewDataItem>
        {
            private readonly RadListViewElement owner;

            public SelectedItemsView(RadListViewElement owner) : base(owner.selectedItems)
            {
                this.owner = owner;
            }

            protected override void ClearItems()
            {
                foreach (ListViewDataItem i in this)
                {
                    i.Selected = false;
                }

                base.ClearItems();
                this.owner.Invalidate();
            }

            protected override void InsertItem(int index, ListViewDataItem item)
            {
                item.Selected = true;
                base.InsertItem(index, item);
                this.owner.Invalidate();
            }

            protected override void RemoveItem(int index)
            {
                this[index].Selected = false;
                base.RemoveItem(index);
                this.owner.Invalidate();
            }
        }
    }

    public class ListViewDataItemCollection : Collection<ListViewDataItem>
    {
        private readonly RadListViewElement owner;
        private bool internalChange;

        internal ListViewDataItemCollection(RadListViewElement owner)
        {
            this.owner = owner;
        }

        internal void AddInternal(ListViewDataItem item)
        {
            this.internalChange = true;
            try { this.Add(item); }
            finally { this.internalChange = false; }
        }

        internal void ClearInternal()
        {
            this.internalChange = true;
            try { this.Clear(); }
            finally { this.internalChange = false; }
        }

        protected override void InsertItem(int index, ListViewDataItem item)
        {
            item.Owner = this.owner;
            base.InsertItem(index, item);
            if (!this.internalChange)
            {
                this.owner.ItemsChanged();
            }
        }

        protected override void RemoveItem(int index)
        {
            this[index].Owner = null;
            base.RemoveItem(index);
            this.owner.ItemsChanged();
        }

        protected override void ClearItems()
        {
            foreach (ListViewDataItem i in this)
            {
                i.Owner = null;
            }

            base.ClearItems();
            if (!this.internalChange)
            {
                this.owner.ItemsChanged();
            }
        }
    }

    /// <summary>A list of data items shown as rows or icons.</summary>
    public class RadListView : RadControl
    {
        private RadListViewElement listViewElement;
        private int updateCount;

        public event EventHandler SelectedIndexChanged;
        public event ListViewVisualItemCreatingEventHandler VisualItemCreating;
        public event ListViewItemEventHandler ItemMouseEnter;
        public event ListViewItemEventHandler ItemMouseLeave;
        public event ListViewItemMouseEventHandler ItemMouseUp;
        public event ToolTipTextNeededEventHandler ToolTipTextNeeded;

        protected override void CreateChildItems(RadElement parent)
        {
            base.CreateChildItems(parent);
            this.listViewElement = this.CreateListViewElement();
            this.listViewElement.ListView = this;
            this.listViewElement.SelectedItemChanged += (s, e) =>
            {
                EventHandler h = this.SelectedIndexChanged;
                if (h != null) { h(this, EventArgs.Empty); }
            };
            parent.Children.Add(this.listViewElement);
        }

        protected virtual RadListViewElement CreateListViewElement()
        {
            return new RadListViewElement();
        }

        public RadListViewElement ListViewElement { get { return this.listViewElement; } }

        public ListViewDataItemCollection Items { get { return this.listViewElement.Items; } }

        public ListViewType ViewType
        {
            get { return this.listViewElement.ViewType; }
            set { this.listViewElement.ViewType = value; }
        }

        public Size ItemSize
        {
            get { return this.listViewElement.ItemSize; }
            set { this.listViewElement.ItemSize = value; }
        }

        /// <summary>
        /// AllowEdit, AllowRemove and ShowCheckBoxes are only stored. Items are never edited in
        /// place, never removed by key and never shown with check boxes here, as Telerik's list
        /// view does when these are set.
        /// </summary>
        public bool AllowEdit { get; set; }
        public bool AllowRemove { get; set; }
        public bool ShowCheckBoxes { get; set; }
        public bool FullRowSelect { get; set; } = true;

        public bool MultiSelect
        {
            get { return this.listViewElement.MultiSelect; }
            set { this.listViewElement.MultiSelect = value; }
        }

        public object DataSource
        {
            get { return this.listViewElement.DataSource; }
            set { this.listViewElement.DataSource = value; }
        }

        public string DisplayMember
        {
            get { return this.listViewElement.DisplayMember; }
            set { this.listViewElement.DisplayMember = value; }
        }

        public string ValueMember
        {
            get { return this.listViewElement.ValueMember; }
            set { this.listViewElement.ValueMember = value; }
        }

        public ListViewDataItem SelectedItem
        {
            get { return this.listViewElement.SelectedItem; }
            set { this.listViewElement.SelectedItem = value; }
        }

        public IList<ListViewDataItem> SelectedItems { get { return this.listViewElement.SelectedItems; } }

        public void BeginUpdate()
        {
            this.updateCount++;
            this.RootElement.SuspendLayout();
        }

        public void EndUpdate()
        {
            if (this.updateCount > 0 && --this.updateCount == 0)
            {
                this.RootElement.ResumeLayout(true);
                this.listViewElement.ItemsChanged();
            }
        }

        internal BaseListViewVisualItem RaiseVisualItemCreating(ListViewType viewType)
        {
            ListViewVisualItemCreatingEventHandler h = this.VisualItemCreating;
            if (h == null)
            {
                return null;
            }

            ListViewVisualItemCreatingEventArgs args = new ListViewVisualItemCreatingEventArgs(null);
            h(this, args);
            return args.VisualItem;
        }

        internal void RaiseItemEvent(BaseListViewVisualItem visual, int kind, MouseEventArgs e)
        {
            ListViewDataItem item = visual.Data;
            if (kind == 0)
            {
                ListViewItemEventHandler h = this.ItemMouseEnter;
                if (h != null) { h(this, new ListViewItemEventArgs(item)); }
                ToolTipTextNeededEventHandler t = this.ToolTipTextNeeded;
                // The handler gets a null ToolTip, and the text it leaves in ToolTipText is never
                // shown. Telerik's list view displays the returned text as a tooltip over the
                // item.
                if (t != null) { t(visual, new ToolTipTextNeededEventArgs(null, item.Text)); }
            }
            else if (kind == 1)
            {
                ListViewItemEventHandler h = this.ItemMouseLeave;
                if (h != null) { h(this, new ListViewItemEventArgs(item)); }
            }
            else
            {
                ListViewItemMouseEventHandler h = this.ItemMouseUp;
                if (h != null) { h(this, new ListViewItemMouseEventArgs(item, e)); }
            }
        }

        protected override Size DefaultSize { get { return new Size(240, 150); } }
    }
}
