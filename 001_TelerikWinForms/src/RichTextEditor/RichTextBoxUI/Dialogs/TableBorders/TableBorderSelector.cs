/*
 * Lets the user pick a table border's style, color and thickness, and shows a centered preview of
 * the result. The style list binds nine HorizontalBorderGridItem entries, each drawn by
 * BorderVisualItem. A static table of StylePredefinedSettings per style sets the thickness
 * editor's range, step and default, and the style's default color. Each of the three edit handlers
 * rebuilds selectedBorder with one property replaced, redraws the preview and raises
 * SelectedBorderChanged. Setting SelectedBorder from code detaches those handlers, syncs the three
 * editors and reattaches them, so it raises no change event.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders
{
    /// <summary>
    /// Represents a UserControl that enables selection of <see cref="Border"/> settings
    /// </summary>
    [ToolboxItem(false)]
    public class TableBorderSelector : System.Windows.Forms.UserControl
    {
        #region Static Fields

        /// <summary>
        /// Shared by all instances and filled once by the static constructor. Its keys are the nine
        /// styles the list offers, so UpdateDefaultValues throws KeyNotFoundException for any other
        /// style.
        /// </summary>
        static Dictionary<BorderStyle, StylePredefinedSettings> StyleWidthSettings;
        /// <summary>
        /// Per-instance list bound as the style list's data source. SetSelectedBorderSilently
        /// searches these same objects, so assigning one of them to SelectedValue selects its row.
        /// </summary>
        List<HorizontalBorderGridItem> bordersList;

        #endregion

        #region Fields

        /// <summary>
        /// Default color of the currently selected style, as UpdateDefaultValues last set it. The
        /// color box is only switched to a new style's color while it still equals this value.
        /// </summary>
        Color defaultColor = Colors.Black;
        /// <summary>
        /// Replaced, never mutated, by each handler. It starts as a 1-point black Single border,
        /// which matches the first list entry.
        /// </summary>
        Border selectedBorder;
        private EventHandler selectedBorderChanged;
        /// <summary>
        /// Preview element now in the panel, kept so that UpdatePreview can remove it before adding
        /// the next one.
        /// </summary>
        Telerik.WinControls.RadElement previousElement;

        #endregion

        #region Properties

        /// <summary>
        /// Gets/Sets SelectedBorder.
        /// the border values for current layer
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Border SelectedBorder
        {
            get
            {
                return selectedBorder;
            }
            set
            {
                if (selectedBorder != value)
                {
                    // value must not be null, since its members are read right away.
                    float thickness = value.Thickness;
                    BorderStyle style;
                    // Inherit and None become Single because the style list has no entry for them,
                    // and SetSelectedBorderSilently would throw ArgumentException for them.
                    if (value.Style != Telerik.WinForms.Documents.Model.BorderStyle.Inherit && value.Style != Telerik.WinForms.Documents.Model.BorderStyle.None)
                        style = value.Style;
                    else
                        style = Telerik.WinForms.Documents.Model.BorderStyle.Single;
                    // Must be assigned before SetSelectedBorderSilently, because
                    // UpdateDefaultValues looks up its settings by this.SelectedBorder.Style. Only
                    // the editor's thickness is clamped there; the stored border keeps
                    // value.Thickness.
                    this.selectedBorder = new Border(thickness, style, value.Color);
                    this.SetSelectedBorderSilently(selectedBorder);

                    this.UpdatePreview();
                }
            }
        }

        #endregion

        #region Ctor

        /// <summary>
        /// Runs once per type, before first use, so all instances share one settings table.
        /// </summary>
        static TableBorderSelector()
        {
            TableBorderSelector.StyleWidthSettings = TableBorderSelector.GetStyleWidthSettings();
        }

        /// <summary>
        /// Builds a fresh dictionary on each call, so callers other than the static constructor get
        /// their own copy. Every style in GetBorderStylesList needs an entry here, or selecting
        /// that style throws.
        /// </summary>
        internal static Dictionary<BorderStyle, StylePredefinedSettings> GetStyleWidthSettings()
        {
            Dictionary<BorderStyle, StylePredefinedSettings> settings = new Dictionary<BorderStyle, StylePredefinedSettings>();

            settings.Add(Telerik.WinForms.Documents.Model.BorderStyle.Single, new StylePredefinedSettings(1.0f, 16.0f, 1.0f, 1.0f, (System.Drawing.Color)Colors.Black));
            settings.Add(Telerik.WinForms.Documents.Model.BorderStyle.Dotted, new StylePredefinedSettings(1.0f, 16.0f, 2.0f, 1.0f, (System.Drawing.Color)Colors.Black));
            settings.Add(Telerik.WinForms.Documents.Model.BorderStyle.DashSmallGap, new StylePredefinedSettings(1.0f, 16.0f, 2.0f, 1.0f, (System.Drawing.Color)Colors.Black));
            settings.Add(Telerik.WinForms.Documents.Model.BorderStyle.Dashed, new StylePredefinedSettings(1.0f, 16.0f, 2.0f, 1.0f, (System.Drawing.Color)Colors.Black));
            settings.Add(Telerik.WinForms.Documents.Model.BorderStyle.DotDash, new StylePredefinedSettings(1.0f, 16.0f, 2.0f, 1.0f, (System.Drawing.Color)Colors.Black));
            settings.Add(Telerik.WinForms.Documents.Model.BorderStyle.DotDotDash, new StylePredefinedSettings(1.0f, 16.0f, 2.0f, 1.0f, (System.Drawing.Color)Colors.Black));
            settings.Add(Telerik.WinForms.Documents.Model.BorderStyle.Double, new StylePredefinedSettings(1.0f, 4.0f, 1f, 1.0f, (System.Drawing.Color)Colors.Black));
            settings.Add(Telerik.WinForms.Documents.Model.BorderStyle.ThreeDEmboss, new StylePredefinedSettings(4.0f, 16.0f, 8.0f, 4.0f, (System.Drawing.Color)Colors.Gray));
            settings.Add(Telerik.WinForms.Documents.Model.BorderStyle.ThreeDEngrave, new StylePredefinedSettings(4.0f, 16.0f, 8.0f, 4.0f, (System.Drawing.Color)Colors.Gray));

            return settings;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public TableBorderSelector()
            : base()
        {
            // Runs first because every later step uses the designer controls.
            this.InitializeComponent();
            this.colorSelector.Value = (System.Drawing.Color)defaultColor;
            this.selectedBorder = new Border(1.0f, Telerik.WinForms.Documents.Model.BorderStyle.Single, Colors.Black);

            // FillStyles selects index 0 before any handler is attached, so construction raises no
            // SelectedBorderChanged and selectedBorder stays as set above.
            bordersList = GetBorderStylesList();
            this.FillStyles();
            // Overwrites the designer's label texts with localized strings.
            this.LocalizeStrings();
        }

        #endregion

        #region Events

        /// <summary>
        /// Event fired when a selection changed
        /// </summary>
        public event EventHandler SelectedBorderChanged
        {
            add { this.selectedBorderChanged += value; }
            remove { this.selectedBorderChanged -= value; }
        }
        #endregion

        #region Methods

        void LocalizeStrings()
        {
            this.radLabel1.Text = LocalizationManager.GetString("Documents_TableBorderSelector_Style");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_TableBorderSelector_Color");
            this.radLabel3.Text = LocalizationManager.GetString("Documents_TableBorderSelector_Width");
            this.radLabel4.Text = LocalizationManager.GetString("Documents_TableBorderSelector_Preview");
        }

        private void FillStyles()
        {
            // Hooked before DataSource is set so that rows created from the bound list use
            // BorderVisualItem.
            this.styleCombo.CreatingVisualListItem += new CreatingVisualListItemEventHandler(styleCombo_CreatingVisualListItem);
            // BorderVisualItem.Attach also reads this height to center each border drawing
            // vertically.
            this.styleCombo.ItemHeight = 34;
            this.styleCombo.DataSource = bordersList;
            this.styleCombo.SelectedIndex = 0;
        }

        void styleCombo_CreatingVisualListItem(object sender, CreatingVisualListItemEventArgs args)
        {
            args.VisualItem = new BorderVisualItem();
        }

        /// <summary>
        /// List row that shows a drawn border in place of text.
        /// </summary>
        class BorderVisualItem : RadListVisualItem
        {
            HorizontalTableBorderUIElement uiElement;

            /// <summary>
            /// Reports the base list item type so the theme styles these rows like ordinary list
            /// items.
            /// </summary>
            protected override Type ThemeEffectiveType
            {
                get
                {
                    return typeof(RadListVisualItem);
                }
            }

            protected override void SynchronizeProperties()
            {
                base.SynchronizeProperties();
                // Cleared after each synchronization so that only the drawn border shows in the
                // row.
                this.Text = "";
            }

            public override void Attach(RadListDataItem data, object context)
            {
                base.Attach(data, context);

                HorizontalBorderGridItem borderItem = data.DataBoundItem as HorizontalBorderGridItem;
                this.uiElement = BorderItemConverter.GetBorderElement(borderItem);
                // Centers vertically: with ItemHeight 34 and an element 10 high, the top is (34 -
                // 10) / 2 = 12.
                this.uiElement.Location = new System.Drawing.Point(0, (data.Owner.ItemHeight - this.uiElement.Size.Height) / 2);
                this.Children.Add(this.uiElement);
            }

            public override void Detach()
            {
                base.Detach();

                // Covers a Detach that comes before any Attach.
                if (this.uiElement != null)
                {
                    this.Children.Remove(this.uiElement);
                }
            }
        }

        /// <summary>
        /// This order is the list order; index 0, Single, is what FillStyles and
        /// SetAllValuesToDefault select. These thicknesses only size the list drawings, not the
        /// editor range.
        /// </summary>
        internal static List<HorizontalBorderGridItem> GetBorderStylesList()
        {
            List<HorizontalBorderGridItem> items = new List<HorizontalBorderGridItem>();

            items.Add(CreateBorderItem(1.0f, Telerik.WinForms.Documents.Model.BorderStyle.Single, Colors.Black));
            items.Add(CreateBorderItem(1.0f, Telerik.WinForms.Documents.Model.BorderStyle.Dotted, Colors.Black));
            items.Add(CreateBorderItem(1.0f, Telerik.WinForms.Documents.Model.BorderStyle.DashSmallGap, Colors.Black));
            items.Add(CreateBorderItem(1.0f, Telerik.WinForms.Documents.Model.BorderStyle.Dashed, Colors.Black));
            items.Add(CreateBorderItem(1.0f, Telerik.WinForms.Documents.Model.BorderStyle.DotDash, Colors.Black));
            items.Add(CreateBorderItem(1.0f, Telerik.WinForms.Documents.Model.BorderStyle.DotDotDash, Colors.Black));
            items.Add(CreateBorderItem(1.0f, Telerik.WinForms.Documents.Model.BorderStyle.Double, Colors.Black));
            items.Add(CreateBorderItem(8f, Telerik.WinForms.Documents.Model.BorderStyle.ThreeDEmboss, Colors.Gray));
            items.Add(CreateBorderItem(8.0f, Telerik.WinForms.Documents.Model.BorderStyle.ThreeDEngrave, Colors.Gray));

            return items;
        }

        internal static HorizontalBorderGridItem CreateBorderItem(float thikness, BorderStyle style, Color color)
        {
            HorizontalBorderGridItem gridItem = new HorizontalBorderGridItem();
            gridItem.Border = new Border(thikness, style, color);

            return gridItem;
        }

        void UpdatePreview()
        {
            // Skipped while the panel does not exist.
            if (this.previewContainer != null)
            {
                HorizontalBorderGridItem borderItem = new HorizontalBorderGridItem();
                borderItem.Border = this.SelectedBorder;

                HorizontalTableBorderUIElement element = BorderItemConverter.GetBorderElement(borderItem);

                // Without this removal, each call would add another element to the panel.
                if (this.previousElement != null)
                {
                    this.previewContainer.PanelElement.Children.Remove(this.previousElement);
                }

                // Centers with integer division: a 120 by 30 panel element and a 100 by 10 border
                // element give (10, 10).
                element.Location = new System.Drawing.Point((this.previewContainer.PanelElement.Size.Width - element.Size.Width) / 2,
                    (this.previewContainer.PanelElement.Size.Height - element.Size.Height) / 2);
                this.previewContainer.PanelElement.Children.Add(element);

                this.previousElement = element;
            }
        }

        void UpdateDefaultValues()
        {
            StylePredefinedSettings settings = TableBorderSelector.StyleWidthSettings[this.SelectedBorder.Style];

            this.thiknessSelector.Minimum = (decimal)settings.Minimum;
            this.thiknessSelector.Maximum = (decimal)settings.Maximum;
            this.thiknessSelector.Step = (decimal)settings.Step;

            // With handlers attached, as during a style change, a differing value sets off
            // thiknessSelector_ValueChanged. So picking a style resets the thickness to that
            // style's default and raises SelectedBorderChanged again.
            this.thiknessSelector.Value = (decimal)settings.Default;

            // A color the user chose is kept; an untouched default follows the style. Going from
            // Single to ThreeDEmboss, the box shows Black, which equals defaultColor Black, so it
            // turns Gray. A red box would stay red.
            if (this.colorSelector.Value == (System.Drawing.Color)defaultColor)
            {
                this.colorSelector.Value = settings.Color;
            }
            // Tracks the new style's color even when the user's color was kept.
            defaultColor = (Color)settings.Color;
        }

        private void SetSelectedBorderSilently(Border newBorder)
        {
            // Removing handlers that were never attached has no effect, so this also works before
            // the first attach.
            this.DetachEvents();

            bool found = false;

            foreach (HorizontalBorderGridItem gridItem in bordersList)
            {
                if (gridItem.Border.Style == newBorder.Style)
                {
                    this.styleCombo.SelectedValue = gridItem;
                    found = true;
                    break;
                }
            }

            // Only styles present in bordersList can be set.
            if (!found)
                throw new ArgumentException("Trying to set unsupported border style");

            // Runs before the two lines below so that the editor's range belongs to the new style
            // and the given color and thickness override its defaults.
            this.UpdateDefaultValues();
            colorSelector.Value = (System.Drawing.Color)newBorder.Color;
            // Clamps into the editor's range: for a range of 1 to 16, a thickness of 20 becomes 16
            // and 0.5 becomes 1.
            thiknessSelector.Value = Math.Min(thiknessSelector.Maximum, Math.Max(thiknessSelector.Minimum, (decimal)newBorder.Thickness));
            // Leaves the handlers attached, even before OnLoad.
            this.AttachEvents();
        }

        private void AttachEvents()
        {
            colorSelector.ValueChanged += new EventHandler(colorSelector_SelectedColorChanged);
            styleCombo.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(styleCombo_SelectionChanged);
            thiknessSelector.ValueChanged += new EventHandler(thiknessSelector_ValueChanged);
        }

        private void DetachEvents()
        {
            this.colorSelector.ValueChanged -= new EventHandler(colorSelector_SelectedColorChanged);
            this.styleCombo.SelectedIndexChanged -= new Telerik.WinControls.UI.Data.PositionChangedEventHandler(styleCombo_SelectionChanged);
            this.thiknessSelector.ValueChanged -= new EventHandler(thiknessSelector_ValueChanged);
        }
        /// <summary>
        /// OnSelectedBorderChanged 
        /// </summary>
        protected void OnSelectedBorderChanged()
        {
            // Raised with this control as sender and empty arguments; does nothing when nobody
            // subscribed.
            if (this.selectedBorderChanged != null)
            {
                this.selectedBorderChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Sets all the elements te default state
        /// </summary>
        public void SetAllValuesToDefault()
        {
            // When handlers are attached and the index changes, styleCombo_SelectionChanged runs
            // first and updates defaultColor, so the next line reads the Single style's color.
            this.styleCombo.SelectedIndex = 0;
            this.colorSelector.Value = (System.Drawing.Color)defaultColor;
            this.thiknessSelector.Value = 0;
        }

        /// <summary>
        /// OnLoad
        /// </summary>
        /// <param name="e"></param>
        protected override void OnLoad(EventArgs e)
        {
            // Draws the preview at load time, also when SelectedBorder was never set.
            this.UpdatePreview();
            // The handlers are attached here once. A SelectedBorder set before the control loads
            // has attached them already, so they are detached first.
            this.DetachEvents();
            this.AttachEvents();
        }

        void colorSelector_SelectedColorChanged(object sender, EventArgs e)
        {
            // Keeps thickness and style and takes only the new color.
            this.selectedBorder = new Border(this.selectedBorder.Thickness, this.selectedBorder.Style, (Color)colorSelector.Value);
            this.UpdatePreview();
            this.OnSelectedBorderChanged();
        }

        void styleCombo_SelectionChanged(object sender, Telerik.WinControls.UI.Data.PositionChangedEventArgs e)
        {
            // SelectedValue holds the HorizontalBorderGridItem itself, as
            // SetSelectedBorderSilently assigns it. The old thickness and color are kept until
            // UpdateDefaultValues changes the editors.
            this.selectedBorder = new Border(
                this.selectedBorder.Thickness, ((HorizontalBorderGridItem)this.styleCombo.SelectedValue).Border.Style, this.selectedBorder.Color);

            this.UpdateDefaultValues();

            this.UpdatePreview();
            this.OnSelectedBorderChanged();
        }

        void thiknessSelector_ValueChanged(object sender, EventArgs e)
        {
            // The editor's decimal value is narrowed to float for Border.
            this.selectedBorder = new Border((float)thiknessSelector.Value, this.selectedBorder.Style, this.selectedBorder.Color);
            this.UpdatePreview();
            this.OnSelectedBorderChanged();
        }
        #endregion


        #region Component Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container if one exists, then the base disposes the child
            // controls.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel3 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel4 = new Telerik.WinControls.UI.RadLabel();
            this.styleCombo = new Telerik.WinControls.UI.RadListControl();
            this.colorSelector = new Telerik.WinControls.UI.RadColorBox();
            this.thiknessSelector = new Telerik.WinControls.UI.RadSpinEditor();
            this.previewContainer = new Telerik.WinControls.UI.RadPanel();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.styleCombo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.colorSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.thiknessSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.previewContainer)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel1.Location = new System.Drawing.Point(0, 0);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(35, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Style:";
            // 
            // radLabel2
            // 
            this.radLabel2.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel2.Location = new System.Drawing.Point(0, 163);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(38, 18);
            this.radLabel2.TabIndex = 0;
            this.radLabel2.Text = "Color:";
            // 
            // radLabel3
            // 
            this.radLabel3.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel3.Location = new System.Drawing.Point(0, 220);
            this.radLabel3.Name = "radLabel3";
            this.radLabel3.Size = new System.Drawing.Size(42, 18);
            this.radLabel3.TabIndex = 0;
            this.radLabel3.Text = "Width:";
            // 
            // radLabel4
            // 
            this.radLabel4.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel4.Location = new System.Drawing.Point(0, 250);
            this.radLabel4.Name = "radLabel4";
            this.radLabel4.Size = new System.Drawing.Size(51, 18);
            this.radLabel4.TabIndex = 0;
            this.radLabel4.Text = "Preview:";
            // 
            // styleCombo
            // 
            this.styleCombo.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.styleCombo.Location = new System.Drawing.Point(0, 24);
            this.styleCombo.Name = "styleCombo";
            this.styleCombo.Size = new System.Drawing.Size(120, 130);
            this.styleCombo.TabIndex = 0;
            this.styleCombo.Text = "radListControl1";
            // 
            // colorSelector
            // 
            this.colorSelector.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.colorSelector.Location = new System.Drawing.Point(0, 187);
            this.colorSelector.Name = "colorSelector";
            this.colorSelector.Size = new System.Drawing.Size(120, 20);
            this.colorSelector.TabIndex = 1;
            this.colorSelector.Text = "radColorBox1";
            // 
            // thiknessSelector
            // 
            this.thiknessSelector.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.thiknessSelector.Location = new System.Drawing.Point(51, 218);
            this.thiknessSelector.Name = "thiknessSelector";
            this.thiknessSelector.Size = new System.Drawing.Size(69, 20);
            this.thiknessSelector.TabIndex = 2;
            this.thiknessSelector.TabStop = false;
            // 
            // previewContainer
            // 
            this.previewContainer.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.previewContainer.Location = new System.Drawing.Point(0, 274);
            this.previewContainer.Name = "previewContainer";
            this.previewContainer.Size = new System.Drawing.Size(120, 30);
            this.previewContainer.TabIndex = 3;
            // 
            // TableBorderSelector
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.previewContainer);
            this.Controls.Add(this.thiknessSelector);
            this.Controls.Add(this.colorSelector);
            this.Controls.Add(this.styleCombo);
            this.Controls.Add(this.radLabel4);
            this.Controls.Add(this.radLabel3);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.radLabel1);
            this.Name = "TableBorderSelector";
            this.Size = new System.Drawing.Size(120, 307);
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.styleCombo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.colorSelector)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.thiknessSelector)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.previewContainer)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Caption labels; LocalizeStrings replaces their designer texts.
        /// </summary>
        private RadLabel radLabel1;
        private RadLabel radLabel2;
        private RadLabel radLabel3;
        private RadLabel radLabel4;
        /// <summary>
        /// List control whose rows are BorderVisualItem drawings of bordersList.
        /// </summary>
        private RadListControl styleCombo;
        private RadColorBox colorSelector;
        /// <summary>
        /// Thickness editor whose Minimum, Maximum and Step follow the selected style through
        /// UpdateDefaultValues.
        /// </summary>
        private RadSpinEditor thiknessSelector;
        /// <summary>
        /// Its panel element holds the preview that UpdatePreview adds.
        /// </summary>
        private RadPanel previewContainer;
        #endregion
    }
}
