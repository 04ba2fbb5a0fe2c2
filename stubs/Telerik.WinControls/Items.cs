// Stands in for the Telerik WinControls item elements (Telerik.WinControls / Telerik.WinControls.UI): RadItem,
// RadItemOwnerCollection, LightVisualElement, RadButtonElement, RadToggleButtonElement, RadLabelElement, menu items,
// gallery items and the toggle/state event types. Items keep text, image and state, paint themselves with GDI+
// and raise Click when pressed.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Text;
using System.Windows.Forms;
using Telerik.WinControls.Enumerations;
using Telerik.WinControls.Paint;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.UI;

namespace Telerik.WinControls.Enumerations
{
    public enum ToggleState
    {
        Off,
        On,
        Indeterminate
    }
}

namespace Telerik.WinControls
{
    public enum DisplayStyle
    {
        None,
        Text,
        Image,
        ImageAndText
    }

    public enum GradientStyles
    {
        Solid, Linear, Radial, Glass, OfficeGlass, OfficeGlassRect, Vista, Gel
    }

    public enum BorderBoxStyle
    {
        SingleBorder, FourBorders, InnerOuterBorders, OuterInnerBorders
    }

    public enum SepOrientation
    {
        Horizontal, Vertical
    }

    public enum RadFitToSizeMode
    {
        FitToParentBounds, FitToParentPadding, FitToParentContent
    }

    /// <summary>An element with text that raises Click; base of buttons, menu items and labels.</summary>
    public class RadItem : VisualElement
    {
        public static new readonly RadProperty TextProperty = RadProperty.Register("Text", typeof(string), typeof(RadItem), new RadElementPropertyMetadata(string.Empty, ElementPropertyOptions.AffectsMeasure | ElementPropertyOptions.AffectsDisplay));

        public event EventHandler TextChanged;

        public override string Text
        {
            get { return (string)this.GetValue(TextProperty) ?? string.Empty; }
            set { this.SetValue(TextProperty, value); }
        }

        public bool AutoToolTip { get; set; }

        public void PerformClick()
        {
            this.OnClick(EventArgs.Empty);
        }

        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if (e.Property == TextProperty)
            {
                EventHandler h = this.TextChanged;
                if (h != null) { h(this, EventArgs.Empty); }
            }
        }
    }

    public delegate void ItemChangedDelegate(RadItemCollection changed, RadItem target, ItemsChangeOperation operation);

    /// <summary>A list of items that reports each change through ItemsChanged.</summary>
    public class RadItemCollection : Collection<RadItem>
    {
        public event ItemChangedDelegate ItemsChanged;

        public void AddRange(params RadItem[] items)
        {
            foreach (RadItem i in items)
            {
                this.Add(i);
            }
        }

        public void AddRange(IEnumerable<RadItem> items)
        {
            foreach (RadItem i in items)
            {
                this.Add(i);
            }
        }

        protected override void InsertItem(int index, RadItem item)
        {
            base.InsertItem(index, item);
            this.OnItemInserted(index, item);
            this.RaiseItemsChanged(item, ItemsChangeOperation.Inserted);
        }

        protected override void RemoveItem(int index)
        {
            RadItem item = this[index];
            base.RemoveItem(index);
            this.OnItemRemoved(item);
            this.RaiseItemsChanged(item, ItemsChangeOperation.Removed);
        }

        protected override void SetItem(int index, RadItem item)
        {
            RadItem old = this[index];
            base.SetItem(index, item);
            this.OnItemRemoved(old);
            this.OnItemInserted(index, item);
            this.RaiseItemsChanged(item, ItemsChangeOperation.Set);
        }

        protected override void ClearItems()
        {
            RadItem[] items = new RadItem[this.Count];
            this.CopyTo(items, 0);
            base.ClearItems();
            foreach (RadItem i in items)
            {
                this.OnItemRemoved(i);
            }

            this.RaiseItemsChanged(null, ItemsChangeOperation.Cleared);
        }

        internal virtual void OnItemInserted(int index, RadItem item) { }

        internal virtual void OnItemRemoved(RadItem item) { }

        private void RaiseItemsChanged(RadItem item, ItemsChangeOperation operation)
        {
            ItemChangedDelegate h = this.ItemsChanged;
            if (h != null)
            {
                h(this, item, operation);
            }
        }
    }

    /// <summary>The items of an owner element: each added item becomes a child of the owner.</summary>
    public class RadItemOwnerCollection : RadItemCollection
    {
        private RadElement owner;

        public RadItemOwnerCollection() { }

        public RadItemOwnerCollection(RadElement owner)
        {
            this.owner = owner;
        }

        public RadElement Owner
        {
            get { return this.owner; }
            set
            {
                if (this.owner == value)
                {
                    return;
                }

                if (this.owner != null)
                {
                    foreach (RadItem i in this)
                    {
                        this.owner.Children.Remove(i);
                    }
                }

                this.owner = value;
                if (value != null)
                {
                    foreach (RadItem i in this)
                    {
                        value.Children.Add(i);
                    }
                }
            }
        }

        internal override void OnItemInserted(int index, RadItem item)
        {
            if (this.owner != null && item.Parent != this.owner)
            {
                // Children may hold other elements before the items; keep the items' relative order.
                int at = this.owner.Children.Count;
                for (int i = index + 1; i < this.Count; i++)
                {
                    int found = this.owner.Children.IndexOf(this[i]);
                    if (found >= 0)
                    {
                        at = found;
                        break;
                    }
                }

                this.owner.Children.Insert(at, item);
            }
        }

        internal override void OnItemRemoved(RadItem item)
        {
            if (this.owner != null && item.Parent == this.owner)
            {
                this.owner.Children.Remove(item);
            }
        }
    }
}

namespace Telerik.WinControls.UI
{
    public delegate void StateChangedEventHandler(object sender, StateChangedEventArgs args);
    public delegate void StateChangingEventHandler(object sender, StateChangingEventArgs args);

    public class StateChangedEventArgs : EventArgs
    {
        public StateChangedEventArgs(ToggleState state) { this.ToggleState = state; }
        public ToggleState ToggleState { get; private set; }
    }

    public class StateChangingEventArgs : CancelEventArgs
    {
        public StateChangingEventArgs(ToggleState oldValue, ToggleState newValue, bool cancel) : base(cancel)
        {
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }

        public ToggleState OldValue { get; private set; }
        public ToggleState NewValue { get; set; }
    }

    /// <summary>An element that paints its fill, border, image and text itself.</summary>
    public class LightVisualElement : RadItem
    {
        public static readonly RadProperty ImageProperty = RadProperty.Register("Image", typeof(Image), typeof(LightVisualElement), new RadElementPropertyMetadata(null, ElementPropertyOptions.AffectsMeasure | ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty TextAlignmentProperty = RadProperty.Register("TextAlignment", typeof(ContentAlignment), typeof(LightVisualElement), new RadElementPropertyMetadata(ContentAlignment.MiddleLeft, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty ImageAlignmentProperty = RadProperty.Register("ImageAlignment", typeof(ContentAlignment), typeof(LightVisualElement), new RadElementPropertyMetadata(ContentAlignment.MiddleLeft, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty DrawFillProperty = RadProperty.Register("DrawFill", typeof(bool), typeof(LightVisualElement), new RadElementPropertyMetadata(false, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty DrawBorderProperty = RadProperty.Register("DrawBorder", typeof(bool), typeof(LightVisualElement), new RadElementPropertyMetadata(false, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty DrawTextProperty = RadProperty.Register("DrawText", typeof(bool), typeof(LightVisualElement), new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty BorderColorProperty = RadProperty.Register("BorderColor", typeof(Color), typeof(LightVisualElement), new RadElementPropertyMetadata(SystemColors.ControlDark, ElementPropertyOptions.AffectsDisplay));

        public Image Image
        {
            get { return (Image)this.GetValue(ImageProperty); }
            set { this.SetValue(ImageProperty, value); }
        }

        public ContentAlignment TextAlignment
        {
            get { return (ContentAlignment)this.GetValue(TextAlignmentProperty); }
            set { this.SetValue(TextAlignmentProperty, value); }
        }

        public ContentAlignment ImageAlignment
        {
            get { return (ContentAlignment)this.GetValue(ImageAlignmentProperty); }
            set { this.SetValue(ImageAlignmentProperty, value); }
        }

        public TextImageRelation TextImageRelation { get; set; } = TextImageRelation.ImageBeforeText;

        public bool TextWrap { get; set; }

        public bool DrawFill
        {
            get { return (bool)this.GetValue(DrawFillProperty); }
            set { this.SetValue(DrawFillProperty, value); }
        }

        public bool DrawBorder
        {
            get { return (bool)this.GetValue(DrawBorderProperty); }
            set { this.SetValue(DrawBorderProperty, value); }
        }

        public bool DrawText
        {
            get { return (bool)this.GetValue(DrawTextProperty); }
            set { this.SetValue(DrawTextProperty, value); }
        }

        public Color BorderColor
        {
            get { return (Color)this.GetValue(BorderColorProperty); }
            set { this.SetValue(BorderColorProperty, value); }
        }

        /// <summary>
        /// GradientStyle is stored, but this stub's painting never reads it: PaintElement fills
        /// with BackColor alone. Telerik's LightVisualElement blends BackColor with its further
        /// back colours according to the gradient style.
        /// </summary>
        public GradientStyles GradientStyle { get; set; }

        public TextRenderingHint TextRenderingHint { get; set; } = TextRenderingHint.SystemDefault;

        protected virtual bool ShowText { get { return this.DrawText; } }

        protected virtual bool ShowImage { get { return true; } }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            SizeF children = base.MeasureOverride(availableSize);
            SizeF content = this.MeasureContent(availableSize);
            Padding inner = this.GetInnerPadding();
            content.Width += inner.Horizontal;
            content.Height += inner.Vertical;
            return new SizeF(Math.Max(children.Width, content.Width), Math.Max(children.Height, content.Height));
        }

        private SizeF MeasureContent(SizeF availableSize)
        {
            SizeF text = SizeF.Empty;
            string s = this.Text;
            if (this.ShowText && !string.IsNullOrEmpty(s))
            {
                Size proposed = this.TextWrap && !float.IsInfinity(availableSize.Width) ? new Size((int)availableSize.Width, int.MaxValue) : new Size(int.MaxValue, int.MaxValue);
                text = TextRenderer.MeasureText(s, this.Font, proposed, this.TextWrap ? TextFormatFlags.WordBreak : TextFormatFlags.SingleLine);
            }

            Image image = this.ShowImage ? this.Image : null;
            if (image == null)
            {
                return text;
            }

            bool sideBySide = this.TextImageRelation == TextImageRelation.ImageBeforeText || this.TextImageRelation == TextImageRelation.TextBeforeImage;
            if (text.IsEmpty)
            {
                return image.Size;
            }

            return sideBySide
                ? new SizeF(text.Width + image.Width + 2, Math.Max(text.Height, image.Height))
                : new SizeF(Math.Max(text.Width, image.Width), text.Height + image.Height + 2);
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            Graphics g = graphics.UnderlayGraphics as Graphics;
            if (g == null)
            {
                return;
            }

            Rectangle area = new Rectangle(Point.Empty, this.Size);
            if (this.DrawFill && this.BackColor.A > 0)
            {
                graphics.FillRectangle(area, this.BackColor);
            }

            this.PaintContent(g, area);
            if (this.DrawBorder)
            {
                graphics.DrawRectangle(new Rectangle(0, 0, area.Width - 1, area.Height - 1), this.BorderColor);
            }
        }

        /// <summary>Draws the image and text inside the padded area.</summary>
        protected virtual void PaintContent(Graphics g, Rectangle area)
        {
            Padding inner = this.GetInnerPadding();
            Rectangle content = new Rectangle(area.X + inner.Left, area.Y + inner.Top, Math.Max(0, area.Width - inner.Horizontal), Math.Max(0, area.Height - inner.Vertical));
            Image image = this.ShowImage ? this.Image : null;
            Rectangle textArea = content;
            if (image != null)
            {
                Rectangle imageRect = Align(content, image.Size, this.ImageAlignment);
                string s = this.ShowText ? this.Text : null;
                if (!string.IsNullOrEmpty(s))
                {
                    if (this.TextImageRelation == TextImageRelation.ImageBeforeText)
                    {
                        imageRect.X = content.X;
                        textArea = new Rectangle(content.X + image.Width + 2, content.Y, Math.Max(0, content.Width - image.Width - 2), content.Height);
                    }
                    else if (this.TextImageRelation == TextImageRelation.TextBeforeImage)
                    {
                        imageRect.X = content.Right - image.Width;
                        textArea = new Rectangle(content.X, content.Y, Math.Max(0, content.Width - image.Width - 2), content.Height);
                    }
                    else if (this.TextImageRelation == TextImageRelation.ImageAboveText)
                    {
                        imageRect.Y = content.Y;
                        textArea = new Rectangle(content.X, content.Y + image.Height + 2, content.Width, Math.Max(0, content.Height - image.Height - 2));
                    }
                }

                g.DrawImage(image, imageRect);
            }

            if (this.ShowText && !string.IsNullOrEmpty(this.Text))
            {
                TextFormatFlags flags = ToFlags(this.TextAlignment) | (this.TextWrap ? TextFormatFlags.WordBreak : TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);
                Color color = this.Enabled ? this.ForeColor : SystemColors.GrayText;
                g.TextRenderingHint = this.TextRenderingHint;
                TextRenderer.DrawText(g, this.Text, this.Font, textArea, color, flags);
            }
        }

        internal static Rectangle Align(Rectangle area, Size size, ContentAlignment alignment)
        {
            int x = area.X, y = area.Y;
            int align = (int)alignment;
            if ((align & 0x222) != 0) { x += (area.Width - size.Width) / 2; }
            else if ((align & 0x444) != 0) { x += area.Width - size.Width; }
            if ((align & 0x070) != 0) { y += (area.Height - size.Height) / 2; }
            else if ((align & 0x700) != 0) { y += area.Height - size.Height; }
            return new Rectangle(new Point(x, y), size);
        }

        internal static TextFormatFlags ToFlags(ContentAlignment alignment)
        {
            int align = (int)alignment;
            TextFormatFlags flags = TextFormatFlags.Default;
            if ((align & 0x222) != 0) { flags |= TextFormatFlags.HorizontalCenter; }
            else if ((align & 0x444) != 0) { flags |= TextFormatFlags.Right; }
            if ((align & 0x070) != 0) { flags |= TextFormatFlags.VerticalCenter; }
            else if ((align & 0x700) != 0) { flags |= TextFormatFlags.Bottom; }
            return flags;
        }
    }

    /// <summary>A text, image and display style item: base of buttons and menu items.</summary>
    public class RadButtonItem : LightVisualElement
    {
        public static readonly RadProperty DisplayStyleProperty = RadProperty.Register("DisplayStyle", typeof(DisplayStyle), typeof(RadButtonItem), new RadElementPropertyMetadata(DisplayStyle.ImageAndText, ElementPropertyOptions.AffectsMeasure | ElementPropertyOptions.AffectsDisplay));

        public DisplayStyle DisplayStyle
        {
            get { return (DisplayStyle)this.GetValue(DisplayStyleProperty); }
            set { this.SetValue(DisplayStyleProperty, value); }
        }

        public bool IsPressed { get { return this.IsMouseDown; } }

        protected override bool ShowText { get { return base.ShowText && (this.DisplayStyle == DisplayStyle.Text || this.DisplayStyle == DisplayStyle.ImageAndText); } }

        protected override bool ShowImage { get { return this.DisplayStyle == DisplayStyle.Image || this.DisplayStyle == DisplayStyle.ImageAndText; } }
    }

    /// <summary>A push button element: fill, border, image and text primitives laid out by TextImageRelation.</summary>
    public class RadButtonElement : RadButtonItem
    {
        private FillPrimitive fillPrimitive;
        private BorderPrimitive borderPrimitive;
        private ImagePrimitive imagePrimitive;
        private TextPrimitive textElement;

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.DrawText = false;
            this.TextAlignment = ContentAlignment.MiddleCenter;
            this.ImageAlignment = ContentAlignment.MiddleCenter;
            this.Padding = new Padding(4, 2, 4, 2);
            this.CanFocus = true;
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.fillPrimitive = new FillPrimitive();
            this.fillPrimitive.Class = "ButtonFill";
            this.fillPrimitive.ZIndex = -2;
            this.borderPrimitive = new BorderPrimitive();
            this.borderPrimitive.Class = "ButtonBorder";
            this.borderPrimitive.ForeColor = Color.Transparent;
            this.borderPrimitive.ZIndex = 5;
            this.imagePrimitive = new ImagePrimitive();
            this.textElement = new TextPrimitive();
            this.textElement.TextAlignment = ContentAlignment.MiddleCenter;
            this.Children.Add(this.fillPrimitive);
            this.Children.Add(this.borderPrimitive);
            this.Children.Add(this.imagePrimitive);
            this.Children.Add(this.textElement);

            // Values set in InitializeFields, before the primitives existed.
            this.textElement.Text = this.Text;
            this.textElement.TextAlignment = this.TextAlignment;
            this.textElement.Alignment = this.TextAlignment;
            this.imagePrimitive.Image = this.Image;
        }

        public FillPrimitive ButtonFillElement { get { return this.fillPrimitive; } }

        public BorderPrimitive BorderElement { get { return this.borderPrimitive; } }

        public ImagePrimitive ImagePrimitive { get { return this.imagePrimitive; } }

        public TextPrimitive TextElement { get { return this.textElement; } }

        public bool ShowBorder
        {
            get { return this.borderPrimitive.Visibility == ElementVisibility.Visible; }
            set { this.borderPrimitive.Visibility = value ? ElementVisibility.Visible : ElementVisibility.Hidden; }
        }

        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if (this.textElement == null)
            {
                return;
            }

            if (e.Property == TextProperty)
            {
                this.textElement.Text = this.Text;
            }
            else if (e.Property == ImageProperty)
            {
                this.imagePrimitive.Image = this.Image;
            }
            else if (e.Property == TextAlignmentProperty)
            {
                // The text block (it may be smaller than the button) goes where the text is aligned.
                this.textElement.TextAlignment = this.TextAlignment;
                this.textElement.Alignment = this.TextAlignment;
            }
            else if (e.Property == DisplayStyleProperty)
            {
                this.textElement.Visibility = this.ShowText ? ElementVisibility.Visible : ElementVisibility.Collapsed;
                this.imagePrimitive.Visibility = this.ShowImage ? ElementVisibility.Visible : ElementVisibility.Collapsed;
            }
        }

        protected override bool ShowText { get { return this.DisplayStyle == DisplayStyle.Text || this.DisplayStyle == DisplayStyle.ImageAndText; } }

        public new bool TextWrap
        {
            get { return this.textElement.TextWrap; }
            set { this.textElement.TextWrap = value; base.TextWrap = value; }
        }

        private bool SideBySide
        {
            get { return this.TextImageRelation == TextImageRelation.ImageBeforeText || this.TextImageRelation == TextImageRelation.TextBeforeImage; }
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            Padding inner = this.GetInnerPadding();
            SizeF available = new SizeF(Math.Max(0, availableSize.Width - inner.Horizontal), Math.Max(0, availableSize.Height - inner.Vertical));
            SizeF other = SizeF.Empty;
            foreach (RadElement child in this.Children)
            {
                if (child != this.textElement && child != this.imagePrimitive && this.ShouldMeasureChild(child))
                {
                    child.Measure(available);
                    if (child != this.fillPrimitive && child != this.borderPrimitive)
                    {
                        other = new SizeF(Math.Max(other.Width, child.DesiredSize.Width), Math.Max(other.Height, child.DesiredSize.Height));
                    }
                }
            }

            this.imagePrimitive.Measure(available);
            SizeF image = this.imagePrimitive.Visibility == ElementVisibility.Collapsed ? SizeF.Empty : this.imagePrimitive.DesiredSize;
            SizeF textAvailable = this.SideBySide ? new SizeF(Math.Max(0, available.Width - image.Width), available.Height) : available;
            this.textElement.Measure(textAvailable);
            SizeF text = this.textElement.Visibility == ElementVisibility.Collapsed ? SizeF.Empty : this.textElement.DesiredSize;
            SizeF content = this.TextImageRelation == TextImageRelation.Overlay
                ? new SizeF(Math.Max(image.Width, text.Width), Math.Max(image.Height, text.Height))
                : this.SideBySide
                    ? new SizeF(image.Width + text.Width, Math.Max(image.Height, text.Height))
                    : new SizeF(Math.Max(image.Width, text.Width), image.Height + text.Height);
            return new SizeF(Math.Max(content.Width, other.Width) + inner.Horizontal, Math.Max(content.Height, other.Height) + inner.Vertical);
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            RectangleF full = new RectangleF(PointF.Empty, finalSize);
            RectangleF client = this.GetClientRectangle(finalSize);
            foreach (RadElement child in this.Children)
            {
                if (child == this.fillPrimitive || child == this.borderPrimitive)
                {
                    child.Arrange(full);
                }
                else if (child != this.textElement && child != this.imagePrimitive && this.ShouldArrangeChild(child))
                {
                    child.Arrange(client);
                }
            }

            SizeF image = this.imagePrimitive.Visibility == ElementVisibility.Collapsed ? SizeF.Empty : this.imagePrimitive.DesiredSize;
            SizeF text = this.textElement.Visibility == ElementVisibility.Collapsed ? SizeF.Empty : this.textElement.DesiredSize;
            RectangleF imageArea = client;
            RectangleF textArea = client;
            switch (this.TextImageRelation)
            {
                case TextImageRelation.ImageBeforeText:
                    imageArea = new RectangleF(client.X, client.Y, image.Width, client.Height);
                    textArea = new RectangleF(client.X + image.Width, client.Y, Math.Max(0, client.Width - image.Width), client.Height);
                    break;
                case TextImageRelation.TextBeforeImage:
                    textArea = new RectangleF(client.X, client.Y, Math.Max(0, client.Width - image.Width), client.Height);
                    imageArea = new RectangleF(client.Right - image.Width, client.Y, image.Width, client.Height);
                    break;
                case TextImageRelation.ImageAboveText:
                    imageArea = new RectangleF(client.X, client.Y, client.Width, Math.Max(0, client.Height - text.Height));
                    textArea = new RectangleF(client.X, client.Bottom - text.Height, client.Width, text.Height);
                    break;
                case TextImageRelation.TextAboveImage:
                    textArea = new RectangleF(client.X, client.Y, client.Width, text.Height);
                    imageArea = new RectangleF(client.X, client.Y + text.Height, client.Width, Math.Max(0, client.Height - text.Height));
                    break;
            }

            this.imagePrimitive.Arrange(AlignRect(imageArea, image, this.ImageAlignment));
            this.textElement.Arrange(textArea);
            return finalSize;
        }

        /// <summary>The text and image primitives draw the content.</summary>
        protected override void PaintContent(Graphics g, Rectangle area)
        {
        }

        private static RectangleF AlignRect(RectangleF area, SizeF size, ContentAlignment alignment)
        {
            return Align(Rectangle.Round(area), Size.Ceiling(size), alignment);
        }

        /// <summary>
        /// Hover and press are drawn here with fixed system colours under the content. Telerik's
        /// RadButtonElement takes these looks from the active theme through its fill primitive.
        /// </summary>
        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            Rectangle area = new Rectangle(Point.Empty, this.Size);
            if (this.IsMouseDown && this.IsMouseOver)
            {
                graphics.FillRectangle(area, SystemColors.ControlDark);
            }
            else if (this.IsMouseOver && this.Enabled)
            {
                graphics.FillRectangle(area, SystemColors.ControlLight);
            }

            base.PaintElement(graphics, angle, scale);
        }
    }

    /// <summary>A button element that toggles between On and Off (and Indeterminate when set so).</summary>
    public class RadToggleButtonElement : RadButtonElement
    {
        public static readonly RadProperty ToggleStateProperty = RadProperty.Register("ToggleState", typeof(ToggleState), typeof(RadToggleButtonElement), new RadElementPropertyMetadata(ToggleState.Off, ElementPropertyOptions.AffectsDisplay));

        public event StateChangedEventHandler ToggleStateChanged;
        public event StateChangingEventHandler ToggleStateChanging;

        public bool IsThreeState { get; set; }

        public bool ReadOnly { get; set; }

        public ToggleState ToggleState
        {
            get { return (ToggleState)this.GetValue(ToggleStateProperty); }
            set
            {
                ToggleState old = this.ToggleState;
                if (old == value)
                {
                    return;
                }

                StateChangingEventArgs changing = new StateChangingEventArgs(old, value, false);
                this.OnToggleStateChanging(changing);
                if (changing.Cancel)
                {
                    return;
                }

                this.SetValue(ToggleStateProperty, changing.NewValue);
                this.OnToggleStateChanged(new StateChangedEventArgs(changing.NewValue));
            }
        }

        public bool IsChecked
        {
            get { return this.ToggleState == ToggleState.On; }
            set { this.ToggleState = value ? ToggleState.On : ToggleState.Off; }
        }

        protected virtual void OnToggleStateChanging(StateChangingEventArgs e)
        {
            StateChangingEventHandler h = this.ToggleStateChanging;
            if (h != null) { h(this, e); }
        }

        protected virtual void OnToggleStateChanged(StateChangedEventArgs e)
        {
            StateChangedEventHandler h = this.ToggleStateChanged;
            if (h != null) { h(this, e); }
            this.Invalidate();
        }

        protected override void OnClick(EventArgs e)
        {
            if (!this.ReadOnly)
            {
                this.ToggleState = this.ToggleState == ToggleState.On ? ToggleState.Off
                    : this.ToggleState == ToggleState.Off && this.IsThreeState ? ToggleState.Indeterminate : ToggleState.On;
                if (this.ToggleState == ToggleState.Indeterminate && !this.IsThreeState)
                {
                    this.ToggleState = ToggleState.On;
                }
            }

            base.OnClick(e);
        }

        /// <summary>
        /// The On state is likewise shown with a fixed system colour rather than with theme styles.
        /// </summary>
        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            if (this.ToggleState == ToggleState.On)
            {
                graphics.FillRectangle(new Rectangle(Point.Empty, this.Size), SystemColors.GradientInactiveCaption);
            }

            base.PaintElement(graphics, angle, scale);
        }
    }

    public class RadLabelElement : LightVisualElement
    {
        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.StretchHorizontally = false;
            this.StretchVertically = false;
        }
    }

    /// <summary>An item that shows an image.</summary>
    public class RadImageItem : RadItem
    {
        private Image image;

        public Image Image
        {
            get { return this.image; }
            set
            {
                this.image = value;
                this.InvalidateMeasure();
                this.Invalidate();
            }
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            return this.image == null ? SizeF.Empty : (SizeF)this.image.Size;
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            Graphics g = graphics.UnderlayGraphics as Graphics;
            if (g != null && this.image != null)
            {
                g.DrawImage(this.image, LightVisualElement.Align(new Rectangle(Point.Empty, this.Size), this.image.Size, ContentAlignment.MiddleCenter));
            }
        }
    }

    /// <summary>Base of menu items: text, image and the sub items shown in a drop-down when opened.</summary>
    public class RadMenuItemBase : RadButtonItem
    {
        private readonly RadItemOwnerCollection items;

        public RadMenuItemBase()
        {
            this.items = new RadItemOwnerCollection();
        }

        public event EventHandler DropDownOpening;
        public event EventHandler DropDownOpened;
        public event EventHandler DropDownClosed;

        public RadItemOwnerCollection Items { get { return this.items; } }

        public bool HasChildren { get { return this.items.Count > 0; } }

        internal void RaiseDropDownOpening() { EventHandler h = this.DropDownOpening; if (h != null) { h(this, EventArgs.Empty); } }
        internal void RaiseDropDownOpened() { EventHandler h = this.DropDownOpened; if (h != null) { h(this, EventArgs.Empty); } }
        internal void RaiseDropDownClosed() { EventHandler h = this.DropDownClosed; if (h != null) { h(this, EventArgs.Empty); } }
    }

    public class RadMenuItem : RadMenuItemBase
    {
        public static readonly RadProperty IsCheckedProperty = RadProperty.Register("IsChecked", typeof(bool), typeof(RadMenuItem), new RadElementPropertyMetadata(false));

        private FillPrimitive fillPrimitive;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.fillPrimitive = new FillPrimitive();
            this.fillPrimitive.ZIndex = -1;
            this.Children.Add(this.fillPrimitive);
        }

        /// <summary>The item's background.</summary>
        public FillPrimitive FillPrimitive { get { return this.fillPrimitive; } }

        public RadMenuItem() { }
        public RadMenuItem(string text) { this.Text = text; }
        public RadMenuItem(string text, object tag) { this.Text = text; this.Tag = tag; }

        public event StateChangedEventHandler ToggleStateChanged;

        public bool CheckOnClick { get; set; }

        public string HintText { get; set; }

        public Keys Shortcut { get; set; }

        public ToggleState ToggleState
        {
            get { return this.IsChecked ? ToggleState.On : ToggleState.Off; }
            set { this.IsChecked = value == ToggleState.On; }
        }

        public bool IsChecked
        {
            get { return (bool)this.GetValue(IsCheckedProperty); }
            set
            {
                if (this.IsChecked != value)
                {
                    this.SetValue(IsCheckedProperty, value);
                    StateChangedEventHandler h = this.ToggleStateChanged;
                    if (h != null) { h(this, new StateChangedEventArgs(this.ToggleState)); }
                }
            }
        }

        protected override void OnClick(EventArgs e)
        {
            if (this.CheckOnClick)
            {
                this.IsChecked = !this.IsChecked;
            }

            base.OnClick(e);
        }
    }

    public class RadMenuSeparatorItem : RadMenuItemBase
    {
    }

    public class RadMenuHeaderItem : RadMenuItemBase
    {
        public RadMenuHeaderItem() { }
        public RadMenuHeaderItem(string text) { this.Text = text; }
    }

    /// <summary>An item of a ribbon gallery: a button that paints itself.</summary>
    public class RadGalleryItem : RadButtonElement
    {
        public RadGalleryItem() { }
        public RadGalleryItem(string text) { this.Text = text; }
        public RadGalleryItem(string text, Image image) { this.Text = text; this.Image = image; }

        public string Description { get; set; }
    }
}
