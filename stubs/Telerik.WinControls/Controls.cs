// Stands in for the Telerik WinForms editor controls (Telerik.WinControls.UI): RadLabel, RadButton, RadToggleButton,
// RadCheckBox, RadRadioButton, RadTextBox(Control), RadSpinEditor, RadSeparator, RadGroupBox, RadPanel,
// RadScrollablePanel, RadColorBox, RadDropDownButton. Each derives from the WinForms control it resembles, so it
// draws, takes input and raises its events, and carries the Telerik members the callers use.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.Enumerations;
using Telerik.WinControls.Primitives;

namespace Telerik.WinControls.UI
{
    /// <summary>The element tree a WinForms-derived Rad control carries for callers that reach its RootElement.</summary>
    internal sealed class HostedElementTree
    {
        public static ComponentThemableElementTree Create(IComponentTreeHandler owner, params RadElement[] children)
        {
            ComponentThemableElementTree tree = new ComponentThemableElementTree(owner);
            RootRadElement root = new RootRadElement();
            foreach (RadElement c in children)
            {
                root.Children.Add(c);
            }

            tree.RootElement = root;
            return tree;
        }
    }

    public class RadLabel : Label, IComponentTreeHandler, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private readonly RadLabelElement labelElement;
        private readonly ComponentThemableElementTree tree;
        private ComponentInputBehavior behavior;

        public RadLabel()
        {
            this.labelElement = new RadLabelElement();
            this.labelElement.Children.Add(new TextPrimitive());
            this.tree = HostedElementTree.Create(this, this.labelElement);
            this.AutoSize = true;
        }

        public RadLabelElement LabelElement { get { return this.labelElement; } }

        public ContentAlignment TextAlignment
        {
            get { return this.TextAlign; }
            set { this.TextAlign = value; }
        }

        /// <summary>Wrapping: an auto-sized label that wraps keeps its width and grows in height.</summary>
        [DefaultValue(true)]
        public bool TextWrap { get; set; } = true;

        /// <summary>
        /// TextWrap above and ThemeName are only stored: the WinForms Label draws its text without
        /// either of them, unlike Telerik's RadLabel, which wraps its text by TextWrap and is drawn
        /// in the theme that ThemeName names. The other controls in this file likewise only store
        /// ThemeName.
        /// </summary>
        public string ThemeName { get; set; }
        public RootRadElement RootElement { get { return this.tree.RootElement; } }
        public ComponentThemableElementTree ElementTree { get { return this.tree; } }
        public ComponentInputBehavior Behavior { get { return this.behavior ?? (this.behavior = new ComponentInputBehavior(this)); } }
        public RadElement GetChildAt(int index) { return this.RootElement.GetChildAt(index); }
    }

    /// <summary>Shared by the button-like controls: Text shown only when DisplayStyle includes text.</summary>
    public class RadButton : Button, IComponentTreeHandler, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private readonly RadButtonElement buttonElement = new RadButtonElement();
        private readonly ComponentThemableElementTree tree;
        private ComponentInputBehavior behavior;
        private DisplayStyle displayStyle = DisplayStyle.ImageAndText;
        private string text = string.Empty;

        public RadButton()
        {
            this.tree = HostedElementTree.Create(this, this.buttonElement);
            this.UseVisualStyleBackColor = true;
        }

        public RadButtonElement ButtonElement { get { return this.buttonElement; } }

        public ContentAlignment ImageAlignment
        {
            get { return this.ImageAlign; }
            set { this.ImageAlign = value; }
        }

        public ContentAlignment TextAlignment
        {
            get { return this.TextAlign; }
            set { this.TextAlign = value; }
        }

        /// <summary>A WinForms button wraps its text already; the setting is kept.</summary>
        public bool TextWrap { get; set; }

        [DefaultValue(DisplayStyle.ImageAndText)]
        public DisplayStyle DisplayStyle
        {
            get { return this.displayStyle; }
            set
            {
                this.displayStyle = value;
                base.Text = value == DisplayStyle.Image || value == DisplayStyle.None ? string.Empty : this.text;
            }
        }

        public override string Text
        {
            get { return this.text; }
            set
            {
                this.text = value ?? string.Empty;
                base.Text = this.displayStyle == DisplayStyle.Image || this.displayStyle == DisplayStyle.None ? string.Empty : this.text;
            }
        }

        public string ThemeName { get; set; }
        public RootRadElement RootElement { get { return this.tree.RootElement; } }
        public ComponentThemableElementTree ElementTree { get { return this.tree; } }
        public ComponentInputBehavior Behavior { get { return this.behavior ?? (this.behavior = new ComponentInputBehavior(this)); } }
        public RadElement GetChildAt(int index) { return this.RootElement.GetChildAt(index); }
    }

    /// <summary>A push button that stays pressed: a CheckBox drawn as a button.</summary>
    public class RadToggleButton : CheckBox, IComponentTreeHandler, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private readonly ComponentThemableElementTree tree;
        private ComponentInputBehavior behavior;
        private DisplayStyle displayStyle = DisplayStyle.ImageAndText;
        private string text = string.Empty;

        public RadToggleButton()
        {
            this.Appearance = Appearance.Button;
            this.TextAlign = ContentAlignment.MiddleCenter;
            this.tree = HostedElementTree.Create(this, new RadToggleButtonElement());
        }

        public event StateChangedEventHandler ToggleStateChanged;
        public event StateChangingEventHandler ToggleStateChanging;

        public bool ReadOnly { get; set; }

        public ContentAlignment ImageAlignment
        {
            get { return this.ImageAlign; }
            set { this.ImageAlign = value; }
        }

        [DefaultValue(DisplayStyle.ImageAndText)]
        public DisplayStyle DisplayStyle
        {
            get { return this.displayStyle; }
            set
            {
                this.displayStyle = value;
                base.Text = value == DisplayStyle.Image || value == DisplayStyle.None ? string.Empty : this.text;
            }
        }

        public override string Text
        {
            get { return this.text; }
            set
            {
                this.text = value ?? string.Empty;
                base.Text = this.displayStyle == DisplayStyle.Image || this.displayStyle == DisplayStyle.None ? string.Empty : this.text;
            }
        }

        public bool IsChecked
        {
            get { return this.Checked; }
            set { this.ToggleState = value ? ToggleState.On : ToggleState.Off; }
        }

        public ToggleState ToggleState
        {
            get { return ToggleStateOf(this.CheckState); }
            // Setting ToggleState or IsChecked from code changes the state without raising
            // ToggleStateChanging, which here only a click raises. In Telerik, the changing event
            // also comes before a change made in code and can cancel it.
            set { this.CheckState = CheckStateOf(value); }
        }

        /// <summary>A click asks ToggleStateChanging first; a read-only or refused change leaves the state.</summary>
        protected override void OnClick(EventArgs e)
        {
            if (this.ReadOnly)
            {
                return;
            }

            ToggleState next = this.ToggleState == ToggleState.On ? ToggleState.Off : ToggleState.On;
            if (!this.RaiseChanging(next))
            {
                return;
            }

            base.OnClick(e);
        }

        protected override void OnCheckStateChanged(EventArgs e)
        {
            base.OnCheckStateChanged(e);
            StateChangedEventHandler h = this.ToggleStateChanged;
            if (h != null) { h(this, new StateChangedEventArgs(this.ToggleState)); }
        }

        private bool RaiseChanging(ToggleState newState)
        {
            StateChangingEventHandler h = this.ToggleStateChanging;
            if (h == null)
            {
                return true;
            }

            StateChangingEventArgs args = new StateChangingEventArgs(this.ToggleState, newState, false);
            h(this, args);
            return !args.Cancel;
        }

        internal static ToggleState ToggleStateOf(CheckState s)
        {
            return s == CheckState.Checked ? ToggleState.On : s == CheckState.Indeterminate ? ToggleState.Indeterminate : ToggleState.Off;
        }

        internal static CheckState CheckStateOf(ToggleState s)
        {
            return s == ToggleState.On ? CheckState.Checked : s == ToggleState.Indeterminate ? CheckState.Indeterminate : CheckState.Unchecked;
        }

        public string ThemeName { get; set; }
        public RootRadElement RootElement { get { return this.tree.RootElement; } }
        public ComponentThemableElementTree ElementTree { get { return this.tree; } }
        public ComponentInputBehavior Behavior { get { return this.behavior ?? (this.behavior = new ComponentInputBehavior(this)); } }
        public RadElement GetChildAt(int index) { return this.RootElement.GetChildAt(index); }
    }

    public class RadCheckBox : CheckBox, IComponentTreeHandler, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private readonly ComponentThemableElementTree tree;
        private ComponentInputBehavior behavior;

        public RadCheckBox()
        {
            this.tree = HostedElementTree.Create(this, new RadToggleButtonElement());
        }

        public event StateChangedEventHandler ToggleStateChanged;

        public bool IsChecked
        {
            get { return this.Checked; }
            set { this.Checked = value; }
        }

        public ToggleState ToggleState
        {
            get { return RadToggleButton.ToggleStateOf(this.CheckState); }
            set { this.CheckState = RadToggleButton.CheckStateOf(value); }
        }

        protected override void OnCheckStateChanged(EventArgs e)
        {
            base.OnCheckStateChanged(e);
            StateChangedEventHandler h = this.ToggleStateChanged;
            if (h != null) { h(this, new StateChangedEventArgs(this.ToggleState)); }
        }

        public string ThemeName { get; set; }
        public RootRadElement RootElement { get { return this.tree.RootElement; } }
        public ComponentThemableElementTree ElementTree { get { return this.tree; } }
        public ComponentInputBehavior Behavior { get { return this.behavior ?? (this.behavior = new ComponentInputBehavior(this)); } }
        public RadElement GetChildAt(int index) { return this.RootElement.GetChildAt(index); }
    }

    public class RadRadioButton : RadioButton, IComponentTreeHandler, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private readonly ComponentThemableElementTree tree;
        private ComponentInputBehavior behavior;

        public RadRadioButton()
        {
            this.tree = HostedElementTree.Create(this, new RadToggleButtonElement());
        }

        public event StateChangedEventHandler ToggleStateChanged;

        public bool IsChecked
        {
            get { return this.Checked; }
            set { this.Checked = value; }
        }

        public ToggleState ToggleState
        {
            get { return this.Checked ? ToggleState.On : ToggleState.Off; }
            set { this.Checked = value == ToggleState.On; }
        }

        public CheckState CheckState
        {
            get { return this.Checked ? CheckState.Checked : CheckState.Unchecked; }
            set { this.Checked = value == CheckState.Checked; }
        }

        protected override void OnCheckedChanged(EventArgs e)
        {
            base.OnCheckedChanged(e);
            StateChangedEventHandler h = this.ToggleStateChanged;
            if (h != null) { h(this, new StateChangedEventArgs(this.ToggleState)); }
        }

        public string ThemeName { get; set; }
        public RootRadElement RootElement { get { return this.tree.RootElement; } }
        public ComponentThemableElementTree ElementTree { get { return this.tree; } }
        public ComponentInputBehavior Behavior { get { return this.behavior ?? (this.behavior = new ComponentInputBehavior(this)); } }
        public RadElement GetChildAt(int index) { return this.RootElement.GetChildAt(index); }
    }

    public class RadTextBox : TextBox, IComponentTreeHandler, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private readonly ComponentThemableElementTree tree;
        private ComponentInputBehavior behavior;

        public RadTextBox()
        {
            this.tree = HostedElementTree.Create(this);
        }

        /// <summary>
        /// NullText is only stored and the box never draws it, unlike Telerik's RadTextBox, which
        /// shows it as a hint while the box is empty.
        /// </summary>
        public string NullText { get; set; }

        public string ThemeName { get; set; }
        public RootRadElement RootElement { get { return this.tree.RootElement; } }
        public ComponentThemableElementTree ElementTree { get { return this.tree; } }
        public ComponentInputBehavior Behavior { get { return this.behavior ?? (this.behavior = new ComponentInputBehavior(this)); } }
        public RadElement GetChildAt(int index) { return this.RootElement.GetChildAt(index); }
    }

    public class RadTextBoxControl : RadTextBox
    {
    }

    public class RadSpinEditor : NumericUpDown, IComponentTreeHandler
    {
        private readonly ComponentThemableElementTree tree;
        private ComponentInputBehavior behavior;

        public RadSpinEditor()
        {
            this.tree = HostedElementTree.Create(this);
        }

        public decimal Step
        {
            get { return this.Increment; }
            set { this.Increment = value; }
        }

        public HorizontalAlignment TextAlignment
        {
            get { return this.TextAlign; }
            set { this.TextAlign = value; }
        }

        public string ThemeName { get; set; }
        public RootRadElement RootElement { get { return this.tree.RootElement; } }
        public ComponentThemableElementTree ElementTree { get { return this.tree; } }
        public ComponentInputBehavior Behavior { get { return this.behavior ?? (this.behavior = new ComponentInputBehavior(this)); } }
        public RadElement GetChildAt(int index) { return this.RootElement.GetChildAt(index); }
    }

    /// <summary>A line across the control, optionally with a light shadow line beside it.</summary>
    public class RadSeparator : Control, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        public RadSeparator()
        {
            this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor, true);
        }

        public Orientation Orientation { get; set; } = Orientation.Horizontal;

        [DefaultValue(true)]
        public bool ShowShadow { get; set; } = true;

        public string ThemeName { get; set; }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Size s = this.ClientSize;
            if (this.Orientation == Orientation.Horizontal)
            {
                int y = s.Height / 2;
                e.Graphics.DrawLine(SystemPens.ControlDark, 0, y, s.Width, y);
                if (this.ShowShadow)
                {
                    e.Graphics.DrawLine(SystemPens.ControlLightLight, 0, y + 1, s.Width, y + 1);
                }
            }
            else
            {
                int x = s.Width / 2;
                e.Graphics.DrawLine(SystemPens.ControlDark, x, 0, x, s.Height);
                if (this.ShowShadow)
                {
                    e.Graphics.DrawLine(SystemPens.ControlLightLight, x + 1, 0, x + 1, s.Height);
                }
            }
        }
    }

    public class RadGroupBox : GroupBox, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        public string HeaderText
        {
            get { return this.Text; }
            set { this.Text = value; }
        }

        public string ThemeName { get; set; }
    }

    /// <summary>A container control whose PanelElement can hold elements besides child controls.</summary>
    public class RadPanel : RadControl
    {
        private LightVisualElement panelElement;

        protected override void CreateChildItems(RadElement parent)
        {
            base.CreateChildItems(parent);
            this.panelElement = new LightVisualElement();
            parent.Children.Add(this.panelElement);
        }

        public LightVisualElement PanelElement { get { return this.panelElement; } }

        public override string Text
        {
            get { return base.Text; }
            set
            {
                base.Text = value;
                this.panelElement.Text = value;
            }
        }
    }

    /// <summary>A panel whose PanelContainer scrolls the child controls.</summary>
    public class RadScrollablePanel : Panel, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private readonly RadScrollablePanelContainer container;

        public RadScrollablePanel()
        {
            this.container = new RadScrollablePanelContainer();
            this.container.Dock = DockStyle.Fill;
            this.container.AutoScroll = true;
            this.Controls.Add(this.container);
        }

        public RadScrollablePanelContainer PanelContainer { get { return this.container; } }

        public string ThemeName { get; set; }
    }

    public class RadScrollablePanelContainer : Panel
    {
    }

    /// <summary>Shows a colour swatch with its name; clicking opens the colour dialog.</summary>
    public class RadColorBox : Control, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private Color value = Color.Black;

        public RadColorBox()
        {
            this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
        }

        public event EventHandler ValueChanged;

        public Color Value
        {
            get { return this.value; }
            set
            {
                if (this.value != value)
                {
                    this.value = value;
                    this.Invalidate();
                    EventHandler h = this.ValueChanged;
                    if (h != null) { h(this, EventArgs.Empty); }
                }
            }
        }

        public string ThemeName { get; set; }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            using (ColorDialog dialog = new ColorDialog())
            {
                dialog.Color = this.value;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    this.Value = dialog.Color;
                }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle r = this.ClientRectangle;
            r.Width--; r.Height--;
            e.Graphics.FillRectangle(SystemBrushes.Window, r);
            e.Graphics.DrawRectangle(SystemPens.ControlDark, r);
            Rectangle swatch = new Rectangle(3, 3, Math.Max(0, r.Height - 5), Math.Max(0, r.Height - 5));
            using (SolidBrush b = new SolidBrush(this.value))
            {
                e.Graphics.FillRectangle(b, swatch);
            }

            e.Graphics.DrawRectangle(SystemPens.ControlText, swatch);
            string name = this.value.IsNamedColor ? this.value.Name : string.Format("{0}, {1}, {2}", this.value.R, this.value.G, this.value.B);
            TextRenderer.DrawText(e.Graphics, name, this.Font, new Rectangle(swatch.Right + 4, 0, Math.Max(0, r.Width - swatch.Right - 4), r.Height + 1), this.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
        }
    }

    /// <summary>A button that opens a menu of its Items when clicked.</summary>
    public class RadDropDownButton : RadButton
    {
        private readonly RadItemOwnerCollection items = new RadItemOwnerCollection();

        public RadItemOwnerCollection Items { get { return this.items; } }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (this.items.Count > 0)
            {
                RadDropDownMenu.ShowItems(this.items, this, new Point(0, this.Height));
            }
        }
    }

    /// <summary>
    /// Every click, on any part of the button, opens the menu as RadDropDownButton does. In
    /// Telerik's RadSplitButton only the arrow part opens the menu, and the rest acts as a plain
    /// button.
    /// </summary>
    public class RadSplitButton : RadDropDownButton
    {
    }
}

namespace Telerik.WinControls.UI
{
    /// <summary>An on/off switch: a rounded track with a thumb that moves to the side of its Value; a click toggles it.</summary>
    public class RadToggleSwitch : RadControl
    {
        private bool value = true;

        public event EventHandler ValueChanged;
        public event CancelEventHandler ValueChanging;

        [DefaultValue(true)]
        public bool Value
        {
            get { return this.value; }
            set
            {
                if (this.value == value)
                {
                    return;
                }

                CancelEventHandler changing = this.ValueChanging;
                if (changing != null)
                {
                    CancelEventArgs args = new CancelEventArgs();
                    changing(this, args);
                    if (args.Cancel)
                    {
                        return;
                    }
                }

                this.value = value;
                this.Invalidate();
                EventHandler h = this.ValueChanged;
                if (h != null) { h(this, EventArgs.Empty); }
            }
        }

        public string OnText { get; set; } = "ON";

        public string OffText { get; set; } = "OFF";

        public bool ReadOnly { get; set; }

        public void Toggle()
        {
            this.Value = !this.value;
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (!this.ReadOnly)
            {
                this.Toggle();
            }
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Space && !this.ReadOnly)
            {
                this.Toggle();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle r = new Rectangle(0, 0, this.ClientSize.Width - 1, this.ClientSize.Height - 1);
            if (r.Width <= 0 || r.Height <= 0)
            {
                return;
            }

            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            Color track = this.value ? SystemColors.Highlight : SystemColors.ControlDark;
            using (System.Drawing.Drawing2D.GraphicsPath path = new RoundRectShape(r.Height / 2).CreatePath(r))
            using (SolidBrush b = new SolidBrush(this.Enabled ? track : SystemColors.ControlLight))
            {
                e.Graphics.FillPath(b, path);
            }

            int thumb = r.Height - 4;
            Rectangle thumbRect = new Rectangle(this.value ? r.Right - thumb - 2 : r.Left + 2, r.Top + 2, thumb, thumb);
            e.Graphics.FillEllipse(Brushes.White, thumbRect);
            Rectangle textRect = this.value ? new Rectangle(r.Left + 2, r.Top, Math.Max(0, thumbRect.Left - r.Left - 2), r.Height) : new Rectangle(thumbRect.Right, r.Top, Math.Max(0, r.Right - thumbRect.Right), r.Height);
            TextRenderer.DrawText(e.Graphics, this.value ? this.OnText : this.OffText, this.Font, textRect, Color.White, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
        }

        protected override Size DefaultSize { get { return new Size(50, 20); } }
    }

    /// <summary>A status bar docked at the bottom: its items in a row.</summary>
    public class RadStatusStrip : RadControl
    {
        private StackLayoutElement layout;
        private RadItemOwnerCollection items;

        public RadStatusStrip()
        {
            this.Dock = DockStyle.Bottom;
        }

        protected override void CreateChildItems(RadElement parent)
        {
            base.CreateChildItems(parent);
            this.layout = new StackLayoutElement();
            this.layout.Orientation = Orientation.Horizontal;
            this.layout.ElementSpacing = 4;
            this.layout.StretchHorizontally = false;
            this.layout.Padding = new Padding(2);
            this.items = new RadItemOwnerCollection(this.layout);
            parent.Children.Add(this.layout);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RadItemOwnerCollection Items { get { return this.items; } }

        /// <summary>
        /// SizingGrip is only stored and no grip is ever drawn, unlike Telerik's RadStatusStrip,
        /// which shows a sizing grip in its corner while this is true.
        /// </summary>
        public bool SizingGrip { get; set; } = true;

        protected override Size DefaultSize { get { return new Size(300, 24); } }
    }
}
