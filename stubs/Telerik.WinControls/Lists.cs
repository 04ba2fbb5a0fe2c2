// Stands in for the Telerik WinForms list controls (Telerik.WinControls.UI): RadDropDownList, RadListControl,
// RadCheckedDropDownList, their data items (RadListDataItem) and visual items (RadListVisualItem), and the
// position/formatting event types. RadDropDownList is a ComboBox and RadListControl a ListBox: binding, selection
// and events are theirs; when a caller supplies its own visual items they are owner-drawn through them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.Enumerations;
using Telerik.WinControls.Paint;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.UI.Data;

namespace Telerik.WinControls
{
    public enum RadDropDownStyle
    {
        DropDown,
        DropDownList
    }
}

namespace Telerik.WinControls.UI.Data
{
    public delegate void PositionChangedEventHandler(object sender, PositionChangedEventArgs e);

    public class PositionChangedEventArgs : EventArgs
    {
        public PositionChangedEventArgs(int position) { this.Position = position; }
        public int Position { get; private set; }
    }
}

namespace Telerik.WinControls.UI
{
    /// <summary>What list items are read through: the WinForms list control behind a Rad list.</summary>
    internal interface IListItemsOwner
    {
        IList BaseItems { get; }
        string GetText(object item);
        object GetValue(object item);
        RadListElement ListElement { get; }
    }

    public class RadListDataItem
    {
        private string text;
        private object value;

        public RadListDataItem() { }
        public RadListDataItem(string text) { this.text = text; }
        public RadListDataItem(string text, object value) { this.text = text; this.value = value; }

        internal IListItemsOwner ItemsOwner { get; set; }

        public RadListElement Owner { get { return this.ItemsOwner == null ? null : this.ItemsOwner.ListElement; } }

        /// <summary>The bound object for a data-bound item; null for items added by hand.</summary>
        public object DataBoundItem { get; internal set; }

        public string Text
        {
            get
            {
                if (this.text == null && this.DataBoundItem != null && this.ItemsOwner != null)
                {
                    return this.ItemsOwner.GetText(this.DataBoundItem);
                }

                return this.text ?? string.Empty;
            }
            set { this.text = value; }
        }

        public object Value
        {
            get
            {
                if (this.value == null && this.DataBoundItem != null && this.ItemsOwner != null)
                {
                    return this.ItemsOwner.GetValue(this.DataBoundItem);
                }

                return this.value ?? this.text;
            }
            set { this.value = value; }
        }

        public object Tag { get; set; }

        public Image Image { get; set; }

        private Font font;

        /// <summary>The item's font: its own, else its list's, else the default control font.</summary>
        public Font Font
        {
            get
            {
                if (this.font != null)
                {
                    return this.font;
                }

                RadListElement owner = this.Owner;
                return owner != null ? owner.Font : Control.DefaultFont;
            }
            set { this.font = value; }
        }

        /// <summary>
        /// Enabled is only stored: a disabled item can still be selected and is drawn like any
        /// other. In Telerik, a disabled item cannot be selected.
        /// </summary>
        public bool Enabled { get; set; } = true;

        /// <summary>
        /// Selected is a plain flag. Setting it does not change the control's selection, and
        /// selecting an item does not set it. In Telerik it follows the list's selection.
        /// </summary>
        public bool Selected { get; set; }

        public override string ToString() { return this.Text; }
    }

    public class RadCheckedListDataItem : RadListDataItem
    {
        public RadCheckedListDataItem() { }
        public RadCheckedListDataItem(string text) : base(text) { }

        public bool Checked { get; set; }
    }

    /// <summary>The items of a Rad list, read from and written to the WinForms list behind it.</summary>
    public class RadListDataItemCollection : IList<RadListDataItem>
    {
        private readonly IListItemsOwner owner;
        private readonly Func<RadListDataItem> factory;
        private readonly Dictionary<object, RadListDataItem> wrappers = new Dictionary<object, RadListDataItem>();

        internal RadListDataItemCollection(IListItemsOwner owner, Func<RadListDataItem> factory)
        {
            this.owner = owner;
            this.factory = factory;
        }

        internal RadListDataItem Wrap(object item)
        {
            if (item == null)
            {
                return null;
            }

            RadListDataItem data = item as RadListDataItem;
            if (data != null)
            {
                data.ItemsOwner = this.owner;
                return data;
            }

            if (!this.wrappers.TryGetValue(item, out data))
            {
                data = this.factory();
                data.DataBoundItem = item;
                data.ItemsOwner = this.owner;
                this.wrappers[item] = data;
            }

            return data;
        }

        internal static object Unwrap(RadListDataItem item)
        {
            return item == null ? null : item.DataBoundItem ?? item;
        }

        public RadListDataItem this[int index]
        {
            get { return this.Wrap(this.owner.BaseItems[index]); }
            set { this.owner.BaseItems[index] = Unwrap(value); }
        }

        public int Count { get { return this.owner.BaseItems.Count; } }

        public bool IsReadOnly { get { return false; } }

        public void Add(RadListDataItem item)
        {
            item.ItemsOwner = this.owner;
            this.owner.BaseItems.Add(item);
        }

        public void Add(string text)
        {
            this.Add(this.CreateItem(text));
        }

        public void AddRange(IEnumerable<string> texts)
        {
            foreach (string t in texts)
            {
                this.Add(t);
            }
        }

        public void AddRange(IEnumerable<RadListDataItem> items)
        {
            foreach (RadListDataItem i in items)
            {
                this.Add(i);
            }
        }

        private RadListDataItem CreateItem(string text)
        {
            RadListDataItem item = this.factory();
            item.Text = text;
            return item;
        }

        public void Clear() { this.owner.BaseItems.Clear(); this.wrappers.Clear(); }

        public bool Contains(RadListDataItem item) { return this.IndexOf(item) >= 0; }

        /// <summary>True when an item shows the given text.</summary>
        public bool Contains(string text)
        {
            foreach (RadListDataItem i in this)
            {
                if (i.Text == text)
                {
                    return true;
                }
            }

            return false;
        }

        public void CopyTo(RadListDataItem[] array, int arrayIndex)
        {
            for (int i = 0; i < this.Count; i++)
            {
                array[arrayIndex + i] = this[i];
            }
        }

        public IEnumerator<RadListDataItem> GetEnumerator()
        {
            for (int i = 0; i < this.Count; i++)
            {
                yield return this[i];
            }
        }

        IEnumerator IEnumerable.GetEnumerator() { return this.GetEnumerator(); }

        public int IndexOf(RadListDataItem item) { return this.owner.BaseItems.IndexOf(Unwrap(item)); }

        public void Insert(int index, RadListDataItem item)
        {
            item.ItemsOwner = this.owner;
            this.owner.BaseItems.Insert(index, item);
        }

        public bool Remove(RadListDataItem item)
        {
            int i = this.IndexOf(item);
            if (i < 0)
            {
                return false;
            }

            this.RemoveAt(i);
            return true;
        }

        public void RemoveAt(int index) { this.owner.BaseItems.RemoveAt(index); }
    }

    public class CreatingVisualListItemEventArgs : EventArgs
    {
        public RadListVisualItem VisualItem { get; set; }
    }

    public delegate void CreatingVisualListItemEventHandler(object sender, CreatingVisualListItemEventArgs args);

    public class VisualItemFormattingEventArgs : EventArgs
    {
        public VisualItemFormattingEventArgs(RadListVisualItem visualItem) { this.VisualItem = visualItem; }
        public RadListVisualItem VisualItem { get; private set; }
    }

    public delegate void VisualListItemFormattingEventHandler(object sender, VisualItemFormattingEventArgs args);

    public class RadCheckedListDataItemEventArgs : EventArgs
    {
        public RadCheckedListDataItemEventArgs(RadCheckedListDataItem item) { this.Item = item; }
        public RadCheckedListDataItem Item { get; private set; }
    }

    public delegate void RadCheckedListDataItemEventHandler(object sender, RadCheckedListDataItemEventArgs e);

    /// <summary>The element that shows one list item.</summary>
    public class RadListVisualItem : LightVisualElement
    {
        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.TextAlignment = ContentAlignment.MiddleLeft;
            this.Padding = new Padding(2, 0, 2, 0);
        }

        public RadListDataItem Data { get; private set; }

        public virtual void Attach(RadListDataItem data, object context)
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
    }

    public class RadCheckedListVisualItem : RadListVisualItem
    {
        private RadToggleButtonElement checkBox;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.checkBox = this.CreateCheckBoxElement();
            this.checkBox.StretchHorizontally = false;
            this.checkBox.Alignment = ContentAlignment.MiddleLeft;
            this.Children.Add(this.checkBox);
        }

        protected virtual RadToggleButtonElement CreateCheckBoxElement()
        {
            return new RadToggleButtonElement();
        }

        public RadToggleButtonElement CheckBox { get { return this.checkBox; } }

        /// <summary>
        /// The check box only takes its state from Checked when an item is attached. Clicking the
        /// check box does not write back to Checked, unlike Telerik's checked visual item, which
        /// keeps the two in step.
        /// </summary>
        public override void Attach(RadListDataItem data, object context)
        {
            base.Attach(data, context);
            RadCheckedListDataItem item = data as RadCheckedListDataItem;
            if (item != null)
            {
                this.checkBox.ToggleState = item.Checked ? ToggleState.On : ToggleState.Off;
            }
        }
    }

    /// <summary>The list part of a Rad list. Inside a RadDropDownList/RadListControl it reads the WinForms list;
    /// on its own (a drop-down list element in a ribbon) it keeps its items itself.</summary>
    public class RadListElement : LightVisualElement, IListItemsOwner
    {
        private readonly ListControl control;
        private readonly IListItemsOwner owner;
        private readonly NotifyingList ownItems;
        private readonly RadListDataItemCollection items;
        private int itemHeight = 18;

        public RadListElement()
        {
            this.ownItems = new NotifyingList(this);
            this.owner = this;
            this.items = new RadListDataItemCollection(this, () => new RadListDataItem());
        }

        internal RadListElement(ListControl control, IListItemsOwner owner, RadListDataItemCollection items)
        {
            this.control = control;
            this.owner = owner;
            this.items = items;
        }

        public event Telerik.WinControls.Data.NotifyCollectionChangedEventHandler ItemsChanged;

        public RadListDataItemCollection Items { get { return this.items; } }

        public int ItemHeight
        {
            get
            {
                ComboBox c = this.control as ComboBox;
                if (c != null) { return c.ItemHeight; }
                ListBox l = this.control as ListBox;
                return l != null ? l.ItemHeight : this.itemHeight;
            }
            set
            {
                this.itemHeight = value;
                ComboBox c = this.control as ComboBox;
                if (c != null) { c.DrawMode = c.DrawMode == DrawMode.Normal ? DrawMode.OwnerDrawFixed : c.DrawMode; c.ItemHeight = value; }
                ListBox l = this.control as ListBox;
                if (l != null) { l.DrawMode = l.DrawMode == DrawMode.Normal ? DrawMode.OwnerDrawFixed : l.DrawMode; l.ItemHeight = value; }
            }
        }

        IList IListItemsOwner.BaseItems { get { return this.ownItems; } }
        string IListItemsOwner.GetText(object item) { return Convert.ToString(item); }
        object IListItemsOwner.GetValue(object item) { return item; }
        RadListElement IListItemsOwner.ListElement { get { return this; } }

        internal void RaiseItemsChanged(Telerik.WinControls.Data.NotifyCollectionChangedAction action)
        {
            Telerik.WinControls.Data.NotifyCollectionChangedEventHandler h = this.ItemsChanged;
            if (h != null)
            {
                h(this, new Telerik.WinControls.Data.NotifyCollectionChangedEventArgs(action));
            }
        }

        private sealed class NotifyingList : System.Collections.ObjectModel.Collection<object>
        {
            private readonly RadListElement owner;

            public NotifyingList(RadListElement owner) { this.owner = owner; }

            protected override void InsertItem(int index, object item)
            {
                base.InsertItem(index, item);
                this.owner.RaiseItemsChanged(Telerik.WinControls.Data.NotifyCollectionChangedAction.Add);
            }

            protected override void RemoveItem(int index)
            {
                base.RemoveItem(index);
                this.owner.RaiseItemsChanged(Telerik.WinControls.Data.NotifyCollectionChangedAction.Remove);
            }

            protected override void SetItem(int index, object item)
            {
                base.SetItem(index, item);
                this.owner.RaiseItemsChanged(Telerik.WinControls.Data.NotifyCollectionChangedAction.Replace);
            }

            protected override void ClearItems()
            {
                base.ClearItems();
                this.owner.RaiseItemsChanged(Telerik.WinControls.Data.NotifyCollectionChangedAction.Reset);
            }
        }
    }

    public class RadDropDownListEditableAreaElement : LightVisualElement
    {
    }

    public class RadDropDownListArrowButtonElement : RadButtonElement
    {
    }

    /// <summary>A drop-down list element: fill, border, and a layout of editable area and arrow. Inside a
    /// RadDropDownList it describes the ComboBox; on its own it shows the selected text and opens its items in a menu.</summary>
    public class RadDropDownListElement : LightVisualElement
    {
        private RadDropDownListEditableAreaElement editableElement;
        private RadDropDownListArrowButtonElement arrowButton;
        private RadListElement listElement;
        private RadDropDownList hostControl;
        private int selectedIndex = -1;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.editableElement = new RadDropDownListEditableAreaElement();
            this.editableElement.ShouldHandleMouseInput = false;
            this.editableElement.TextAlignment = ContentAlignment.MiddleLeft;
            this.arrowButton = new RadDropDownListArrowButtonElement();
            this.arrowButton.Text = "\u25BE";
            this.arrowButton.ShouldHandleMouseInput = false;
            this.arrowButton.StretchHorizontally = false;
            StackLayoutElement layout = new StackLayoutElement();
            layout.Children.Add(this.editableElement);
            layout.Children.Add(this.arrowButton);
            BorderPrimitive border = new BorderPrimitive();
            border.ForeColor = SystemColors.ControlDark;
            this.Children.Add(new FillPrimitive());
            this.Children.Add(border);
            this.Children.Add(layout);
            this.listElement = new RadListElement();
            this.listElement.ItemsChanged += (s, e) => { if (this.selectedIndex >= this.Items.Count) { this.SelectedIndex = this.Items.Count - 1; } };
        }

        public event PositionChangedEventHandler SelectedIndexChanged;
        public event EventHandler SelectedValueChanged;

        public RadDropDownStyle DropDownStyle { get; set; }

        public RadDropDownListEditableAreaElement EditableElement { get { return this.editableElement; } }

        public RadListElement ListElement
        {
            get { return this.listElement; }
            internal set { this.listElement = value; }
        }

        internal RadDropDownList HostControl
        {
            get { return this.hostControl; }
            set { this.hostControl = value; }
        }

        public RadListDataItemCollection Items { get { return this.listElement.Items; } }

        public int ItemHeight
        {
            get { return this.listElement.ItemHeight; }
            set { this.listElement.ItemHeight = value; }
        }

        public int SelectedIndex
        {
            get { return this.hostControl != null ? this.hostControl.SelectedIndex : this.selectedIndex; }
            set
            {
                if (this.hostControl != null)
                {
                    this.hostControl.SelectedIndex = value;
                    return;
                }

                if (value < -1 || value >= this.Items.Count)
                {
                    throw new ArgumentOutOfRangeException("value");
                }

                if (this.selectedIndex == value)
                {
                    return;
                }

                this.selectedIndex = value;
                this.Text = value < 0 ? string.Empty : this.Items[value].Text;
                PositionChangedEventHandler h = this.SelectedIndexChanged;
                if (h != null) { h(this, new PositionChangedEventArgs(value)); }
                EventHandler v = this.SelectedValueChanged;
                if (v != null) { v(this, EventArgs.Empty); }
            }
        }

        public RadListDataItem SelectedItem
        {
            get
            {
                if (this.hostControl != null)
                {
                    return this.hostControl.SelectedItem;
                }

                return this.selectedIndex >= 0 && this.selectedIndex < this.Items.Count ? this.Items[this.selectedIndex] : null;
            }
            set { this.SelectedIndex = value == null ? -1 : this.Items.IndexOf(value); }
        }

        public object SelectedValue
        {
            get { RadListDataItem item = this.SelectedItem; return item == null ? null : item.Value; }
        }

        /// <summary>The text in the editable area (the selected item's text, or what the caller set).</summary>
        public override string Text
        {
            get { return base.Text; }
            set
            {
                base.Text = value;
                if (this.editableElement != null)
                {
                    this.editableElement.Text = value;
                }
            }
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (this.hostControl != null || this.Items.Count == 0 || this.ElementTree == null || this.ElementTree.Control == null)
            {
                return;
            }

            // Without a host control, the items open in a WinForms context menu rather than in
            // Telerik's drop-down popup list.
            ContextMenuStrip menu = new ContextMenuStrip();
            for (int i = 0; i < this.Items.Count; i++)
            {
                int index = i;
                ToolStripMenuItem entry = new ToolStripMenuItem(this.Items[i].Text);
                entry.Checked = i == this.selectedIndex;
                entry.Click += (s, a) => this.SelectedIndex = index;
                menu.Items.Add(entry);
            }

            menu.Closed += (s, a) => menu.BeginInvoke(new MethodInvoker(menu.Dispose));
            Rectangle r = this.ControlBoundingRectangle;
            menu.Show(this.ElementTree.Control, new Point(r.Left, r.Bottom));
        }
    }

    public class CheckedDropDownAutoCompleteBoxElement : LightVisualElement
    {
    }

    public class RadCheckedDropDownListElement : RadDropDownListElement
    {
        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.EditableElement.Children.Add(new CheckedDropDownAutoCompleteBoxElement());
        }
    }

    /// <summary>Draws list items through visual items the caller creates (CreatingVisualListItem).</summary>
    internal sealed class VisualItemPainter
    {
        private readonly Dictionary<int, RadListVisualItem> cache = new Dictionary<int, RadListVisualItem>();

        public void Reset()
        {
            this.cache.Clear();
        }

        public void Draw(DrawItemEventArgs e, Control control, RadListDataItem data, Func<RadListVisualItem> create, Action<RadListVisualItem> formatting)
        {
            e.DrawBackground();
            if (e.Index < 0 || data == null)
            {
                return;
            }

            RadListVisualItem visual;
            if (!this.cache.TryGetValue(e.Index, out visual))
            {
                visual = create();
                this.cache[e.Index] = visual;
            }

            if (visual.Data != data)
            {
                visual.Attach(data, null);
            }
            else
            {
                visual.Synchronize();
            }

            visual.Font = control.Font;
            visual.ForeColor = e.ForeColor;
            formatting(visual);
            visual.Measure(e.Bounds.Size);
            visual.Arrange(new RectangleF(0, 0, e.Bounds.Width, e.Bounds.Height));
            System.Drawing.Drawing2D.GraphicsState state = e.Graphics.Save();
            try
            {
                e.Graphics.TranslateTransform(e.Bounds.X, e.Bounds.Y);
                e.Graphics.IntersectClip(new Rectangle(0, 0, e.Bounds.Width, e.Bounds.Height));
                visual.Paint(new RadGdiGraphics(e.Graphics), Rectangle.Empty);
            }
            finally
            {
                e.Graphics.Restore(state);
            }

            e.DrawFocusRectangle();
        }
    }

    /// <summary>A drop-down list: a ComboBox with Rad items, selection events by position and visual items.</summary>
    public class RadDropDownList : ComboBox, IComponentTreeHandler, IListItemsOwner, ISupportInitialize
    {
        /// <summary>
        /// This stub derives from the WinForms ComboBox, so the text box, list and drop-down are
        /// the ComboBox's own. Telerik's RadDropDownList is a RadControl that draws them as
        /// elements. BeginInit and EndInit do nothing here.
        /// </summary>
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        /// <summary>Binds a list, or any other enumerable (such as the editor's registered fonts) as a list of its items.</summary>
        public new object DataSource
        {
            get { return base.DataSource; }
            set
            {
                IEnumerable items = value as IEnumerable;
                base.DataSource = items == null || value is string || value is IList || value is IListSource
                    ? value : new ArrayList(new List<object>(items.Cast<object>()));
            }
        }

        private readonly ComponentThemableElementTree tree;
        private readonly RadDropDownListElement dropDownListElement;
        private readonly RadListElement listElement;
        private readonly RadListDataItemCollection items;
        private readonly VisualItemPainter painter = new VisualItemPainter();
        private ComponentInputBehavior behavior;
        private CreatingVisualListItemEventHandler creatingVisualListItem;
        private VisualListItemFormattingEventHandler visualItemFormatting;

        public RadDropDownList()
        {
            this.dropDownListElement = this.CreateDropDownListElement();
            this.items = new RadListDataItemCollection(this, this.CreateDataItem);
            this.listElement = new RadListElement(this, this, this.items);
            this.dropDownListElement.ListElement = this.listElement;
            this.dropDownListElement.HostControl = this;
            this.tree = HostedElementTree.Create(this, this.dropDownListElement);
            this.DropDownStyle = RadDropDownStyle.DropDown;
        }

        internal virtual RadDropDownListElement CreateDropDownListElement()
        {
            return new RadDropDownListElement();
        }

        internal virtual RadListDataItem CreateDataItem()
        {
            return new RadListDataItem();
        }

        public new event PositionChangedEventHandler SelectedIndexChanged;
        public new event EventHandler SelectedValueChanged;

        public event CreatingVisualListItemEventHandler CreatingVisualListItem
        {
            add { this.creatingVisualListItem += value; this.DrawMode = DrawMode.OwnerDrawFixed; }
            remove { this.creatingVisualListItem -= value; }
        }

        public event VisualListItemFormattingEventHandler VisualItemFormatting
        {
            add { this.visualItemFormatting += value; this.DrawMode = DrawMode.OwnerDrawFixed; }
            remove { this.visualItemFormatting -= value; }
        }

        public RadDropDownListElement DropDownListElement { get { return this.dropDownListElement; } }

        public RadListElement ListElement { get { return this.listElement; } }

        public new RadListDataItemCollection Items { get { return this.items; } }

        public new RadDropDownStyle DropDownStyle
        {
            get { return base.DropDownStyle == ComboBoxStyle.DropDownList ? RadDropDownStyle.DropDownList : RadDropDownStyle.DropDown; }
            set
            {
                base.DropDownStyle = value == RadDropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;
                this.dropDownListElement.DropDownStyle = value;
            }
        }

        /// <summary>The selected item as a Rad data item (bound objects are wrapped, DataBoundItem holds them).</summary>
        public new RadListDataItem SelectedItem
        {
            get { return this.items.Wrap(base.SelectedItem); }
            set { base.SelectedItem = RadListDataItemCollection.Unwrap(value); }
        }

        /// <summary>Selects by value: the bound ValueMember, or the item's Value when not bound.</summary>
        public new object SelectedValue
        {
            get
            {
                if (!string.IsNullOrEmpty(this.ValueMember) || this.DataSource != null)
                {
                    return base.SelectedValue;
                }

                RadListDataItem item = this.SelectedItem;
                return item == null ? null : item.Value;
            }
            set
            {
                if (!string.IsNullOrEmpty(this.ValueMember))
                {
                    base.SelectedValue = value;
                    return;
                }

                for (int i = 0; i < this.items.Count; i++)
                {
                    if (object.Equals(this.items[i].Value, value) || object.Equals(this.items[i].DataBoundItem, value))
                    {
                        this.SelectedIndex = i;
                        return;
                    }
                }

                this.SelectedIndex = -1;
            }
        }

        /// <summary>
        /// These members are only stored. NullText, for one, is never drawn when nothing is
        /// selected, whereas Telerik shows it as a placeholder. None of the auto-complete,
        /// description or focus-cue members change behavior here.
        /// </summary>
        public string AutoCompleteDisplayMember { get; set; }
        public string AutoCompleteValueMember { get; set; }
        public string DescriptionTextMember { get; set; }
        public bool AllowShowFocusCues { get; set; }
        public string NullText { get; set; }

        public void Rebind()
        {
            object source = this.DataSource;
            if (source != null)
            {
                this.DataSource = null;
                this.DataSource = source;
            }

            this.painter.Reset();
            this.Invalidate();
        }

        public new AutoCompleteMode AutoCompleteMode
        {
            get { return base.AutoCompleteMode; }
            set
            {
                base.AutoCompleteMode = value;
                if (value != AutoCompleteMode.None)
                {
                    this.AutoCompleteSource = AutoCompleteSource.ListItems;
                }
            }
        }

        /// <summary>
        /// ThemeName is only stored, and no theme is applied to the control. In Telerik, setting it
        /// restyles the control.
        /// </summary>
        public string ThemeName { get; set; }
        public RootRadElement RootElement { get { return this.tree.RootElement; } }
        public ComponentThemableElementTree ElementTree { get { return this.tree; } }
        public ComponentInputBehavior Behavior { get { return this.behavior ?? (this.behavior = new ComponentInputBehavior(this)); } }
        public RadElement GetChildAt(int index) { return this.RootElement.GetChildAt(index); }

        IList IListItemsOwner.BaseItems { get { return base.Items; } }
        string IListItemsOwner.GetText(object item) { return this.GetItemText(item); }
        object IListItemsOwner.GetValue(object item) { return string.IsNullOrEmpty(this.ValueMember) ? item : this.FilterItemOnProperty(item, this.ValueMember); }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            PositionChangedEventHandler h = this.SelectedIndexChanged;
            if (h != null) { h(this, new PositionChangedEventArgs(this.SelectedIndex)); }
        }

        protected override void OnSelectedValueChanged(EventArgs e)
        {
            base.OnSelectedValueChanged(e);
            EventHandler h = this.SelectedValueChanged;
            if (h != null) { h(this, e); }
        }

        protected override void OnDataSourceChanged(EventArgs e)
        {
            this.painter.Reset();
            base.OnDataSourceChanged(e);
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            RadListDataItem data = e.Index >= 0 && e.Index < this.items.Count ? this.items[e.Index] : null;
            this.painter.Draw(e, this, data, this.CreateVisualItem, this.FormatVisualItem);
            base.OnDrawItem(e);
        }

        private RadListVisualItem CreateVisualItem()
        {
            CreatingVisualListItemEventArgs args = new CreatingVisualListItemEventArgs();
            if (this.creatingVisualListItem != null)
            {
                this.creatingVisualListItem(this, args);
            }

            return args.VisualItem ?? this.CreateDefaultVisualItem();
        }

        internal virtual RadListVisualItem CreateDefaultVisualItem()
        {
            return new RadListVisualItem();
        }

        private void FormatVisualItem(RadListVisualItem visual)
        {
            if (this.visualItemFormatting != null)
            {
                this.visualItemFormatting(this, new VisualItemFormattingEventArgs(visual));
            }
        }
    }

    /// <summary>A drop-down list whose items carry a check mark; picking an item toggles it.</summary>
    public class RadCheckedDropDownList : RadDropDownList
    {
        private readonly PopupHandle popup;

        public RadCheckedDropDownList()
        {
            this.popup = new PopupHandle(this);
            this.DrawMode = DrawMode.OwnerDrawFixed;
        }

        public event RadCheckedListDataItemEventHandler ItemCheckedChanged;

        public string CheckedMember { get; set; }

        /// <summary>
        /// Hide and Show only close and open the ComboBox drop-down. Telerik's Popup is a popup
        /// form with its own members.
        /// </summary>
        public PopupHandle Popup { get { return this.popup; } }

        /// <summary>
        /// The height of a set size is dropped and always reads back as zero. The width is raised
        /// to at least the control's width. Telerik's DropDownMinSize keeps both dimensions as
        /// given.
        /// </summary>
        public Size DropDownMinSize
        {
            get { return new Size(this.DropDownWidth, 0); }
            set { this.DropDownWidth = Math.Max(this.Width, value.Width); }
        }

        internal override RadDropDownListElement CreateDropDownListElement()
        {
            return new RadCheckedDropDownListElement();
        }

        internal override RadListDataItem CreateDataItem()
        {
            return new RadCheckedListDataItem();
        }

        internal override RadListVisualItem CreateDefaultVisualItem()
        {
            return new RadCheckedListVisualItem();
        }

        protected override void OnDataSourceChanged(EventArgs e)
        {
            base.OnDataSourceChanged(e);
            if (string.IsNullOrEmpty(this.CheckedMember))
            {
                return;
            }

            foreach (RadListDataItem item in this.Items)
            {
                RadCheckedListDataItem c = item as RadCheckedListDataItem;
                if (c != null && c.DataBoundItem != null)
                {
                    object value = this.FilterItemOnProperty(c.DataBoundItem, this.CheckedMember);
                    c.Checked = value is bool && (bool)value;
                }
            }
        }

        /// <summary>
        /// Here, committing a selection toggles the chosen item's check. Telerik instead toggles
        /// through a check box on each item in its popup.
        /// </summary>
        protected override void OnSelectionChangeCommitted(EventArgs e)
        {
            base.OnSelectionChangeCommitted(e);
            RadCheckedListDataItem item = this.SelectedItem as RadCheckedListDataItem;
            if (item == null)
            {
                return;
            }

            item.Checked = !item.Checked;
            if (!string.IsNullOrEmpty(this.CheckedMember) && item.DataBoundItem != null)
            {
                PropertyDescriptor p = TypeDescriptor.GetProperties(item.DataBoundItem)[this.CheckedMember];
                if (p != null && !p.IsReadOnly)
                {
                    p.SetValue(item.DataBoundItem, item.Checked);
                }
            }

            this.Invalidate();
            RadCheckedListDataItemEventHandler h = this.ItemCheckedChanged;
            if (h != null) { h(this, new RadCheckedListDataItemEventArgs(item)); }
        }

        /// <summary>The drop-down part of the list.</summary>
        public sealed class PopupHandle
        {
            private readonly ComboBox owner;

            internal PopupHandle(ComboBox owner) { this.owner = owner; }

            public void Hide() { this.owner.DroppedDown = false; }

            public void Show() { this.owner.DroppedDown = true; }
        }
    }

    /// <summary>A list box of Rad items, with selection events by position and visual items.</summary>
    public class RadListControl : ListBox, IComponentTreeHandler, IListItemsOwner, ISupportInitialize
    {
        /// <summary>
        /// This stub derives from the WinForms ListBox, so scrolling, selection and drawing are the
        /// ListBox's own. Telerik's RadListControl is a RadControl that shows its items as
        /// elements. BeginInit and EndInit do nothing here.
        /// </summary>
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private readonly ComponentThemableElementTree tree;
        private readonly RadListElement listElement;
        private readonly RadListDataItemCollection items;
        private readonly VisualItemPainter painter = new VisualItemPainter();
        private ComponentInputBehavior behavior;
        private CreatingVisualListItemEventHandler creatingVisualListItem;
        private VisualListItemFormattingEventHandler visualItemFormatting;

        public RadListControl()
        {
            this.items = new RadListDataItemCollection(this, () => new RadListDataItem());
            this.listElement = new RadListElement(this, this, this.items);
            this.tree = HostedElementTree.Create(this, this.listElement);
            this.IntegralHeight = false;
        }

        public new event PositionChangedEventHandler SelectedIndexChanged;

        public event CreatingVisualListItemEventHandler CreatingVisualListItem
        {
            add { this.creatingVisualListItem += value; this.DrawMode = DrawMode.OwnerDrawFixed; }
            remove { this.creatingVisualListItem -= value; }
        }

        public event VisualListItemFormattingEventHandler VisualItemFormatting
        {
            add { this.visualItemFormatting += value; this.DrawMode = DrawMode.OwnerDrawFixed; }
            remove { this.visualItemFormatting -= value; }
        }

        public RadListElement ListElement { get { return this.listElement; } }

        public new RadListDataItemCollection Items { get { return this.items; } }

        public new RadListDataItem SelectedItem
        {
            get { return this.items.Wrap(base.SelectedItem); }
            set { base.SelectedItem = RadListDataItemCollection.Unwrap(value); }
        }

        public new object SelectedValue
        {
            get
            {
                if (!string.IsNullOrEmpty(this.ValueMember) || this.DataSource != null)
                {
                    return base.SelectedValue;
                }

                RadListDataItem item = this.SelectedItem;
                return item == null ? null : item.Value;
            }
            set
            {
                if (!string.IsNullOrEmpty(this.ValueMember))
                {
                    base.SelectedValue = value;
                    return;
                }

                for (int i = 0; i < this.items.Count; i++)
                {
                    RadListDataItem item = this.items[i];
                    if (object.Equals(item.Value, value) || object.Equals(item.DataBoundItem, value) || (value is string && item.Text == (string)value))
                    {
                        this.SelectedIndex = i;
                        return;
                    }
                }

                this.SelectedIndex = -1;
            }
        }

        public void Rebind()
        {
            object source = this.DataSource;
            if (source != null)
            {
                this.DataSource = null;
                this.DataSource = source;
            }

            this.painter.Reset();
            this.Invalidate();
        }

        public string ThemeName { get; set; }
        public RootRadElement RootElement { get { return this.tree.RootElement; } }
        public ComponentThemableElementTree ElementTree { get { return this.tree; } }
        public ComponentInputBehavior Behavior { get { return this.behavior ?? (this.behavior = new ComponentInputBehavior(this)); } }
        public RadElement GetChildAt(int index) { return this.RootElement.GetChildAt(index); }

        IList IListItemsOwner.BaseItems { get { return base.Items; } }
        string IListItemsOwner.GetText(object item) { return this.GetItemText(item); }
        object IListItemsOwner.GetValue(object item) { return string.IsNullOrEmpty(this.ValueMember) ? item : this.FilterItemOnProperty(item, this.ValueMember); }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            PositionChangedEventHandler h = this.SelectedIndexChanged;
            if (h != null) { h(this, new PositionChangedEventArgs(this.SelectedIndex)); }
        }

        protected override void OnDataSourceChanged(EventArgs e)
        {
            this.painter.Reset();
            base.OnDataSourceChanged(e);
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            RadListDataItem data = e.Index >= 0 && e.Index < this.items.Count ? this.items[e.Index] : null;
            this.painter.Draw(e, this, data, this.CreateVisualItem, this.FormatVisualItem);
            base.OnDrawItem(e);
        }

        private RadListVisualItem CreateVisualItem()
        {
            CreatingVisualListItemEventArgs args = new CreatingVisualListItemEventArgs();
            if (this.creatingVisualListItem != null)
            {
                this.creatingVisualListItem(this, args);
            }

            return args.VisualItem ?? new RadListVisualItem();
        }

        private void FormatVisualItem(RadListVisualItem visual)
        {
            if (this.visualItemFormatting != null)
            {
                this.visualItemFormatting(this, new VisualItemFormattingEventArgs(visual));
            }
        }
    }
}
