using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Themes;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Represents the style properties of a <see cref="TableCell" />.
    /// </summary>
    public class TableCellProperties : DocumentElementPropertiesBase
    {
        /// <summary>
        /// Each field is assigned in InitProperties, and the accessors below rely on that having
        /// run before they are used.
        /// </summary>
        internal StyleProperty<TableCellBorders, TableCellProperties> bordersProperty;
        internal StyleProperty<Nullable<RadTextAlignment>, TableCellProperties> textAlignmentProperty;
        internal StyleProperty<Nullable<RadVerticalAlignment>, TableCellProperties> verticalAlignmentProperty;
        internal StyleProperty<Nullable<Padding>, TableCellProperties> paddingProperty;
        internal StyleProperty<Nullable<Color>, TableCellProperties> backgroundProperty;
        internal StyleProperty<Nullable<ThemeColorsEnum>, TableCellProperties> themeBackgroundProperty;
        internal StyleProperty<string, TableCellProperties> themeFillShadeProperty;
        internal StyleProperty<string, TableCellProperties> themeFillTintProperty;

        /// <summary>
        /// Gets a struct that holds the borders settings for each cell side.
        /// </summary>
        [XamlSerializable]
        public TableCellBorders Borders
        {
            get
            {
                // Borders is read without .Value, so it can come back null when nothing in the
                // style chain supplies it.
                return this.bordersProperty.GetValueOrDefault();
            }

            set
            {
                this.bordersProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets the property which defines the Text Alignment
        /// </summary>
        [XamlSerializable]
        internal RadTextAlignment TextAlignment
        {
            get
            { 
                // .Value throws InvalidOperationException when no local, style or parent value
                // resolves, so callers may only read this once some level supplies a default.
                return this.textAlignmentProperty.GetValueOrDefault().Value;
            }

            set
            {
                this.textAlignmentProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets the Vertical Alignment of the Text
        /// </summary>
        [XamlSerializable]
        public RadVerticalAlignment VerticalAlignment
        {
            get
            {
                return this.verticalAlignmentProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.verticalAlignmentProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets a struct, which represents the padding of a cell.
        /// </summary>
        [XamlSerializable]
        public Padding Padding
        {
            get
            {
                return this.paddingProperty.GetValueOrDefault().Value;
            }

            set
            {
                this.paddingProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets color of the background.
        /// If value is set the <see cref="ThemeBackground"/> is set to none. 
        /// </summary>
        [XamlSerializable]
        public Color Background
        {
            get
            {
                return this.backgroundProperty.GetValueOrDefault().Value;
            }

            set
            {
                // The old colour is read before SetValue so the comparison below sees the real
                // change.
                Color oldValue = this.Background;
                this.backgroundProperty.SetValue(value);

                // The theme settings are reset only when the colour actually changes and a theme
                // colour is set, so the explicit colour and a theme colour are not both kept.
                // Assigning the same colour again leaves ThemeBackground, shade and tint as they
                // are.
                if (oldValue != value && this.ThemeBackground != ThemeColorsEnum.none)
                {
                    this.ThemeBackground = ThemeColorsEnum.none;
                    // Shade and tint are cleared together with the theme colour, because they only
                    // have meaning relative to a theme colour.
                    this.ThemeFillShade = string.Empty;
                    this.ThemeFillTint = string.Empty;
                }
            }
        }

        /// <summary>
        /// Gets or sets color of the background.
        /// </summary>
        [XamlSerializable(ThemeColorsEnum.none)]
        public ThemeColorsEnum ThemeBackground
        {
            get
            {
                return this.themeBackgroundProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.themeBackgroundProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets shade differentiating from the normal theme color.
        /// </summary>
        [XamlSerializable]
        public string ThemeFillShade
        {
            get
            {
                return this.themeFillShadeProperty.GetValueOrDefault();
            }
            set
            {
                this.themeFillShadeProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets tint differentiating from the normal theme color.
        /// </summary>
        [XamlSerializable]
        public string ThemeFillTint
        {
            get
            {
                return this.themeFillTintProperty.GetValueOrDefault();
            }
            set
            {
                this.themeFillTintProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellProperties"/> class.
        /// <param name="owner">The associated <see cref="StyleDefinition"/></param>
        /// </summary>
        public TableCellProperties(StyleDefinition owner)
            : base(owner)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellProperties"/> class.
        /// <param name="owner">The owner element.</param>
        /// </summary>
        public TableCellProperties(DocumentElement owner)
            : base(owner)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellProperties"/> class.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public TableCellProperties()
        {
        }

        /// <summary>
        /// Inits all style properties.
        /// </summary>
        protected override void InitProperties()
        {
            // Text alignment uses its own property class that follows the parent table's style,
            // which is why it is not a plain StyleProperty like the others.
            this.textAlignmentProperty = new TableCellTextAlignmentProperty(this, TableCell.TextAlignmentProperty);
            this.verticalAlignmentProperty = new StyleProperty<Nullable<RadVerticalAlignment>, TableCellProperties>(this, TableCell.VerticalAlignmentProperty);
            this.paddingProperty = new TableCellPaddingProperty(this, TableCell.PaddingProperty);
            this.backgroundProperty = new StyleProperty<Nullable<Color>, TableCellProperties>(this, TableCell.BackgroundProperty);
            this.themeBackgroundProperty = new StyleProperty<Nullable<ThemeColorsEnum>, TableCellProperties>(this, TableCell.ThemeBackgroundProperty);
            this.themeFillShadeProperty = new StyleProperty<string, TableCellProperties>(this, TableCell.ThemeFillShadeProperty);
            this.themeFillTintProperty = new StyleProperty<string, TableCellProperties>(this, TableCell.ThemeFillTintProperty);
            this.bordersProperty = new StyleProperty<TableCellBorders, TableCellProperties>(this, TableCell.BordersProperty);
        }

        /// <summary>
        /// Creates an instance of the <see cref="DocumentElementPropertiesBase"/> class.
        /// </summary>
        /// <returns>Created instance.</returns>
        protected override DocumentElementPropertiesBase CreateInstance()
        {
            // The copy is bound to the owning document element, not to a StyleDefinition, even
            // when this instance belongs to a style.
            return new TableCellProperties(this.OwnerDocumentElement);
        }

    }

    
}
