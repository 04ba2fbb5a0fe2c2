namespace Telerik.WinForms.Documents.Model
{
	using System;
	using System.Linq;

	using Layout;
	using Model.Styles;
	using System.Windows.Markup;
	using Telerik.WinForms.Documents.DocumentStructure;
	using Telerik.WinForms.Documents.Layout;
	using Telerik.WinForms.Documents.Model.Themes;

    /// <summary>
    /// Represents a single cell in <see cref="Table" />.
    /// </summary>
    [System.Diagnostics.DebuggerDisplay("GridRowIndex = {GridRowIndex}, GridColumnIndex = {GridColumnIndex}, RowSpan = {RowSpan}, ColumnSpan = {ColumnSpan}")]
    [ContentProperty("Blocks")]
    public class TableCell : BlockContainerBase
    {
        #region Properties

        /// <summary>
        /// Gets the <see cref="TableRow" />.
        /// </summary>
        public TableRow Row
        {
            get
            {
                // Throws InvalidCastException if the parent is set but is not a TableRow; returns
                // null when the cell is detached.
                return (TableRow)this.Parent;
            }
        }
        
        #endregion

        #region Static members

        /// <summary>
        /// identifies the property set for Borders stylesheet setter
        /// </summary>
        internal static readonly StylePropertyDefinition<TableCellBorders, TableCellProperties> BordersProperty;

        /// <summary>
        /// identifies the property set for TextAlignment stylesheet setter
        /// </summary>
        internal static readonly StylePropertyDefinition<RadTextAlignment?, TableCellProperties> TextAlignmentProperty;

        /// <summary>
        /// identifies the property set for VerticalAlignment stylesheet setter
        /// </summary>
        public static readonly StylePropertyDefinition<RadVerticalAlignment?, TableCellProperties> VerticalAlignmentProperty;

        /// <summary>
        /// identifies the property set for Padding stylesheet setter
        /// </summary>
        public static readonly StylePropertyDefinition<Padding?, TableCellProperties> PaddingProperty;

        /// <summary>
        /// identifies the property set for Background stylesheet setter
        /// </summary>
        public static readonly StylePropertyDefinition<Telerik.WinControls.RichTextEditor.UI.Color?, TableCellProperties> BackgroundProperty;

        /// <summary>
        /// identifies the property set for ThemeBackground stylesheet setter
        /// </summary>
        public static readonly StylePropertyDefinition<ThemeColorsEnum?, TableCellProperties> ThemeBackgroundProperty;

        /// <summary>
        /// identifies the property set for ThemeFillShade stylesheet setter
        /// </summary>
        public static readonly StylePropertyDefinition<string, TableCellProperties> ThemeFillShadeProperty;

        /// <summary>
        /// identifies the property set for ThemeFillTint stylesheet setter
        /// </summary>
        public static readonly StylePropertyDefinition<string, TableCellProperties> ThemeFillTintProperty;

        #endregion

        #region Members

        /// <summary>
        /// Never below 1 once construction finishes, because the ColumnSpan setter rejects smaller
        /// values.
        /// </summary>
        private int columnSpan;
        /// <summary>
        /// Never below 1 once construction finishes, because the RowSpan setter rejects smaller
        /// values.
        /// </summary>
        private int rowSpan;
        private TableWidthUnit preferredWidth;
        /// <summary>
        /// Created once per cell and bound to this cell, so the stylesheet setters below always
        /// write into this cell's own property set.
        /// </summary>
        private readonly TableCellProperties properties;

        /// <summary>
        /// Event used internally to notify lower level functionality that the table engine uses
        /// that cell's row or parent table will be changed.
        /// </summary>
        [field: NonSerialized()]
        internal event EventHandler RowOrTableChanging;

        /// <summary>
        /// Event used internally to notify lower level functionality that the table engine uses
        /// that cell's row or parent table has been changed.
        /// </summary>
        [field: NonSerialized()]
        internal event EventHandler RowOrTableChanged;
        #endregion

        #region Construction

        /// <summary>
        /// Initializes the stylesheet property definitions of <see cref="TableCell"/>.
        /// </summary>
        static TableCell()
        {
            // Borders are not inheritable, so a cell without a local or style value falls back to
            // the default border set rather than to a parent value.
            BordersProperty = new StylePropertyDefinition<TableCellBorders, TableCellProperties>(
                "Borders",
                StylePropertyOptions.None,
                p => p.bordersProperty,
                DocumentDefaultSettings.DEFAULT_TABLE_CELL_BORDERS);

            // Inheritable, so an unset alignment is resolved from the style chain before falling
            // back to Left.
            TextAlignmentProperty = new StylePropertyDefinition<RadTextAlignment?, TableCellProperties>(
                "TextAlignment",
                StylePropertyOptions.Inheritable,
                p => p.textAlignmentProperty,
                RadTextAlignment.Left);

            VerticalAlignmentProperty = new StylePropertyDefinition<RadVerticalAlignment?, TableCellProperties>(
                "VerticalAlignment",
                StylePropertyOptions.Inheritable,
                p => p.verticalAlignmentProperty,
                RadVerticalAlignment.Top);

            // Padding is the only cell property here flagged AffectsLayout, because changing it
            // alters the space left for the cell content.
            PaddingProperty = new StylePropertyDefinition<Padding?, TableCellProperties>(
                "Padding",
                StylePropertyOptions.Inheritable | StylePropertyOptions.AffectsLayout,
                p => p.paddingProperty,
                DocumentDefaultSettings.DEFAULT_CELL_PADDING);

            // The default background is transparent, so an unset cell shows whatever is painted
            // beneath it.
            BackgroundProperty = new StylePropertyDefinition<Telerik.WinControls.RichTextEditor.UI.Color?, TableCellProperties>(
                "Background",
                StylePropertyOptions.None,
                p => p.backgroundProperty,
                Telerik.WinControls.RichTextEditor.UI.Colors.Transparent);

            // ThemeColorsEnum.none marks that no theme colour is applied to the background.
            ThemeBackgroundProperty = new StylePropertyDefinition<ThemeColorsEnum?, TableCellProperties>(
                "ThemeBackground",
                StylePropertyOptions.None,
                p => p.themeBackgroundProperty,
                ThemeColorsEnum.none);

            // Shade and tint are kept as strings and default to empty; this code does not parse
            // them.
            ThemeFillShadeProperty = new StylePropertyDefinition<string, TableCellProperties>(
                "ThemeFillShade",
                StylePropertyOptions.None,
                p => p.themeFillShadeProperty,
                string.Empty);

            ThemeFillTintProperty = new StylePropertyDefinition<string, TableCellProperties>(
                "ThemeFillTint",
                StylePropertyOptions.None,
                p => p.themeFillTintProperty,
                string.Empty);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCell"/> class.
        /// </summary>
        public TableCell()
        {
            // The property set must exist before anything else runs, because every
            // stylesheet-backed property reads and writes through it.
            this.properties = new TableCellProperties(this);
            // The fields start at 0, so assigning the default spans here differs from the current
            // value and triggers layout invalidation.
            this.ColumnSpan = DocumentDefaultSettings.CELL_COLUMN_SPAN;
            this.RowSpan = DocumentDefaultSettings.CELL_ROW_SPAN;
            
            // A fresh twelve-byte mask for each cell, so cells never share one array.
            this.ConditionalFormatingMask = new byte[12];
        }

        #endregion

        #region Public Properties
              
        /// <summary>
        /// Gets or sets the number of table grid columns to occupy with this cell.
        /// </summary>
        [XamlSerializable]
        public int ColumnSpan
        {
            get
            {
                return this.columnSpan;
            }
            set
            {
                // Zero or a negative span would leave the cell occupying no grid column.
                if (value < 1)
                {
                    throw new InvalidOperationException("ColumnSpan must be at least 1.");
                }

                // Assigning the same value is a no-op, so it does not trigger a relayout.
                if (value != this.columnSpan)
                {
                    this.columnSpan = value;
                    this.InvalidateAssociatedBoxesLayout();
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether this cell has row span.
        /// </summary>
        public bool HasRowSpan
        {
            get
            {
                // A RowSpan of 1 means the cell occupies only its own grid row.
                return this.RowSpan > 1;
            }
        }

        /// <summary>
        /// Gets or sets the number of table grid rows to occupy with this cell.
        /// </summary>
        [XamlSerializable]
        public int RowSpan
        {
            get
            {
                return this.rowSpan;
            }
            set
            {
                // Zero or a negative span would leave the cell occupying no grid row.
                if (value < 1)
                {
                    throw new InvalidOperationException("RowSpan must be at least 1.");
                }

                if (value != this.rowSpan)
                {
                    this.rowSpan = value;
                    this.InvalidateAssociatedBoxesLayout();
                }
            }
        }

        /// <summary>
        /// Gets the index of the grid row that this cell occupies with its top most starting edge.
        /// </summary>
        /// <remarks>
        /// The index of the first grid row is zero.
        /// </remarks>
        public int GridRowIndex
        {
            get;
            // Only the assembly assigns grid positions, from its placement of cells in the table
            // grid.
            internal set;
        }

        /// <summary>
        /// Gets the index of the grid column that this cell occupies with its left most starting edge.
        /// </summary>
        /// <remarks>
        /// The index of the first grid column is zero.
        /// </remarks>
        public int GridColumnIndex
        {
            get;
            internal set;
        }

        /// <summary>
        /// Gets or sets the value of the preferred width unit for the cell.
        /// </summary>
        [XamlSerializable]
        public TableWidthUnit PreferredWidth
        {
            get
            {
                return this.preferredWidth;
            }
            set
            {
                // Skips invalidation when the width does not change; the comparison uses
                // TableWidthUnit's own inequality.
                if (this.preferredWidth != value)
                {
                    this.preferredWidth = value;
                    this.InvalidateAssociatedBoxesLayout();
                }
            }
        }

        /// <summary>
        /// Returns true if the cell is first in its parent row.
        /// </summary>
        public bool IsFirst
        {
            get
            {
                if (this.Row == null)
                {
                    return false;
                }

                // Compares by reference, so an equal but different cell instance is never reported
                // as first.
                return Object.ReferenceEquals(this.Row.Cells.First, this);
            }
        }

        /// <summary>
        /// Returns true if the cell is last in its parent row.
        /// </summary>
        public bool IsLast
        {
            get
            {
                if (this.Row == null)
                {
                    return false;
                }

                // Compares by reference, so an equal but different cell instance is never reported
                // as last.
                return Object.ReferenceEquals(this.Row.Cells.Last, this);
            }
        }

        #endregion

        #region Internal Properties
        internal override DocumentElementPropertiesBase Properties
        {
            get
            {
                return this.properties;
            }
        }

        /// <summary>
        /// Allocated with twelve entries in the constructor; nothing in this class reads or writes
        /// it after that.
        /// </summary>
        internal byte[] ConditionalFormatingMask { get; set; }

        /// <summary>
        /// Gets or sets whether this cell is marked for deletion when an ongoing merge operation finishes.
        /// </summary>
        internal bool IsMarkedForDeletion { get; set; }

        #endregion

        #region Stylesheet properties

        /// <summary>
        /// Gets or sets the cell borders.
        /// </summary>
        [XamlSerializable]
        public TableCellBorders Borders
        {
            get
            {
                return this.properties.Borders;
            }
            set
            {
                this.properties.Borders = value;
            }
        }

        /// <summary>
        /// Gets or sets the text alignment.
        /// </summary>
        [XamlSerializable]
        public RadTextAlignment TextAlignment
        {
            get
            {
                return this.properties.TextAlignment;
            }
            set
            {
                this.properties.TextAlignment = value;
            }
        }

        /// <summary>
        /// Gets or sets the vertical alignment.
        /// </summary>
        [XamlSerializable]
        public RadVerticalAlignment VerticalAlignment
        {
            get
            {
                return this.properties.VerticalAlignment;
            }
            set
            {
                this.properties.VerticalAlignment = value;
            }
        }

        /// <summary>
        /// Gets or sets the padding.
        /// </summary>
        [XamlSerializable]
        public Padding Padding
        {
            get
            {
                return this.properties.Padding;
            }
            set
            {
                this.properties.Padding = value;
            }
        }

        /// <summary>
        /// Gets or sets the background color.
        /// </summary>
        [XamlSerializable]
        public Telerik.WinControls.RichTextEditor.UI.Color Background
        {
            get
            {
                return this.properties.Background;
            }
            set
            {
                this.properties.Background = value;
            }
        }

        #region Theme Properties

        /// <summary>
        /// Gets or sets the theme color of the cell's background.
        /// </summary>
        [XamlSerializable]
        public ThemeColorsEnum ThemeBackground
        {
            get
            {
                return this.properties.ThemeBackground;
            }
            set
            {
                this.properties.ThemeBackground = value;
            }
        }

        /// <summary>
        /// Gets or sets the shade of the fill color.
        /// </summary>
        [XamlSerializable]
        public string ThemeFillShade
        {
            get
            {
                return this.properties.ThemeFillShade;
            }
            set
            {
                this.properties.ThemeFillShade = value;
            }
        }

        /// <summary>
        /// Gets or sets the tint of the fill color.
        /// </summary>
        [XamlSerializable]
        public string ThemeFillTint
        {
            get
            {
                return this.properties.ThemeFillTint;
            }
            set
            {
                this.properties.ThemeFillTint = value;
            }
        } 
        #endregion
        #endregion

        #region Public Methods       

        /// <summary>
        /// Creates the layout box for a table cell.
        /// </summary>
        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            return new TableCellLayoutBox(this,documentCollection);
        }
        #endregion

        #region Protected methods

        /// <summary>
        /// Creates a new instance of TableCell.
        /// </summary>
        protected override DocumentElement CreateNewElementInstance()
        {
            return new TableCell();
        }

        /// <summary>
        /// Copies the properties of a TableCell.
        /// </summary>
        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            TableCell cell = (TableCell)fromElement;
            // Spans go through their setters, so values below 1 in the source cell would throw
            // here as well.
            this.ColumnSpan = cell.ColumnSpan;
            this.RowSpan = cell.RowSpan;
            this.PreferredWidth = cell.PreferredWidth;
            // Style-backed values such as borders, alignment, padding and fill are copied through
            // the property set, not field by field.
            this.Properties.CopyPropertiesFrom(cell.Properties);
        }

        /// <summary>
        /// Invoked when a property value changes.
        /// </summary>
        internal override void OnPropertyValueChanged(IStylePropertyDefinition propertyDefinition, object oldValue, object newValue)
        {
            base.OnPropertyValueChanged(propertyDefinition, oldValue, newValue);

            // Border changes can alter the table's shared border grid, so the grandparent table is
            // told to rebuild it. A detached cell or a cell in a detached row skips this step.
            if (propertyDefinition != null && propertyDefinition == TableCell.BordersProperty && this.Parent != null && this.Parent.Parent != null)
            {
                ((Table)this.Parent.Parent).InvalidateTableBorderGrid();
            }
        } 
        #endregion

        #region Internal methods

        /// <summary>
        /// Returns the last layout box of this cell that has content, falling back to the plain
        /// last box when every box is empty.
        /// </summary>
        internal TableCellLayoutBox GetLastNonEmptyLayoutBox()
        {
            // Assumes the cell already has at least one layout box, all of type
            // TableCellLayoutBox.
            TableCellLayoutBox lastLayoutBox = (TableCellLayoutBox)this.LastLayoutBox;

            if (lastLayoutBox.IsEmptyContainer)
            {
                // Walks backward so the nearest non-empty box wins; if none is found, the empty
                // last box is returned.
                foreach (TableCellLayoutBox layoutBox in this.GetAssociatedLayoutBoxes().Reverse().Cast<TableCellLayoutBox>())
                {
                    if (layoutBox.IsEmptyContainer == false)
                    {
                        lastLayoutBox = layoutBox;
                        break;
                    }
                }
            }

            return lastLayoutBox;
        }    

        #endregion

        #region Private methods

        /// <summary>
        /// Called when the <see cref="ICompositeElement.Parent" /> value is about to change and raises the <see cref="RowOrTableChanging"/> event.
        /// </summary>
        protected override void OnParentChanging()
        {
            base.OnParentChanging();
            OnRowOrTableChanging();
        }

        /// <summary>
        /// Called after the <see cref="ICompositeElement.Parent" /> property changed and raises the <see cref="RowOrTableChanged"/> event.
        /// </summary>
        protected override void OnParentChanged()
        {
            base.OnParentChanged();
            OnRowOrTableChanged();
        }

        /// <summary>
        /// Called when the <see cref="Table" /> the parent <see cref="TableRow"/> value is about to change and raises the <see cref="RowOrTableChanging"/> event.
        /// </summary>
        internal void OnTableChanging()
        {
            // Calls the base hooks directly, so a table change on the row runs the same
            // parent-change handling as a change of this cell's own parent.
            base.OnParentChanging();
            OnRowOrTableChanging();
        }

        /// <summary>
        /// Called after the <see cref="Table" /> the parent <see cref="TableRow"/> property changed and raises the <see cref="RowOrTableChanged"/> event.
        /// </summary>
        internal void OnTableChanged()
        {
            base.OnParentChanged();
            OnRowOrTableChanged();
        }
     
        /// <summary>
        /// Notifies other parts of the system that this <see cref="DocumentElement"/> parent is about to change.
        /// </summary>
        private void OnRowOrTableChanging()
        {
            // Listeners are optional; with none attached nothing is raised.
            if (this.RowOrTableChanging != null)
            {
                this.RowOrTableChanging(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Notifies other parts of the system that the <see cref="Table" /> or <see cref="TableRow" /> parents are changed.
        /// </summary>
        private void OnRowOrTableChanged()
        {
            if (this.RowOrTableChanged != null)
            {
                this.RowOrTableChanged(this, EventArgs.Empty);
            }
        }

        #endregion      
    }
}
