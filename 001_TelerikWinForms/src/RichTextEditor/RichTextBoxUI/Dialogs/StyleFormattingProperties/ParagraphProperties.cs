/*
 * Edits the paragraph-level settings of one shared StyleDefinition: text alignment, three preset
 * line-spacing factors, spacing before and after, and left indent, with an embedded SpanProperties
 * control for character settings. SetCurrentStyleDefinition has to be called first; it hands the
 * same definition to the span control and sets the toggle buttons to match it while change
 * handling is switched off. After that, each toggle or button handler writes straight into the
 * definition's ParagraphProperties and raises StyleDefinitionChanged. Changes made in the span
 * control are passed on through the same event, so a listener only needs to subscribe here.
 */
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.UI.Extensibility;
    using Telerik.WinControls.Localization;
    using Telerik.WinControls.UI;
    using Telerik.WinControls.Enumerations;

    /// <summary>
    /// Represents the paragraph options control.
    /// </summary>
    [ToolboxItem(false)]
    public class ParagraphProperties : UserControl
    {
        /// <summary>
        /// False while SetCurrentStyleDefinition sets IsChecked in code, so the ToggleStateChanged
        /// handlers that this triggers neither write back into the definition nor raise the event.
        /// It is also false by default, so every handler does nothing until the first
        /// SetCurrentStyleDefinition call.
        /// </summary>
        bool notSuspendStyleDefinitionChanged;
        /// <summary>
        /// The handlers change this object in place rather than replacing it;
        /// SetCurrentStyleDefinition passes the same reference to spanProperties1.
        /// </summary>
        StyleDefinition styleDefinition;
        /// <summary>
        /// A public delegate field rather than an event, invoked only through
        /// OnStyleDefinitionChanged. It fires for edits made in this control and for edits relayed
        /// from spanProperties1.
        /// </summary>
        public EventHandler StyleDefinitionChanged;

        private System.ComponentModel.IContainer components;
        private Telerik.WinControls.UI.RadSeparator radSeparator4;
        private Telerik.WinControls.UI.RadSeparator radSeparator3;
        private Telerik.WinControls.UI.RadSeparator radSeparator2;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonDoubleLineSpacing;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonJustify;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonHalfLineSpacing;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonRightAlign;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonSingleLineSpacing;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonCenterAlign;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonLeftAlign;
        private Telerik.WinControls.UI.RadSeparator radSeparator1;
        private SpanProperties spanProperties1;
        private Telerik.WinControls.UI.RadButton radButtonIncreaseLineSpacing;
        private Telerik.WinControls.UI.RadButton radButtonDecreaseLineSpacing;
        private Telerik.WinControls.UI.RadButton radButtonOutdent;
        private Telerik.WinControls.UI.RadButton radButtonIndent;

        /// <summary>
        /// Initializes a new instance of the <see cref="ParagraphProperties"/> class.
        /// </summary>
        public ParagraphProperties()
        {
            this.InitializeComponent();
            // Relays character-formatting changes, so they reach StyleDefinitionChanged under the
            // same suppression rule as this control's own changes.
            this.spanProperties1.StyleDefinitionChanged += new EventHandler(SpanPropertiesStyleDefinitionChanged);
        }
        
        /// <summary>
        /// Gets or sets the style definition.
        /// </summary>
        /// <value>The style definition.</value>
        public StyleDefinition StyleDefinition
        {
            get
            {
                return this.styleDefinition;
            }
            set
            {
                // Only stores the reference. It neither updates the toggle buttons nor passes the
                // definition to spanProperties1, so the buttons can show the state of the previous
                // definition; SetCurrentStyleDefinition does both.
                this.styleDefinition = value;
            }
        }

        /// <summary>
        /// Gets the context.
        /// </summary>
        /// <value>The context.</value>
        public StyleFormattingPropertiesDialogContext Context { get; private set; }

        /// <summary>
        /// Sets the current style definition.
        /// </summary>
        /// <param name="styleDefinition">The style definition.</param>
        public void SetCurrentStyleDefinition(StyleDefinition styleDefinition)
        {
            // Turned off before any IsChecked assignment below, because each assignment can run a
            // ToggleStateChanged handler that would otherwise write the value back and raise the
            // event.
            this.notSuspendStyleDefinitionChanged = false;
            this.styleDefinition = styleDefinition;
            this.spanProperties1.SetCurrentStyleDefinition(styleDefinition);
            // All four alignment toggles are cleared first so that only the one chosen by the
            // switch is left checked.
            this.radToggleButtonLeftAlign.IsChecked = false;
            this.radToggleButtonCenterAlign.IsChecked = false;
            this.radToggleButtonRightAlign.IsChecked = false;
            this.radToggleButtonJustify.IsChecked = false;
            // Any alignment value other than the four listed falls to the default branch and shows
            // Left as checked.
            switch (this.StyleDefinition.ParagraphProperties.TextAlignment)
            {
                case RadTextAlignment.Left: this.radToggleButtonLeftAlign.IsChecked = true; break;
                case RadTextAlignment.Center: this.radToggleButtonCenterAlign.IsChecked = true; break;
                case RadTextAlignment.Right: this.radToggleButtonRightAlign.IsChecked = true; break;
                case RadTextAlignment.Justify: this.radToggleButtonJustify.IsChecked = true; break;
                default: this.radToggleButtonLeftAlign.IsChecked = true; break;
            }
            // When LineSpacing is zero or negative, the three spacing toggles keep whatever state
            // they had from the previous definition.
            if (this.StyleDefinition.ParagraphProperties.LineSpacing > 0)
            {
                this.radToggleButtonSingleLineSpacing.IsChecked = false;
                this.radToggleButtonHalfLineSpacing.IsChecked = false;
                this.radToggleButtonDoubleLineSpacing.IsChecked = false;
                // Exact equality with 1, 1.5 and 2, the values the spacing handlers write; a value
                // such as 1.15 leaves all three spacing toggles unchecked.
                if (this.StyleDefinition.ParagraphProperties.LineSpacing == 1)
                    this.radToggleButtonSingleLineSpacing.IsChecked = true;
                else if (this.StyleDefinition.ParagraphProperties.LineSpacing == 1.5)
                    this.radToggleButtonHalfLineSpacing.IsChecked = true;
                else if (this.StyleDefinition.ParagraphProperties.LineSpacing == 2)
                    this.radToggleButtonDoubleLineSpacing.IsChecked = true;
                else
                {
                    this.radToggleButtonSingleLineSpacing.IsChecked = false;
                    this.radToggleButtonHalfLineSpacing.IsChecked = false;
                    this.radToggleButtonDoubleLineSpacing.IsChecked = false;
                }
            }

            // Switched back on only after every toggle matches the definition, so later clicks by
            // the user are applied.
            this.notSuspendStyleDefinitionChanged = true;
        }

        /// <summary>
        /// Raises the <see cref="StyleDefinitionChanged"/> event.
        /// </summary>
        private void OnStyleDefinitionChanged()
        {
            // Nothing is raised while the definition is being loaded, before the first load, or
            // when no handler is attached.
            if (this.notSuspendStyleDefinitionChanged && this.StyleDefinitionChanged != null)
            {
                this.StyleDefinitionChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Forwards the span control's change notification through the suppression check above.
        /// </summary>
        private void SpanPropertiesStyleDefinitionChanged(object sender, EventArgs e)
        {
            this.OnStyleDefinitionChanged();
        }

        private void SetDefaultValueIfSpacingIsNull()
        {
            // Checks SpacingAfter only. For example, SpacingBefore 12 with SpacingAfter 0 resets
            // both to 0, so the next step starts from zero on both sides.
            if (this.notSuspendStyleDefinitionChanged && this.StyleDefinition.ParagraphProperties.SpacingAfter <= 0)
            {
                this.StyleDefinition.ParagraphProperties.SpacingBefore = 0;
                this.StyleDefinition.ParagraphProperties.SpacingAfter = 0;
            }
        }

        private void SettingDefaultValueIfLeftIndentIsNull()
        {
            // A negative indent is raised to 0 before the indent buttons add or subtract their
            // step.
            if (this.StyleDefinition.ParagraphProperties.LeftIndent <= 0)
            {
                this.StyleDefinition.ParagraphProperties.LeftIndent = 0;
            }
        }

        private void radToggleButtonLeftAlign_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            // Only the switch to On is handled. Unchecking the other three fires their handlers
            // with Off, which return without changes, so TextAlignment is written exactly once.
            if (this.notSuspendStyleDefinitionChanged && args.ToggleState == ToggleState.On)
            {
                this.radToggleButtonCenterAlign.IsChecked = false;
                this.radToggleButtonRightAlign.IsChecked = false;
                this.radToggleButtonJustify.IsChecked = false;
                this.StyleDefinition.ParagraphProperties.TextAlignment = RadTextAlignment.Left;
                this.OnStyleDefinitionChanged();
            }
        }

        private void radToggleButtonCenterAlign_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (this.notSuspendStyleDefinitionChanged && args.ToggleState == ToggleState.On)
            {
                this.radToggleButtonLeftAlign.IsChecked = false;
                this.radToggleButtonRightAlign.IsChecked = false;
                this.radToggleButtonJustify.IsChecked = false;
                this.StyleDefinition.ParagraphProperties.TextAlignment = RadTextAlignment.Center;
                this.OnStyleDefinitionChanged();
            }
        }

        private void radToggleButtonRightAlign_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (this.notSuspendStyleDefinitionChanged && args.ToggleState == ToggleState.On)
            {
                this.radToggleButtonLeftAlign.IsChecked = false;
                this.radToggleButtonCenterAlign.IsChecked = false;
                this.radToggleButtonJustify.IsChecked = false;
                this.StyleDefinition.ParagraphProperties.TextAlignment = RadTextAlignment.Right;
                this.OnStyleDefinitionChanged();
            }
        }

        private void radToggleButtonJustify_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (this.notSuspendStyleDefinitionChanged && args.ToggleState == ToggleState.On)
            {
                this.radToggleButtonLeftAlign.IsChecked = false;
                this.radToggleButtonCenterAlign.IsChecked = false;
                this.radToggleButtonRightAlign.IsChecked = false;
                this.StyleDefinition.ParagraphProperties.TextAlignment = RadTextAlignment.Justify;
                this.OnStyleDefinitionChanged();
            }
        }

        private void radToggleButtonSingleLineSpacing_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (this.notSuspendStyleDefinitionChanged && args.ToggleState == ToggleState.On)
            {
                this.radToggleButtonHalfLineSpacing.IsChecked = false;
                this.radToggleButtonDoubleLineSpacing.IsChecked = false;
                // Sets the type to Auto together with the factor 1, the value that
                // SetCurrentStyleDefinition later matches to check this button.
                this.StyleDefinition.ParagraphProperties.LineSpacingType = LineSpacingType.Auto; 
                this.StyleDefinition.ParagraphProperties.LineSpacing = 1;
                this.OnStyleDefinitionChanged();
            }
        }

        private void radToggleButtonHalfLineSpacing_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (this.notSuspendStyleDefinitionChanged && args.ToggleState == ToggleState.On)
            {
                this.radToggleButtonSingleLineSpacing.IsChecked = false;
                this.radToggleButtonDoubleLineSpacing.IsChecked = false;
                // Uses the same Auto type; 1.5 is the value SetCurrentStyleDefinition maps back to
                // this toggle.
                this.StyleDefinition.ParagraphProperties.LineSpacingType = LineSpacingType.Auto; 
                this.StyleDefinition.ParagraphProperties.LineSpacing = 1.5;
                this.OnStyleDefinitionChanged();
            }
        }

        private void radToggleButtonDoubleLineSpacing_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (this.notSuspendStyleDefinitionChanged && args.ToggleState == ToggleState.On)
            {
                this.radToggleButtonSingleLineSpacing.IsChecked = false;
                this.radToggleButtonHalfLineSpacing.IsChecked = false;
                // Uses the same Auto type; 2 maps back to the double-spacing toggle.
                this.StyleDefinition.ParagraphProperties.LineSpacingType = LineSpacingType.Auto; 
                this.StyleDefinition.ParagraphProperties.LineSpacing = 2;
                this.OnStyleDefinitionChanged();
            }
        }

        private void radButtonIncreaseLineSpacing_Click(object sender, EventArgs e)
        {
            if (this.notSuspendStyleDefinitionChanged)
            {
                this.SetDefaultValueIfSpacingIsNull();
                // Six points converted to device-independent pixels, at 1/72 inch per point and
                // 1/96 inch per pixel, is 8. For example, SpacingAfter 10 gives 18 for both before
                // and after; SpacingBefore is overwritten whatever it held.
                double increment = 6;
                double value = this.StyleDefinition.ParagraphProperties.SpacingAfter + Unit.PointToDip(increment);
                this.StyleDefinition.ParagraphProperties.SpacingBefore = value;
                this.StyleDefinition.ParagraphProperties.SpacingAfter = value;
                this.OnStyleDefinitionChanged();
            }
        }

        private void radButtonDecreaseLineSpacing_Click(object sender, EventArgs e)
        {
            if (this.notSuspendStyleDefinitionChanged)
            {
                this.SetDefaultValueIfSpacingIsNull();
                double increment = 6;
                // Same 8-unit step downward, computed from SpacingAfter. Any result at or below
                // zero, for example 5 − 8 = −3, sets both sides to 0.
                double value = this.StyleDefinition.ParagraphProperties.SpacingAfter - Unit.PointToDip(increment);
                if (value > 0)
                {
                    this.StyleDefinition.ParagraphProperties.SpacingBefore = value;
                    this.StyleDefinition.ParagraphProperties.SpacingAfter = value;
                }
                else
                {
                    this.StyleDefinition.ParagraphProperties.SpacingBefore = 0;
                    this.StyleDefinition.ParagraphProperties.SpacingAfter = 0;
                }
                this.OnStyleDefinitionChanged();
            }
        }

        private void radButtonOutdent_Click(object sender, EventArgs e)
        {
            if (this.notSuspendStyleDefinitionChanged)
            {
                this.SettingDefaultValueIfLeftIndentIsNull();
                // The 24 step is applied to LeftIndent as is, with no PointToDip conversion as in
                // the spacing buttons. For example, 48 becomes 24.
                double step = 24;
                double value = this.StyleDefinition.ParagraphProperties.LeftIndent - step;
                this.StyleDefinition.ParagraphProperties.LeftIndent = value;
                this.OnStyleDefinitionChanged();
            }
        }

        private void radButtonIndent_Click(object sender, EventArgs e)
        {
            if (this.notSuspendStyleDefinitionChanged)
            {
                this.SettingDefaultValueIfLeftIndentIsNull();
                double step = 24;
                // Adds the same 24 to the indent after any negative value has been raised to 0.
                // For example, −10 becomes 0 and then 24.
                double value = this.StyleDefinition.ParagraphProperties.LeftIndent + step;
                this.StyleDefinition.ParagraphProperties.LeftIndent = value;
                this.OnStyleDefinitionChanged();
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer's component container when it exists; base.Dispose then
            // releases the child controls added in InitializeComponent.
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates, places and wires the separators, toggles and buttons. Handlers are attached
        /// here, before any definition exists, but they stay inert because the suppression flag
        /// starts false.
        /// </summary>
        private void InitializeComponent()
        {
            this.radSeparator4 = new Telerik.WinControls.UI.RadSeparator();
            this.radSeparator3 = new Telerik.WinControls.UI.RadSeparator();
            this.radSeparator2 = new Telerik.WinControls.UI.RadSeparator();
            this.radSeparator1 = new Telerik.WinControls.UI.RadSeparator();
            this.spanProperties1 = new SpanProperties();
            this.radToggleButtonDoubleLineSpacing = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonJustify = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonHalfLineSpacing = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonRightAlign = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonSingleLineSpacing = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonCenterAlign = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonLeftAlign = new Telerik.WinControls.UI.RadToggleButton();
            this.radButtonIncreaseLineSpacing = new Telerik.WinControls.UI.RadButton();
            this.radButtonDecreaseLineSpacing = new Telerik.WinControls.UI.RadButton();
            this.radButtonOutdent = new Telerik.WinControls.UI.RadButton();
            this.radButtonIndent = new Telerik.WinControls.UI.RadButton();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonDoubleLineSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonJustify)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonHalfLineSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonRightAlign)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonSingleLineSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonCenterAlign)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonLeftAlign)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonIncreaseLineSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDecreaseLineSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOutdent)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonIndent)).BeginInit();
            this.SuspendLayout();
            // 
            // radSeparator4
            // 
            this.radSeparator4.Location = new System.Drawing.Point(267, 36);
            this.radSeparator4.Name = "radSeparator4";
            this.radSeparator4.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator4.ShowShadow = false;
            this.radSeparator4.Size = new System.Drawing.Size(5, 22);
            this.radSeparator4.TabIndex = 17;
            this.radSeparator4.Text = "radSeparator2";
            // 
            // radSeparator3
            // 
            this.radSeparator3.Location = new System.Drawing.Point(204, 36);
            this.radSeparator3.Name = "radSeparator3";
            this.radSeparator3.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator3.ShowShadow = false;
            this.radSeparator3.Size = new System.Drawing.Size(5, 22);
            this.radSeparator3.TabIndex = 18;
            this.radSeparator3.Text = "radSeparator2";
            // 
            // radSeparator2
            // 
            this.radSeparator2.Location = new System.Drawing.Point(113, 36);
            this.radSeparator2.Name = "radSeparator2";
            this.radSeparator2.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator2.ShowShadow = false;
            this.radSeparator2.Size = new System.Drawing.Size(5, 22);
            this.radSeparator2.TabIndex = 19;
            this.radSeparator2.Text = "radSeparator2";
            // 
            // radSeparator1
            // 
            this.radSeparator1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.radSeparator1.Location = new System.Drawing.Point(3, 29);
            this.radSeparator1.Name = "radSeparator1";
            this.radSeparator1.Size = new System.Drawing.Size(396, 4);
            this.radSeparator1.TabIndex = 5;
            this.radSeparator1.Text = "radSeparator1";
            // 
            // spanProperties1
            // 
            this.spanProperties1.Location = new System.Drawing.Point(1, 2);
            this.spanProperties1.Name = "spanProperties1";
            this.spanProperties1.Size = new System.Drawing.Size(399, 27);
            this.spanProperties1.StyleDefinition = null;
            this.spanProperties1.TabIndex = 4;
            // 
            // radToggleButtonDoubleLineSpacing
            // 
            this.radToggleButtonDoubleLineSpacing.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonDoubleLineSpacing.Image = Telerik.WinControls.UI.Properties.Resources.lineSpacing_double16;
            this.radToggleButtonDoubleLineSpacing.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonDoubleLineSpacing.Location = new System.Drawing.Point(178, 36);
            this.radToggleButtonDoubleLineSpacing.Name = "radToggleButtonDoubleLineSpacing";
            this.radToggleButtonDoubleLineSpacing.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonDoubleLineSpacing.TabIndex = 7;
            this.radToggleButtonDoubleLineSpacing.Text = "Double line spacing";
            this.radToggleButtonDoubleLineSpacing.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonDoubleLineSpacing_ToggleStateChanged);
            // 
            // radToggleButtonJustify
            // 
            this.radToggleButtonJustify.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonJustify.Image = Telerik.WinControls.UI.Properties.Resources.alignjustify16;
            this.radToggleButtonJustify.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonJustify.Location = new System.Drawing.Point(87, 36);
            this.radToggleButtonJustify.Name = "radToggleButtonJustify";
            this.radToggleButtonJustify.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonJustify.TabIndex = 8;
            this.radToggleButtonJustify.Text = "Justify";
            this.radToggleButtonJustify.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonJustify_ToggleStateChanged);
            // 
            // radToggleButtonHalfLineSpacing
            // 
            this.radToggleButtonHalfLineSpacing.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonHalfLineSpacing.Image = Telerik.WinControls.UI.Properties.Resources.lineSpacing_half16;
            this.radToggleButtonHalfLineSpacing.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonHalfLineSpacing.Location = new System.Drawing.Point(150, 36);
            this.radToggleButtonHalfLineSpacing.Name = "radToggleButtonHalfLineSpacing";
            this.radToggleButtonHalfLineSpacing.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonHalfLineSpacing.TabIndex = 11;
            this.radToggleButtonHalfLineSpacing.Text = "Half line spacing";
            this.radToggleButtonHalfLineSpacing.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonHalfLineSpacing_ToggleStateChanged);
            // 
            // radToggleButtonRightAlign
            // 
            this.radToggleButtonRightAlign.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonRightAlign.Image = Telerik.WinControls.UI.Properties.Resources.alignright16;
            this.radToggleButtonRightAlign.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonRightAlign.Location = new System.Drawing.Point(59, 36);
            this.radToggleButtonRightAlign.Name = "radToggleButtonRightAlign";
            this.radToggleButtonRightAlign.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonRightAlign.TabIndex = 12;
            this.radToggleButtonRightAlign.Text = "Right align";
            this.radToggleButtonRightAlign.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonRightAlign_ToggleStateChanged);
            // 
            // radToggleButtonSingleLineSpacing
            // 
            this.radToggleButtonSingleLineSpacing.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonSingleLineSpacing.Image = Telerik.WinControls.UI.Properties.Resources.lineSpacing_single16;
            this.radToggleButtonSingleLineSpacing.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonSingleLineSpacing.Location = new System.Drawing.Point(122, 36);
            this.radToggleButtonSingleLineSpacing.Name = "radToggleButtonSingleLineSpacing";
            this.radToggleButtonSingleLineSpacing.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonSingleLineSpacing.TabIndex = 14;
            this.radToggleButtonSingleLineSpacing.Text = "Single line spacing";
            this.radToggleButtonSingleLineSpacing.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonSingleLineSpacing_ToggleStateChanged);
            // 
            // radToggleButtonCenterAlign
            // 
            this.radToggleButtonCenterAlign.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonCenterAlign.Image = Telerik.WinControls.UI.Properties.Resources.aligncenter16;
            this.radToggleButtonCenterAlign.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonCenterAlign.Location = new System.Drawing.Point(31, 36);
            this.radToggleButtonCenterAlign.Name = "radToggleButtonCenterAlign";
            this.radToggleButtonCenterAlign.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonCenterAlign.TabIndex = 15;
            this.radToggleButtonCenterAlign.Text = "Center align";
            this.radToggleButtonCenterAlign.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonCenterAlign_ToggleStateChanged);
            // 
            // radToggleButtonLeftAlign
            // 
            this.radToggleButtonLeftAlign.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonLeftAlign.Image = Telerik.WinControls.UI.Properties.Resources.alignleft16;
            this.radToggleButtonLeftAlign.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonLeftAlign.Location = new System.Drawing.Point(3, 36);
            this.radToggleButtonLeftAlign.Name = "radToggleButtonLeftAlign";
            this.radToggleButtonLeftAlign.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonLeftAlign.TabIndex = 16;
            this.radToggleButtonLeftAlign.Text = "Left align";
            this.radToggleButtonLeftAlign.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonLeftAlign_ToggleStateChanged);
            // 
            // radButtonIncreaseLineSpacing
            // 
            this.radButtonIncreaseLineSpacing.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonIncreaseLineSpacing.Image = Telerik.WinControls.UI.Properties.Resources.lineSpacing_more16;
            this.radButtonIncreaseLineSpacing.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonIncreaseLineSpacing.Location = new System.Drawing.Point(213, 36);
            this.radButtonIncreaseLineSpacing.Name = "radButtonIncreaseLineSpacing";
            this.radButtonIncreaseLineSpacing.Size = new System.Drawing.Size(22, 22);
            this.radButtonIncreaseLineSpacing.TabIndex = 20;
            this.radButtonIncreaseLineSpacing.Text = "Increase line spacing";
            this.radButtonIncreaseLineSpacing.Click += new System.EventHandler(this.radButtonIncreaseLineSpacing_Click);
            // 
            // radButtonDecreaseLineSpacing
            // 
            this.radButtonDecreaseLineSpacing.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonDecreaseLineSpacing.Image = Telerik.WinControls.UI.Properties.Resources.lineSpacing_less16;
            this.radButtonDecreaseLineSpacing.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonDecreaseLineSpacing.Location = new System.Drawing.Point(241, 36);
            this.radButtonDecreaseLineSpacing.Name = "radButtonDecreaseLineSpacing";
            this.radButtonDecreaseLineSpacing.Size = new System.Drawing.Size(22, 22);
            this.radButtonDecreaseLineSpacing.TabIndex = 20;
            this.radButtonDecreaseLineSpacing.Text = "Decrease line spacing";
            this.radButtonDecreaseLineSpacing.Click += new System.EventHandler(this.radButtonDecreaseLineSpacing_Click);
            // 
            // radButtonOutdent
            // 
            this.radButtonOutdent.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonOutdent.Image = Telerik.WinControls.UI.Properties.Resources.outdent16;
            this.radButtonOutdent.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonOutdent.Location = new System.Drawing.Point(276, 36);
            this.radButtonOutdent.Name = "radButtonOutdent";
            this.radButtonOutdent.Size = new System.Drawing.Size(22, 22);
            this.radButtonOutdent.TabIndex = 20;
            this.radButtonOutdent.Text = "Decrease indent";
            this.radButtonOutdent.Click += new System.EventHandler(this.radButtonOutdent_Click);
            // 
            // radButtonIndent
            // 
            this.radButtonIndent.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonIndent.Image = Telerik.WinControls.UI.Properties.Resources.indent16;
            this.radButtonIndent.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonIndent.Location = new System.Drawing.Point(304, 36);
            this.radButtonIndent.Name = "radButtonIndent";
            this.radButtonIndent.Size = new System.Drawing.Size(22, 22);
            this.radButtonIndent.TabIndex = 20;
            this.radButtonIndent.Text = "Increase indent";
            this.radButtonIndent.Click += new System.EventHandler(this.radButtonIndent_Click);
            // 
            // ParagraphProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.radButtonIndent);
            this.Controls.Add(this.radButtonOutdent);
            this.Controls.Add(this.radButtonDecreaseLineSpacing);
            this.Controls.Add(this.radButtonIncreaseLineSpacing);
            this.Controls.Add(this.radSeparator4);
            this.Controls.Add(this.radSeparator3);
            this.Controls.Add(this.radSeparator2);
            this.Controls.Add(this.radToggleButtonDoubleLineSpacing);
            this.Controls.Add(this.radToggleButtonJustify);
            this.Controls.Add(this.radToggleButtonHalfLineSpacing);
            this.Controls.Add(this.radToggleButtonRightAlign);
            this.Controls.Add(this.radToggleButtonSingleLineSpacing);
            this.Controls.Add(this.radToggleButtonCenterAlign);
            this.Controls.Add(this.radToggleButtonLeftAlign);
            this.Controls.Add(this.radSeparator1);
            this.Controls.Add(this.spanProperties1);
            this.Name = "ParagraphProperties";
            this.Size = new System.Drawing.Size(400, 60);
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonDoubleLineSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonJustify)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonHalfLineSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonRightAlign)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonSingleLineSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonCenterAlign)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonLeftAlign)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonIncreaseLineSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDecreaseLineSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOutdent)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonIndent)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
