/*
 * Edits the character formatting of a style or of one list level through a strip of font, size,
 * bold, italic, underline and color controls. A caller loads a target with
 * SetCurrentStyleDefinition or SetCurrentListStyle, which find the span properties being edited
 * and push their values into the controls. Each control's change handler then writes the new value
 * straight back into those same span properties and raises StyleDefinitionChanged. The
 * notSuspendStyleDefinitionChanged flag is off while the controls are being filled, so loading
 * itself writes nothing back and raises no event.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Color = Telerik.WinControls.RichTextEditor.UI.Color;
using FontFamily = Telerik.WinControls.RichTextEditor.UI.FontFamily;
using FontStyles = Telerik.WinControls.RichTextEditor.UI.FontStyles;
using FontWeights = Telerik.WinControls.RichTextEditor.UI.FontWeights;
using Telerik.WinControls.UI;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    [ToolboxItem(false)]
    public partial class SpanProperties : UserControl
    {
        /// <summary>
        /// Binds the font list by DisplayName for both shown text and value. Fills the size list
        /// with point values, which the size code converts to and from the DIP units stored in the
        /// span properties.
        /// </summary>
        public SpanProperties()
        {
            this.InitializeComponent();
            this.radDropDownListFontFamily.ValueMember = "DisplayName";
            this.radDropDownListFontFamily.DisplayMember = "DisplayName";
            this.radDropDownListFontFamily.DataSource = FontManager.GetRegisteredFonts();
            this.radDropDownListFontSize.DataSource = new List<double>() { 8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24, 26, 28, 36, 48, 72 };
        }

        private Telerik.WinForms.Documents.Model.Styles.StyleDefinition styleDefinition;
        /// <summary>
        /// Setting this property only stores the definition. Unlike SetCurrentStyleDefinition, it
        /// neither refreshes the controls nor turns change handling back on.
        /// </summary>
        public Telerik.WinForms.Documents.Model.Styles.StyleDefinition StyleDefinition
        {
            get
            {
                return this.styleDefinition;
            }
            set
            {
                this.styleDefinition = value;
            }
        }

        /// <summary>
        /// When set, the list level at levelIndex is edited in place of the style definition. Only
        /// SetCurrentListStyle assigns these two fields.
        /// </summary>
        private Telerik.WinForms.Documents.Model.ListStyle listStyle;
        private int levelIndex;

        /// <summary>
        /// Finds the span properties every handler edits, in order of precedence: a list style
        /// level first, then the definition's linked style, then the definition's own properties.
        /// Returns null only when there is neither a list style nor a definition.
        /// </summary>
        private Telerik.WinForms.Documents.Model.Styles.SpanProperties GetEditedSpanProperties()
        {
            if (this.listStyle != null)
            {
                return this.listStyle.Levels[levelIndex].SpanProperties;
            }
            if (this.StyleDefinition == null)
            {
                return null;
            }

            if (this.StyleDefinition.LinkedStyle != null)
            { 
                return this.StyleDefinition.LinkedStyle.SpanProperties;
            }
            return StyleDefinition.SpanProperties;
        }

        /// <summary>
        /// Starts false, so every control handler ignores changes until one of the two Set methods
        /// has finished loading a target.
        /// </summary>
        private bool notSuspendStyleDefinitionChanged = false;
        public EventHandler StyleDefinitionChanged;

        public void SetCurrentStyleDefinition(Telerik.WinForms.Documents.Model.Styles.StyleDefinition styleDefinition)
        {
            // Suspends the handlers while the controls are filled below. Otherwise each
            // programmatic selection or IsChecked change would write back into the properties and
            // raise StyleDefinitionChanged.
            this.notSuspendStyleDefinitionChanged = false;
            this.styleDefinition = styleDefinition;
            Telerik.WinForms.Documents.Model.Styles.SpanProperties spanProperties = this.GetEditedSpanProperties();
            this.SetSpanPropertiesFromCurrentStyle(spanProperties);
            this.notSuspendStyleDefinitionChanged = true;
        }

        /// <summary>
        /// Once set, the list style stays in effect for later SetCurrentStyleDefinition calls,
        /// because GetEditedSpanProperties checks it before the definition.
        /// </summary>
        public void SetCurrentListStyle(Telerik.WinForms.Documents.Model.ListStyle listStyle, int levelIndex)
        {
            this.notSuspendStyleDefinitionChanged = false;
            this.listStyle = listStyle;
            this.levelIndex = levelIndex;
            Telerik.WinForms.Documents.Model.Styles.SpanProperties spanProperties = this.GetEditedSpanProperties();
            this.SetSpanPropertiesFromCurrentStyle(spanProperties);
            this.notSuspendStyleDefinitionChanged = true;
        }

        private void SetSpanPropertiesFromCurrentStyle(Telerik.WinForms.Documents.Model.Styles.SpanProperties spanProperties)
        {
            // Each toggle is checked only on an exact match. A weight other than Bold, a style
            // other than Italic or an underline other than Line leaves it unchecked.
            this.radToggleButtonBold.IsChecked = (spanProperties.FontWeight ==FontWeights.Bold);
            this.radToggleButtonItalic.IsChecked = (spanProperties.FontStyle == FontStyles.Italic);
            this.radToggleButtonUnderline.IsChecked = (spanProperties.UnderlineDecoration == UnderlineTypes.Line);

            // A negative size clears the selection. Otherwise the size is converted from DIPs to
            // points and rounded to one decimal before it is compared with the list. For example,
            // a converted 10.96 becomes 11.0 and selects the 11 entry, while 10.94 becomes 10.9,
            // matches nothing and leaves the earlier selection in place.
            if (spanProperties.FontSize >= 0)
            {
                double sizeInPoints = Math.Round(Unit.DipToPoint(spanProperties.FontSize), 1);
                foreach (RadListDataItem listDataItem in this.radDropDownListFontSize.Items)
                {
                    if ((double)listDataItem.DataBoundItem == sizeInPoints)
                    {
                        this.radDropDownListFontSize.SelectedItem = listDataItem;
                        break;
                    }
                }
            }
            else
            {
                this.radDropDownListFontSize.SelectedItem = null;
            }

            // Families are matched by Source. A family missing from the registered list keeps the
            // previous selection, while a null family clears it.
            if (spanProperties.FontFamily != null)
            {
                string fontFamilyName = spanProperties.FontFamily.Source;
                foreach (RadListDataItem listDataItem in this.radDropDownListFontFamily.Items)
                {
                    FontFamilyInfo fontFamilyInfo = listDataItem.DataBoundItem as FontFamilyInfo;
                    if (fontFamilyInfo.Source == fontFamilyName)
                    {
                        this.radDropDownListFontFamily.SelectedItem = listDataItem;
                        break;
                    }
                }
            }
            else
            {
                this.radDropDownListFontFamily.SelectedItem = null;
            }
            Color color = spanProperties.ForeColor;
            // The cast converts the editor's color type to the WinForms color the box shows. The
            // color handler casts back the other way.
            this.radColorBoxForeColor.Value = (System.Drawing.Color)color;
        }


        /// <summary>
        /// Raises the event only outside loading, and only when a listener is attached.
        /// </summary>
        private void OnStyleDefinitionChanged()
        {
            if (this.notSuspendStyleDefinitionChanged && this.StyleDefinitionChanged != null)
            {
                this.StyleDefinitionChanged(this, EventArgs.Empty);
            }
        }

        private void radDropDownListFontFamily_SelectedIndexChanged(object sender, Telerik.WinControls.UI.Data.PositionChangedEventArgs e)
        {
            if (this.notSuspendStyleDefinitionChanged)
            {
                Telerik.WinForms.Documents.Model.Styles.SpanProperties spanProperties = this.GetEditedSpanProperties();
                if (radDropDownListFontFamily.SelectedItem != null)
                {
                    // The family is written only when an item is selected, but the event below is
                    // raised in either case.
                    spanProperties.FontFamily = radDropDownListFontFamily.SelectedItem.DataBoundItem as FontFamily;
                }
                OnStyleDefinitionChanged();
            }       
        }

        private void radDropDownListFontSize_SelectedIndexChanged(object sender, Telerik.WinControls.UI.Data.PositionChangedEventArgs e)
        {
            if (this.notSuspendStyleDefinitionChanged)
            {
                Telerik.WinForms.Documents.Model.Styles.SpanProperties spanProperties = this.GetEditedSpanProperties();
                if (radDropDownListFontSize.SelectedItem != null)
                {
                    // The selected point value is converted back to DIPs before it is stored. With
                    // no selection, nothing is written and no event is raised.
                    spanProperties.FontSize = Unit.PointToDip((double)radDropDownListFontSize.SelectedItem.DataBoundItem);
                    OnStyleDefinitionChanged();
                }
            }
        }

        private void radToggleButtonBold_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (this.notSuspendStyleDefinitionChanged)
            {
                Telerik.WinForms.Documents.Model.Styles.SpanProperties spanProperties = this.GetEditedSpanProperties();
                // Maps the toggle to exactly two weights. Unchecking always stores Normal,
                // whatever weight was loaded.
                if (this.radToggleButtonBold.IsChecked)
                {
                    spanProperties.FontWeight = FontWeights.Bold;
                }
                else
                {
                    spanProperties.FontWeight = FontWeights.Normal;
                }
                this.OnStyleDefinitionChanged();
            }
        }

        private void radToggleButtonItalic_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (this.notSuspendStyleDefinitionChanged)
            {
                Telerik.WinForms.Documents.Model.Styles.SpanProperties spanProperties = this.GetEditedSpanProperties();
                // Unchecking always stores Normal, whatever font style was loaded.
                if (this.radToggleButtonItalic.IsChecked)
                {
                    spanProperties.FontStyle = FontStyles.Italic;
                }
                else
                {
                    spanProperties.FontStyle = FontStyles.Normal;
                }
                this.OnStyleDefinitionChanged();
            }
        }

        private void radToggleButtonUnderline_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (this.notSuspendStyleDefinitionChanged)
            {
                Telerik.WinForms.Documents.Model.Styles.SpanProperties spanProperties = this.GetEditedSpanProperties();
                // Unchecking always stores None, whatever underline type was loaded.
                if (this.radToggleButtonUnderline.IsChecked)
                {
                    spanProperties.UnderlineDecoration = UnderlineTypes.Line;
                }
                else
                {
                    spanProperties.UnderlineDecoration = UnderlineTypes.None;
                }
                this.OnStyleDefinitionChanged();
            }
        }

        private void radColorBoxForeColor_ValueChanged(object sender, EventArgs e)
        {
            if (this.notSuspendStyleDefinitionChanged)
            {
                Telerik.WinForms.Documents.Model.Styles.SpanProperties spanProperties = this.GetEditedSpanProperties();
                // With no list style or definition loaded there is nothing to write to, so the
                // change is dropped without raising the event.
                if (spanProperties != null)
                {
                    spanProperties.ForeColor = (Color)this.radColorBoxForeColor.Value;
                    this.OnStyleDefinitionChanged();
                }
            }
        }
    }
}
