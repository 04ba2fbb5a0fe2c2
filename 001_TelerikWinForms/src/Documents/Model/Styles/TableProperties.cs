using System;
using System.Diagnostics.CodeAnalysis;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Themes;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Represents the style properties of a <see cref="Table" />.
    /// </summary>
    public class TableProperties : DocumentElementPropertiesBase
    {
        /// <summary>
        /// The types are cached so the IsAssignableFrom checks below do not repeat typeof on every
        /// property change.
        /// </summary>
        private static readonly Type spanPropertiesType = typeof(SpanProperties);
        private static readonly Type paragraphPropertiesType = typeof(ParagraphProperties);
        private static readonly Type tableCellPropertiesType = typeof(TableCellProperties);

        internal StyleProperty<TableWidthUnit, TableProperties> preferredWidthProperty;
        internal StyleProperty<Nullable<FlowDirection>, TableProperties> flowDirectionProperty;
        internal StyleProperty<Nullable<TableLayoutMode>, TableProperties> layoutModeProperty;
        internal StyleProperty<TableBorders, TableProperties> bordersProperty;
        internal StyleProperty<Nullable<Padding>, TableProperties> cellPaddingProperty;
        internal StyleProperty<Nullable<double>, TableProperties> cellSpacingProperty;
        internal StyleProperty<Nullable<Color>, TableProperties> backgroundProperty;
        internal StyleProperty<Nullable<ThemeColorsEnum>, TableProperties> themeBackgroundProperty;
        internal StyleProperty<string, TableProperties> themeFillShadeProperty;
        internal StyleProperty<string, TableProperties> themeFillTintProperty;
        internal StyleProperty<Nullable<double>, TableProperties> tableIndentProperty;
        internal StyleProperty<Nullable<RadHorizontalAlignment>, TableProperties> horizontalAlignmentProperty;
        internal StyleProperty<Nullable<int>, TableProperties> rowBandSizeProperty;
        internal StyleProperty<Nullable<int>, TableProperties> columnBandSizeProperty;
        internal StyleProperty<TableLook, TableProperties> tableLookProperty;

        /// <summary>
        /// Gets the width of the table.
        /// </summary>
        [XamlSerializable]
        public TableWidthUnit PreferredWidth
        {
            get
            {
                return this.preferredWidthProperty.GetValueOrDefault();
            }
            set
            {
                this.preferredWidthProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets the direction of the flow. Affects alignment of paragraphs inside table cells.
        /// </summary>
        [XamlSerializable]
        public FlowDirection FlowDirection
        {
            get
            {
                return this.flowDirectionProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.flowDirectionProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets the mode of the table, i.e. whether the width of each column is determined by the content of the cells.
        /// </summary>
        [XamlSerializable]
        public TableLayoutMode LayoutMode
        {
            get
            {
                return this.layoutModeProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.layoutModeProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets a struct that holds the borders settings for the table and specifies point size and color.
        /// </summary>
        [XamlSerializable]
        public TableBorders Borders
        {
            get
            {
                return this.bordersProperty.GetValueOrDefault();
            }

            set
            {
                this.bordersProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets the default cell padding of the table.
        /// </summary>
        [XamlSerializable]
        public Padding CellPadding
        {
            get
            {
                return this.cellPaddingProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.cellPaddingProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets the spacing between adjacent cells.
        /// </summary>
        [XamlSerializable]
        public double CellSpacing
        {
            get
            {
                return this.cellSpacingProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.cellSpacingProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets color of the background.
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
                Color oldValue = this.Background;
                this.backgroundProperty.SetValue(value);

                // Unlike the cell version, only ThemeBackground is reset here; ThemeFillShade and
                // ThemeFillTint keep their values.
                if (oldValue != value && this.ThemeBackground != ThemeColorsEnum.none)
                {
                    this.ThemeBackground = ThemeColorsEnum.none;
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
        /// Gets the indent of the table from the beginning of its inner rectangle.
        /// </summary>
        [XamlSerializable]
        public double TableIndent
        {
            get
            {
                return this.tableIndentProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.tableIndentProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets the horizontal alighnment of the table with respect to its inner rectangle.
        /// </summary>
        [XamlSerializable]
        public RadHorizontalAlignment HorizontalAlignment
        {
            get
            {
                return this.horizontalAlignmentProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.horizontalAlignmentProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets the size of each row band - set of alternating rows.
        /// </summary>
        [XamlSerializable]
        public int RowBandSize
        {
            get
            {
                return this.rowBandSizeProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.rowBandSizeProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets the size of each column band - set of alternating columns.
        /// </summary>
        [XamlSerializable]
        public int ColumnBandSize
        {
            get
            {
                return this.columnBandSizeProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.columnBandSizeProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets the flags specifying which elements in the table differ from the base style, and their formatting.
        /// </summary>
        [XamlCompositePropertySerializable]
        public TableLook TableLook
        {
            get
            {
                return this.tableLookProperty.GetValueOrDefault();
            }
            set
            {
                this.tableLookProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableProperties"/> class.
        /// <param name="owner">The associated <see cref="StyleDefinition"/></param>
        /// </summary>
        public TableProperties(StyleDefinition owner)
            : base(owner)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableProperties"/> class.
        /// <param name="owner">The associated <see cref="DocumentElement"/></param>
        /// </summary>
        public TableProperties(DocumentElement owner)
            : base(owner)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableProperties"/> class.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public TableProperties()
        {
        }

        /// <summary>
        /// Inits all style properties.
        /// </summary>
        protected override void InitProperties()
        {
            this.cellPaddingProperty = new StyleProperty<Nullable<Padding>, TableProperties>(this, Table.CellPaddingProperty);
            this.cellSpacingProperty = new StyleProperty<Nullable<double>, TableProperties>(this, Table.CellSpacingProperty);
            this.backgroundProperty = new StyleProperty<Nullable<Color>, TableProperties>(this, Table.BackgroundProperty);
            this.themeBackgroundProperty = new StyleProperty<Nullable<ThemeColorsEnum>, TableProperties>(this, Table.ThemeBackgroundProperty);
            this.themeFillShadeProperty = new StyleProperty<string, TableProperties>(this, Table.ThemeFillShadeProperty);
            this.themeFillTintProperty = new StyleProperty<string, TableProperties>(this, Table.ThemeFillTintProperty);
            this.bordersProperty = new StyleProperty<TableBorders, TableProperties>(this, Table.BordersProperty);
            this.layoutModeProperty = new StyleProperty<Nullable<TableLayoutMode>, TableProperties>(this, Table.LayoutModeProperty);
            this.flowDirectionProperty = new StyleProperty<Nullable<FlowDirection>, TableProperties>(this, Table.FlowDirectionProperty);
            this.tableIndentProperty = new StyleProperty<Nullable<double>, TableProperties>(this, Table.TableIndentProperty);
            this.horizontalAlignmentProperty = new StyleProperty<Nullable<RadHorizontalAlignment>, TableProperties>(this, Table.HorizontalAlignmentProperty);
            this.preferredWidthProperty = new StyleProperty<TableWidthUnit, TableProperties>(this, Table.PreferredWidthProperty);
            this.rowBandSizeProperty = new StyleProperty<Nullable<int>, TableProperties>(this, Table.RowBandSizeProperty);
            this.columnBandSizeProperty = new StyleProperty<Nullable<int>, TableProperties>(this, Table.ColumnBandSizeProperty);
            this.tableLookProperty = new StyleProperty<TableLook, TableProperties>(this, Table.TableLookProperty);
        }

        /// <summary>
        /// Checks if the provided style type is applicable for the owner <see cref="Table"/> element.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <exception cref="System.InvalidOperationException">Thrown when an invalid value is provided.</exception>
        protected override void ValidateStyleType(StyleDefinition value)
        {
            // Null is accepted so that a table's style can be removed; any non-table style type is
            // rejected.
            if (value != null && value.Type != StyleType.Table)
            {
                throw new InvalidOperationException("Unsupported Style type for Table: " + value.Type.ToString());
            }
        }

        /// <summary>
        /// Propagates the change in the Style to all table cells.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        protected override void OnStylePropertyChangedOverride(StylePropertyChangeEventArgs args)
        {
            // Original properties are not propagated to the cells, so this returns before touching
            // any rows.
            if (this.IsOriginalProperties)
            {
                return;
            }

            // What gets refreshed depends on which properties class declares the changed property.
            // Span and paragraph properties go to the paragraphs, and cell properties go to the
            // cells.
            bool shouldUpdateParagraphs = spanPropertiesType.IsAssignableFrom(args.PropertyDefinition.PropertyContainerType) ||
                paragraphPropertiesType.IsAssignableFrom(args.PropertyDefinition.PropertyContainerType);
            bool shouldUpdateCellProperties = tableCellPropertiesType.IsAssignableFrom(args.PropertyDefinition.PropertyContainerType);

            Table table = (Table)this.OwnerDocumentElement;
            foreach (TableRow row in table.Rows)
            {
                foreach (TableCell cell in row.Cells)
                {
                    // The mask is checked for each cell, because a conditional style such as one
                    // for the first row affects only the cells whose mask matches it.
                    bool shouldUpdateDEpendingOnConditionalFormating = ConditionalFormatingHelper.ShouldUpdateStyleProperty(cell.ConditionalFormatingMask, args.ConditionalTableStyleType);

                    // In effect the cell is updated when the property is a cell property and
                    // either the change is unconditional or the cell's mask matches the condition.
                    if ((args.ConditionalTableStyleType == null && shouldUpdateCellProperties)
                        || (args.ConditionalTableStyleType != null && shouldUpdateDEpendingOnConditionalFormating && shouldUpdateCellProperties))
                    {
                        cell.Properties.ParentStylePropertyChangedCallback(args.PropertyDefinition, args.OldValue);
                    }

                    if ((args.ConditionalTableStyleType == null && shouldUpdateParagraphs)
                        || (args.ConditionalTableStyleType != null && shouldUpdateDEpendingOnConditionalFormating && shouldUpdateParagraphs))
                    {
                        foreach (Block block in cell.Blocks)
                        {
                            // Only paragraphs are refreshed; other blocks in the cell, such as
                            // nested tables, are skipped.
                            if (block is Paragraph)
                            {
                                // TextAlignment property is reference to TableStyle.ParagraphProperties.TextAlignment.
                                // When this type of table property is set to null, the value should be updated.
                                if (args.PropertyDefinition == Paragraph.TextAlignmentProperty)
                                {
                                    // The cell's own TextAlignment refers to the table style's
                                    // paragraph alignment, so it must be recalculated too, even
                                    // when the new value is null.
                                    cell.Properties.ParentStylePropertyChangedCallback(TableCell.TextAlignmentProperty, args.OldValue);
                                }

                                // The property value is refreshed before the change is raised on
                                // the block, so handlers see the updated value.
                                block.Properties.ParentStylePropertyChangedCallback(args.PropertyDefinition, args.OldValue);
                                block.OnStylePropertyChanged(args);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Creates an instance of the <see cref="DocumentElementPropertiesBase"/> class.
        /// </summary>
        /// <returns>Created instance.</returns>
        protected override DocumentElementPropertiesBase CreateInstance()
        {
            return new TableProperties(this.OwnerDocumentElement);
        }
    }
}
