// Stands in for the Telerik WinControls drop-down menus (Telerik.WinControls.UI): RadDropDownMenu, RadContextMenu,
// RadDropDownButtonElement, RadSplitButtonElement and the popup close types. A menu shows its Rad items through a
// WinForms ContextMenuStrip built when it opens; choosing an entry clicks the Rad item.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public enum RadPopupCloseReason
    {
        Mouse,
        Keyboard,
        CloseCalled,
        AppFocusChange
    }

    public class RadPopupClosingEventArgs : CancelEventArgs
    {
        public RadPopupClosingEventArgs(RadPopupCloseReason closeReason) { this.CloseReason = closeReason; }
        public RadPopupCloseReason CloseReason { get; private set; }
    }

    public class RadPopupClosedEventArgs : EventArgs
    {
        public RadPopupClosedEventArgs(RadPopupCloseReason closeReason) { this.CloseReason = closeReason; }
        public RadPopupCloseReason CloseReason { get; private set; }
    }

    public delegate void RadPopupClosingEventHandler(object sender, RadPopupClosingEventArgs args);
    public delegate void RadPopupClosedEventHandler(object sender, RadPopupClosedEventArgs args);

    /// <summary>A popup menu of Rad items.</summary>
    public class RadDropDownMenu : IDisposable
    {
        private readonly RadItemOwnerCollection items = new RadItemOwnerCollection();
        private ContextMenuStrip strip;
        private RadPopupCloseReason pendingReason = RadPopupCloseReason.Mouse;

        public RadDropDownMenu() { }

        public RadDropDownMenu(RadElement owner) { this.Owner = owner; }

        public event EventHandler DropDownOpening;
        public event EventHandler DropDownOpened;
        public event EventHandler DropDownClosed;
        public event RadPopupClosingEventHandler PopupClosing;
        public event RadPopupClosedEventHandler PopupClosed;

        public RadElement Owner { get; set; }

        public RadItemOwnerCollection Items { get { return this.items; } }

        /// <summary>
        /// ThemeName is only stored, so no theme reaches the menu strip. In Telerik, setting it
        /// applies that theme to the popup.
        /// </summary>
        public string ThemeName { get; set; }

        public Point Location { get { return this.strip == null ? Point.Empty : this.strip.Location; } }

        public bool IsVisible { get { return this.strip != null && this.strip.Visible; } }

        public void Show(Control control, Point location)
        {
            this.Build().Show(control, location);
        }

        public void Show(Point screenLocation)
        {
            this.Build().Show(screenLocation);
        }

        public void Show(int x, int y)
        {
            this.Show(new Point(x, y));
        }

        /// <summary>Shows the menu under an element of a control.</summary>
        public void Show(RadElement element, int offset, RadDirection direction)
        {
            // The direction argument is ignored, so the menu always opens below the element's left
            // edge, shifted down by the offset in pixels. Telerik instead places the popup on the
            // side of the element that the direction names.
            Rectangle r = element.ControlBoundingRectangle;
            Control c = element.ElementTree == null ? null : element.ElementTree.Control;
            if (c != null)
            {
                this.Show(c, new Point(r.Left, r.Bottom + offset));
            }
        }

        public void ClosePopup(RadPopupCloseReason reason)
        {
            if (this.strip != null && this.strip.Visible)
            {
                this.pendingReason = reason;
                this.strip.Close(ToolStripDropDownCloseReason.CloseCalled);
            }
        }

        public void Dispose()
        {
            if (this.strip != null)
            {
                this.strip.Dispose();
                this.strip = null;
            }
        }

        private ContextMenuStrip Build()
        {
            EventHandler opening = this.DropDownOpening;
            if (opening != null) { opening(this, EventArgs.Empty); }
            if (this.strip == null)
            {
                this.strip = new ContextMenuStrip();
                this.strip.Opened += (s, e) => { EventHandler h = this.DropDownOpened; if (h != null) { h(this, EventArgs.Empty); } };
                this.strip.Closing += this.OnStripClosing;
                this.strip.Closed += (s, e) =>
                {
                    RadPopupClosedEventHandler closed = this.PopupClosed;
                    if (closed != null) { closed(this, new RadPopupClosedEventArgs(this.pendingReason)); }
                    EventHandler h = this.DropDownClosed;
                    if (h != null) { h(this, EventArgs.Empty); }
                };
            }

            // The ToolStrip items are rebuilt from the Rad items on each open, so they are a
            // snapshot. A change to an item's text, state or image while the menu is open shows
            // only at the next open. Telerik's popup shows the Rad items themselves.
            this.strip.Items.Clear();
            this.strip.Items.AddRange(ToToolStripItems(this.items));
            return this.strip;
        }

        private void OnStripClosing(object sender, ToolStripDropDownClosingEventArgs e)
        {
            RadPopupCloseReason reason = e.CloseReason == ToolStripDropDownCloseReason.Keyboard ? RadPopupCloseReason.Keyboard
                : e.CloseReason == ToolStripDropDownCloseReason.AppFocusChange || e.CloseReason == ToolStripDropDownCloseReason.AppClicked ? RadPopupCloseReason.AppFocusChange
                : e.CloseReason == ToolStripDropDownCloseReason.CloseCalled ? this.pendingReason : RadPopupCloseReason.Mouse;
            this.pendingReason = reason;
            RadPopupClosingEventHandler h = this.PopupClosing;
            if (h != null)
            {
                RadPopupClosingEventArgs args = new RadPopupClosingEventArgs(reason);
                h(this, args);
                e.Cancel = args.Cancel;
            }
        }

        /// <summary>Shows a throw-away menu of the given items at a point of a control.</summary>
        internal static void ShowItems(RadItemOwnerCollection items, Control control, Point location)
        {
            ContextMenuStrip strip = new ContextMenuStrip();
            strip.Items.AddRange(ToToolStripItems(items));
            strip.Closed += (s, e) => strip.BeginInvoke(new MethodInvoker(strip.Dispose));
            strip.Show(control, location);
        }

        internal static ToolStripItem[] ToToolStripItems(RadItemOwnerCollection items)
        {
            ToolStripItem[] result = new ToolStripItem[items.Count];
            for (int i = 0; i < items.Count; i++)
            {
                result[i] = ToToolStripItem(items[i]);
            }

            return result;
        }

        private static ToolStripItem ToToolStripItem(RadItem item)
        {
            if (item is RadMenuSeparatorItem)
            {
                return new ToolStripSeparator();
            }

            // Only the text, enabled state, visibility, font, image, check state and tooltip carry
            // over to the menu entry. The item's colors, alignment and other styling don't, unlike
            // Telerik, which draws the item element itself.
            ToolStripMenuItem menuItem = new ToolStripMenuItem(item.Text);
            menuItem.Enabled = item.Enabled;
            menuItem.Visible = item.Visibility == ElementVisibility.Visible;
            menuItem.Font = item.Font;
            LightVisualElement visual = item as LightVisualElement;
            if (visual != null)
            {
                menuItem.Image = visual.Image;
            }

            RadMenuItem radMenuItem = item as RadMenuItem;
            if (radMenuItem != null)
            {
                menuItem.Checked = radMenuItem.IsChecked;
                menuItem.ToolTipText = radMenuItem.ToolTipText;
            }

            RadMenuItemBase baseItem = item as RadMenuItemBase;
            if (baseItem != null && baseItem.Items.Count > 0)
            {
                menuItem.DropDownOpening += (s, e) => baseItem.RaiseDropDownOpening();
                menuItem.DropDownOpened += (s, e) => baseItem.RaiseDropDownOpened();
                menuItem.DropDownClosed += (s, e) => baseItem.RaiseDropDownClosed();
                menuItem.DropDownItems.AddRange(ToToolStripItems(baseItem.Items));
            }
            else
            {
                menuItem.Click += (s, e) => item.PerformClick();
            }

            return menuItem;
        }
    }

    public enum RadDirection
    {
        Left, Right, Up, Down
    }

    /// <summary>A context menu: a drop-down menu shown at a point.</summary>
    public class RadContextMenu : Component
    {
        private readonly RadDropDownMenu dropDown = new RadDropDownMenu();

        public RadContextMenu() { }

        public RadContextMenu(IContainer container)
        {
            container.Add(this);
        }

        public RadItemOwnerCollection Items { get { return this.dropDown.Items; } }

        public RadDropDownMenu DropDown { get { return this.dropDown; } }

        public string ThemeName { get; set; }

        public void Show(Control control, Point location) { this.dropDown.Show(control, location); }

        public void Show(Point screenLocation) { this.dropDown.Show(screenLocation); }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.dropDown.Dispose();
            }

            base.Dispose(disposing);
        }
    }

    /// <summary>A button item (not a RadButtonElement: the shell's code tells the two apart) that opens a menu of its Items.</summary>
    public class RadDropDownButtonElement : RadButtonItem
    {
        private RadDropDownMenu dropDownMenu;
        private RadButtonElement actionButton;
        private RadButtonElement arrowButton;
        private Telerik.WinControls.Primitives.BorderPrimitive borderPrimitive;

        public event CancelEventHandler DropDownOpening;
        public event EventHandler DropDownOpened;
        public event EventHandler DropDownClosed;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.dropDownMenu = new RadDropDownMenu(this);
            this.dropDownMenu.DropDownOpened += (s, e) => { EventHandler h = this.DropDownOpened; if (h != null) { h(this, e); } };
            this.dropDownMenu.DropDownClosed += (s, e) => { EventHandler h = this.DropDownClosed; if (h != null) { h(this, e); } };
            this.actionButton = new RadButtonElement();
            this.actionButton.ShouldHandleMouseInput = false;
            this.actionButton.Visibility = ElementVisibility.Collapsed;
            this.Padding = new Padding(4, 2, 14, 2);
            this.arrowButton = new RadButtonElement();
            this.arrowButton.Text = "\u25BE";
            this.arrowButton.Padding = new Padding(0);
            this.arrowButton.Margin = new Padding(0, 0, -12, 0);
            this.arrowButton.StretchHorizontally = false;
            this.arrowButton.Alignment = ContentAlignment.MiddleRight;
            this.arrowButton.ShouldHandleMouseInput = false;
            this.borderPrimitive = new Telerik.WinControls.Primitives.BorderPrimitive();
            this.borderPrimitive.ForeColor = Color.Transparent;
            this.Children.Add(this.borderPrimitive);
            this.Children.Add(this.actionButton);
            this.Children.Add(this.arrowButton);
        }

        public Telerik.WinControls.Primitives.BorderPrimitive BorderElement { get { return this.borderPrimitive; } }

        public RadDropDownMenu DropDownMenu { get { return this.dropDownMenu; } }

        /// <summary>
        /// ArrowPosition is only stored, and the arrow stays on the right. In Telerik it moves the
        /// arrow to the side it names.
        /// </summary>
        public DropDownButtonArrowPosition ArrowPosition { get; set; }

        public RadItemOwnerCollection Items { get { return this.dropDownMenu.Items; } }

        public RadButtonElement ActionButton { get { return this.actionButton; } }

        public RadButtonElement ArrowButton { get { return this.arrowButton; } }

        public bool IsDropDownShown { get { return this.dropDownMenu.IsVisible; } }

        /// <summary>Opens the menu under the element unless DropDownOpening cancels.</summary>
        public void ShowDropDown()
        {
            CancelEventHandler h = this.DropDownOpening;
            if (h != null)
            {
                CancelEventArgs args = new CancelEventArgs();
                h(this, args);
                if (args.Cancel)
                {
                    return;
                }
            }

            this.dropDownMenu.Show(this, 0, RadDirection.Down);
        }

        public void HideDropDown()
        {
            this.dropDownMenu.ClosePopup(RadPopupCloseReason.CloseCalled);
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (this.OpensOnClick(e))
            {
                this.ShowDropDown();
            }
        }

        protected virtual bool OpensOnClick(EventArgs e)
        {
            return true;
        }
    }

    /// <summary>A split button: the action part clicks, the arrow part opens the menu.</summary>
    public class RadSplitButtonElement : RadDropDownButtonElement
    {
        private LinePrimitiveSeparator separator;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.separator = new LinePrimitiveSeparator();
            this.Children.Add(this.separator);
        }

        public Telerik.WinControls.Primitives.LinePrimitive ButtonSeparator { get { return this.separator; } }

        public RadItem DefaultItem { get; set; }

        /// <summary>Only a click on the arrow opens the menu; elsewhere the default item is clicked.</summary>
        protected override bool OpensOnClick(EventArgs e)
        {
            MouseEventArgs me = e as MouseEventArgs;
            if (me != null && this.ArrowButton.ControlBoundingRectangle.Contains(me.Location))
            {
                return true;
            }

            if (this.DefaultItem != null)
            {
                this.DefaultItem.PerformClick();
            }

            return false;
        }
    }

    internal sealed class LinePrimitiveSeparator : Telerik.WinControls.Primitives.LinePrimitive
    {
        public LinePrimitiveSeparator()
        {
            this.SeparatorOrientation = SepOrientation.Vertical;
            this.StretchHorizontally = false;
            this.Alignment = ContentAlignment.MiddleRight;
            this.Margin = new Padding(0, 0, 14, 0);
        }
    }
}
