/*
 * Edits the table-level formatting of a table StyleDefinition: borders, cell background, cell
 * alignment and, through an embedded SpanProperties, character formatting, for the whole table or
 * for one conditional part chosen in the top drop-down. The chosen part becomes
 * ActiveStyleDefinition. When it is a different object from StyleDefinition, borders are written
 * as cell borders; otherwise they are written as table borders. SetCurrentStyleDefinition must run
 * before any control edit takes effect, because the notSuspendStyleDefinitionChanged flag starts
 * false and the handlers ignore changes while it is false. Border edits go into the tableBorders
 * working copy, and UpdateTableBorders commits it and raises StyleDefinitionChanged.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.UI;
using Telerik.WinControls.UI.Data;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders;
using Color = System.Drawing.Color;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    using TableBorders = Telerik.WinForms.Documents.Model.TableBorders;

    /// <summary>
    /// Hidden from the designer toolbox. Callers subscribe to StyleDefinitionChanged and call
    /// SetCurrentStyleDefinition. Edits are assigned to properties of the StyleDefinition passed in
    /// and of its conditional styles.
    /// </summary>
    [ToolboxItem(false)]
    public class TableProperties : UserControl
    {
        /// <summary>
        /// The definition passed to SetCurrentStyleDefinition. Its ConditionalTableStylesCollection
        /// receives any conditional style created in this control.
        /// </summary>
        private StyleDefinition styleDefinition;
        /// <summary>
        /// The part now being edited: the same object as styleDefinition for the whole table, or a
        /// conditional style. Methods compare the two by reference to choose between cell borders
        /// and table borders, and to pick the matching default border style.
        /// </summary>
        private StyleDefinition activeStyleDefinition;
        /// <summary>
        /// Maps each border style to predefined settings whose Default thickness is selected when
        /// the user picks that style. Every style shown in the style list needs an entry here, or
        /// the dictionary indexer throws KeyNotFoundException.
        /// </summary>
        private Dictionary<Telerik.WinForms.Documents.Model.BorderStyle, StylePredefinedSettings> styleWidthSettings;
        /// <summary>
        /// Working copy of the borders being edited. The Update and SetTable methods replace it
        /// with the result of each Set call. Only UpdateTableBorders writes it back into
        /// ActiveStyleDefinition.
        /// </summary>
        private TableBorders tableBorders;
        /// <summary>
        /// False while controls are being filled from a definition, so the change handlers do not
        /// write the values they receive back into it. It stays false from construction until
        /// SetCurrentStyleDefinition runs, so no edit has any effect before then.
        /// </summary>
        private bool notSuspendStyleDefinitionChanged;
        /// <summary>
        /// Data source of the border style drop-down, holding the line samples the user picks from.
        /// </summary>
        private List<HorizontalBorderGridItem> bordersList;
        /// <summary>
        /// Data source of the border type checked list. Through CheckedMember, each entry's
        /// IsChecked is its check state.
        /// </summary>
        private BindingList<BorderTypePredefinedSettings> borderSettings;
        /// <summary>
        /// Public delegate field. It is raised only through OnStyleDefinitionChanged, and only
        /// while changes are not suspended.
        /// </summary>
        public EventHandler StyleDefinitionChanged;
        /// <summary>
        /// Line sample shown in the closed border style drop-down. UpdateSelectedBorderImage
        /// rebuilds it, and the style drop-down's selection handler places it.
        /// </summary>
        private HorizontalTableBorderUIElement uiElement;
        private IContainer components;
        private SpanProperties spanProperties1;
        private RadDropDownList radDropDownListConditioanlStyles;
        private RadLabel radLabel1;
        private RadSeparator radSeparator1;
        private RadDropDownList radDropDownListBorderStyles;
        private RadDropDownList radDropDownListBorderThickness;
        private RadColorBox radColorBoxBorderColor;
        private RadColorBox radColorBoxCellBackColor;
        private RadCheckedDropDownList radCheckedDropDownListBorderTypes;
        private RadDropDownButton radDropDownButtonCellAlignment;

        /// <summary>
        /// Fills every list before any definition is set, while notSuspendStyleDefinitionChanged is
        /// still false. The SelectedIndexChanged events raised by setting DataSource or
        /// SelectedIndex therefore only refresh visuals. FillBorderStyles runs before
        /// borderSettings exists, which works only because the style handler returns before it
        /// reaches any border logic.
        /// </summary>
        public TableProperties()
        {
            // Must run first, since every statement below uses the controls it creates.
            InitializeComponent();
            styleWidthSettings = TableBorderSelector.GetStyleWidthSettings();
            this.tableBorders = new TableBorders();
            this.ConditionalTableStyleDialogOptionsSourceCollection = new LinkedList<Tuple<ConditionalTableStyleDialogOptions, string>>();
            this.bordersList = TableBorderSelector.GetBorderStylesList();
            
            this.FillConditionalStyles();
            this.FillBorderThickness();
            this.FillBorderStyles();
            this.borderSettings = this.FillBorderType();
            // The CreatingVisualListItem handler is attached before DataSource, so the items
            // created for the data use the toggle-button visual. Any ItemCheckedChanged raised
            // while binding reaches UpdateTableBorders, which returns because changes are still
            // suspended.
            this.radCheckedDropDownListBorderTypes.CreatingVisualListItem += this.radCheckedDropDownListBorderTypes_CreatingVisualListItem;
            this.radCheckedDropDownListBorderTypes.ItemCheckedChanged += this.radCheckedDropDownListBorderTypes_ItemCheckedChanged;
            this.radCheckedDropDownListBorderTypes.DisplayMember = "Description";
            this.radCheckedDropDownListBorderTypes.ValueMember = "BorderType";
            // Binds each check box to IsChecked, replacing the null set in InitializeComponent.
            // FillBorderType has already checked AllBorders, so that entry starts checked.
            this.radCheckedDropDownListBorderTypes.CheckedMember = "IsChecked";
            this.radCheckedDropDownListBorderTypes.DataSource = this.borderSettings;
           
            this.spanProperties1.StyleDefinitionChanged += new EventHandler(this.SpanPropertiesStyleDefinitionChanged);
            // The alignment drop-down button holds this single menu item. SetCellAlignment later
            // finds it as Items[0], so it must stay the first item.
            CellContentAlignmentMenuItem item = new CellContentAlignmentMenuItem();
            item.AlignmentChanged += item_AlignmentChanged;
            this.radDropDownButtonCellAlignment.Items.Add(item);
            this.UpdateCellAlignment(item);
            
            // The localized text replaces the label text set by the designer.
            this.radLabel1.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_ApplyFormattingTo");
        }

        /// <summary>
        /// Ordered option/text pairs shown in the conditional drop-down: Item1 is the value and
        /// Item2 the displayed text. The first entry is WholeTable, which SetCurrentStyleDefinition
        /// selects through index 0.
        /// </summary>
        private LinkedList<Tuple<ConditionalTableStyleDialogOptions, string>> ConditionalTableStyleDialogOptionsSourceCollection { get; set; }

        /// <summary>
        /// The setter changes no control. Use SetCurrentStyleDefinition to load a definition into
        /// the controls.
        /// </summary>
        internal StyleDefinition StyleDefinition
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
        /// Assigned by SetCurrentStyleDefinition and by the conditional drop-down handler. Its
        /// reference equality with StyleDefinition decides whether table borders or cell borders
        /// are edited.
        /// </summary>
        internal StyleDefinition ActiveStyleDefinition
        {
            get
            {
                return this.activeStyleDefinition;
            }

            set
            {
                this.activeStyleDefinition = value;
            }
        }

        /// <summary>
        /// Stores a newly created conditional style in StyleDefinition before notifying, so the
        /// edit made to it is kept, then raises StyleDefinitionChanged. Does nothing while changes
        /// are suspended, so filling controls never notifies listeners.
        /// </summary>
        private void OnStyleDefinitionChanged()
        {
            if (notSuspendStyleDefinitionChanged)
            {
               
                this.AddConditionalStyleIfMissing();

                if (this.StyleDefinitionChanged != null)
                {
                    this.StyleDefinitionChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Loads a definition as the whole-table target: StyleDefinition and ActiveStyleDefinition
        /// become the same object. The conditional drop-down is reset to index 0 while suspended,
        /// so its handler returns at once instead of switching definitions. The other controls are
        /// then filled from the definition. Changes are re-enabled at the end, so later user edits
        /// are written into this definition.
        /// </summary>
        public void SetCurrentStyleDefinition(StyleDefinition styleDefinition)
        {
            this.notSuspendStyleDefinitionChanged = false;
            this.styleDefinition = styleDefinition;
            this.ActiveStyleDefinition = styleDefinition;
            this.radDropDownListConditioanlStyles.SelectedIndex = 0;
            this.SetCurrentlySelectedItems(styleDefinition);
            this.notSuspendStyleDefinitionChanged = true;
        }

        /// <summary>
        /// Builds nine border samples: seven line styles at thickness 1 in black, and the two 3D
        /// styles at thickness 8 in gray. The first argument of CreateBorderItem is the thickness,
        /// as SetSelectedBorderStyle shows when it passes Top.Thickness there.
        /// </summary>
        internal static List<HorizontalBorderGridItem> GetBorderStylesList()
        {
            List<HorizontalBorderGridItem> borderStylesList = new List<HorizontalBorderGridItem>();
            borderStylesList.Add(TableBorderSelector.CreateBorderItem(1f, Telerik.WinForms.Documents.Model.BorderStyle.Single, Colors.Black));
            borderStylesList.Add(TableBorderSelector.CreateBorderItem(1f, Telerik.WinForms.Documents.Model.BorderStyle.Dotted, Colors.Black));
            borderStylesList.Add(TableBorderSelector.CreateBorderItem(1f, Telerik.WinForms.Documents.Model.BorderStyle.DashSmallGap, Colors.Black));
            borderStylesList.Add(TableBorderSelector.CreateBorderItem(1f, Telerik.WinForms.Documents.Model.BorderStyle.Dashed, Colors.Black));
            borderStylesList.Add(TableBorderSelector.CreateBorderItem(1f, Telerik.WinForms.Documents.Model.BorderStyle.DotDash, Colors.Black));
            borderStylesList.Add(TableBorderSelector.CreateBorderItem(1f, Telerik.WinForms.Documents.Model.BorderStyle.DotDotDash, Colors.Black));
            borderStylesList.Add(TableBorderSelector.CreateBorderItem(1f, Telerik.WinForms.Documents.Model.BorderStyle.Double, Colors.Black));
            borderStylesList.Add(TableBorderSelector.CreateBorderItem(8f, Telerik.WinForms.Documents.Model.BorderStyle.ThreeDEmboss, Colors.Gray));
            borderStylesList.Add(TableBorderSelector.CreateBorderItem(8f, Telerik.WinForms.Documents.Model.BorderStyle.ThreeDEngrave, Colors.Gray));
            return borderStylesList;
        }

        /// <summary>
        /// Adds thirteen options in display order, then binds the drop-down to them. If setting
        /// DataSource selects the first entry, the handler returns because changes are still
        /// suspended.
        /// </summary>
        private void FillConditionalStyles()
        {
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.WholeTable, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_WholeTable"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.FirstRow, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_FirstRow"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.LastRow, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_LastRow"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.FirstColumn, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_FirstColumn"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.LastColumn, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_LastColumn"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.OddRowBanding, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_OddRowBanding"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.EvenRowBanding, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_EvenRowBanding"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.OddColumnBanding, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_OddColumnBanding"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.EvenColumnBanding, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_EvenColumnBanding"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.TopLeftCell, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_TopLeftCell"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.TopRightCell, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_TopRightCell"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.BottomLeftCell, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BottomLeftCell"));
            this.AddConditionalStyleTuple(ConditionalTableStyleDialogOptions.BottomRightCell, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BottomRightCell"));
            this.radDropDownListConditioanlStyles.DisplayMember = "Item2";
            this.radDropDownListConditioanlStyles.ValueMember = "Item1";
            this.radDropDownListConditioanlStyles.DataSource = this.ConditionalTableStyleDialogOptionsSourceCollection;
        }

        private void AddConditionalStyleTuple(ConditionalTableStyleDialogOptions ctsType, string description)
        {
            this.ConditionalTableStyleDialogOptionsSourceCollection.AddLast(new Tuple<ConditionalTableStyleDialogOptions, string>(ctsType, description));
        }

        /// <summary>
        /// Creates the ten border type entries, each with an icon, a BorderTypes value and
        /// localized text. It links each entry to related entries through SetDependingInstances
        /// with a priority of 1 or 2. How those links change check states is decided inside
        /// BorderTypePredefinedSettings; this method only records them.
        /// </summary>
        private BindingList<BorderTypePredefinedSettings> FillBorderType()
        {
            BindingList<BorderTypePredefinedSettings> predefinedSettingsCollection = new BindingList<BorderTypePredefinedSettings>();
            BorderTypePredefinedSettings allBordersSettings = new BorderTypePredefinedSettings(Telerik.WinControls.UI.Properties.Resources.allBorders16, BorderTypes.AllBorders, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BorderType_AllBorders"));
            BorderTypePredefinedSettings noBordersSettings = new BorderTypePredefinedSettings(Telerik.WinControls.UI.Properties.Resources.noBorders16, BorderTypes.NoBorders, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BorderType_NoBorders"));
            BorderTypePredefinedSettings outsideBordersSettings = new BorderTypePredefinedSettings(Telerik.WinControls.UI.Properties.Resources.outsideBorders16, BorderTypes.OutsideBorders, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BorderType_OutsideBorders"));
            BorderTypePredefinedSettings innerHorizontalSettings = new BorderTypePredefinedSettings(Telerik.WinControls.UI.Properties.Resources.innerHorizontalBorder16, BorderTypes.InnerHorizontalBorder, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BorderType_InnerHorizontalBorder"));
            BorderTypePredefinedSettings innerVertiacalSettings = new BorderTypePredefinedSettings(Telerik.WinControls.UI.Properties.Resources.innerVerticalBorder16, BorderTypes.InnerVerticalBorder, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BorderType_InnerVerticalBorder"));
            BorderTypePredefinedSettings insideBordersSettings = new BorderTypePredefinedSettings(Telerik.WinControls.UI.Properties.Resources.insideBorders16, BorderTypes.InsideBorders, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BorderType_InsideBorders"));
            BorderTypePredefinedSettings topBorderSettings = new BorderTypePredefinedSettings(Telerik.WinControls.UI.Properties.Resources.topBorder16, BorderTypes.TopBorder, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BorderType_TopBorder"));
            BorderTypePredefinedSettings bottomBorderSettings = new BorderTypePredefinedSettings(Telerik.WinControls.UI.Properties.Resources.bottomBorder16, BorderTypes.BottomBorder, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BorderType_BottomBorder"));
            BorderTypePredefinedSettings leftBorderSettings = new BorderTypePredefinedSettings(Telerik.WinControls.UI.Properties.Resources.leftBorder16, BorderTypes.LeftBorder, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BorderType_LeftBorder"));
            BorderTypePredefinedSettings rightBordersSettings = new BorderTypePredefinedSettings(Telerik.WinControls.UI.Properties.Resources.rightBorder16, BorderTypes.RightBorder, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_BorderType_RightBorder"));
            // Priorities follow one pattern. NoBorders and any composite entry that contains the
            // owner are listed at 1. Entries the owner contains are listed at 2. For example,
            // OutsideBorders lists NoBorders and AllBorders at 1, and the four sides at 2.
            allBordersSettings.SetDependingInstances(new List<PriorityDependencySettings>
            {
                new PriorityDependencySettings(noBordersSettings, 1),
                new PriorityDependencySettings(insideBordersSettings, 2),
                new PriorityDependencySettings(outsideBordersSettings, 2),               
            });

            outsideBordersSettings.SetDependingInstances(new List<PriorityDependencySettings>
            {
                new PriorityDependencySettings(noBordersSettings, 1),
                new PriorityDependencySettings(allBordersSettings, 1),
                new PriorityDependencySettings(topBorderSettings, 2),
                new PriorityDependencySettings(bottomBorderSettings, 2),
                new PriorityDependencySettings(leftBorderSettings, 2),
                new PriorityDependencySettings(rightBordersSettings, 2)               
            });

            topBorderSettings.SetDependingInstances(new List<PriorityDependencySettings>
            {
                new PriorityDependencySettings(noBordersSettings, 1),
                new PriorityDependencySettings(allBordersSettings, 1),
                new PriorityDependencySettings(outsideBordersSettings, 1),
            });

            bottomBorderSettings.SetDependingInstances(new List<PriorityDependencySettings>
            {
                new PriorityDependencySettings(noBordersSettings, 1),
                new PriorityDependencySettings(allBordersSettings, 1),
                new PriorityDependencySettings(outsideBordersSettings, 1),
            });

            leftBorderSettings.SetDependingInstances(new List<PriorityDependencySettings>
            {
                new PriorityDependencySettings(noBordersSettings, 1),
                new PriorityDependencySettings(allBordersSettings, 1),
                new PriorityDependencySettings(outsideBordersSettings, 1),
            });

            rightBordersSettings.SetDependingInstances(new List<PriorityDependencySettings>
            {
                new PriorityDependencySettings(noBordersSettings, 1),
                new PriorityDependencySettings(allBordersSettings, 1),
                new PriorityDependencySettings(outsideBordersSettings, 1),
            });

            insideBordersSettings.SetDependingInstances(new List<PriorityDependencySettings>
            {
                new PriorityDependencySettings(noBordersSettings, 1),
                new PriorityDependencySettings(allBordersSettings, 1),
                new PriorityDependencySettings(innerHorizontalSettings, 2),
                new PriorityDependencySettings(innerVertiacalSettings, 2),
            });

            innerHorizontalSettings.SetDependingInstances(new List<PriorityDependencySettings>
            {
                new PriorityDependencySettings(noBordersSettings, 1),
                new PriorityDependencySettings(allBordersSettings, 1),
                new PriorityDependencySettings(insideBordersSettings, 1),
            });

            innerVertiacalSettings.SetDependingInstances(new List<PriorityDependencySettings>
            {
                new PriorityDependencySettings(noBordersSettings, 1),
                new PriorityDependencySettings(allBordersSettings, 1),
                new PriorityDependencySettings(insideBordersSettings, 1),
            });

            // Entries appear in the list in the order they are added here. NoBorders itself gets
            // no depending entries.
            predefinedSettingsCollection.Add(allBordersSettings);
            predefinedSettingsCollection.Add(noBordersSettings);
            predefinedSettingsCollection.Add(outsideBordersSettings);
            predefinedSettingsCollection.Add(insideBordersSettings);
            predefinedSettingsCollection.Add(topBorderSettings);
            predefinedSettingsCollection.Add(bottomBorderSettings);
            predefinedSettingsCollection.Add(leftBorderSettings);
            predefinedSettingsCollection.Add(rightBordersSettings);
            predefinedSettingsCollection.Add(innerHorizontalSettings);
            predefinedSettingsCollection.Add(innerVertiacalSettings);

            // AllBorders starts checked, matching the default state that SetCurrentlySelectedItems
            // falls back to when a definition has no borders.
            allBordersSettings.IsChecked = true;

            return predefinedSettingsCollection;
        }

        /// <summary>
        /// Offers whole thicknesses 1 through 8 as floats. SetSelectedBorderThickness and the style
        /// handler look values up by exact float equality, so a thickness such as 2.5 matches no
        /// entry.
        /// </summary>
        private void FillBorderThickness()
        {
            var borderThicknessSourceCollection = new LinkedList<float>();
            borderThicknessSourceCollection.AddLast(1);
            borderThicknessSourceCollection.AddLast(2);
            borderThicknessSourceCollection.AddLast(3);
            borderThicknessSourceCollection.AddLast(4);
            borderThicknessSourceCollection.AddLast(5);
            borderThicknessSourceCollection.AddLast(6);
            borderThicknessSourceCollection.AddLast(7);
            borderThicknessSourceCollection.AddLast(8);
            this.radDropDownListBorderThickness.DataSource = borderThicknessSourceCollection;
        }

        /// <summary>
        /// Attaches the visual-item handler before binding, so every item draws its line sample.
        /// The item height of 34 is the height that BorderVisualItem centers its sample within. Any
        /// SelectedIndexChanged raised here sets the header sample but, with changes suspended,
        /// touches no borders.
        /// </summary>
        private void FillBorderStyles()
        {
            this.radDropDownListBorderStyles.CreatingVisualListItem += this.radDropDownListBorderStyles_CreatingVisualListItem;
            this.radDropDownListBorderStyles.ListElement.ItemHeight = 34;
            this.radDropDownListBorderStyles.DataSource = this.bordersList;
            this.radDropDownListBorderStyles.SelectedIndex = 0;
        }

        /// <summary>
        /// Fills every control from a definition while changes are suspended, and re-enables
        /// changes at the end even if the caller had suspended them.
        /// callSetCurrentStyleForSpanProperties is false when the span editor has already been
        /// pointed elsewhere, so it is not reset to the passed definition.
        /// </summary>
        private void SetCurrentlySelectedItems(StyleDefinition styleDefinition, bool callSetCurrentStyleForSpanProperties = true)
        {
            notSuspendStyleDefinitionChanged = false;

            if (callSetCurrentStyleForSpanProperties)
            {
                this.spanProperties1.SetCurrentStyleDefinition(styleDefinition);
            }

            // Starts from NoBorders checked. SetBorderTypes then checks the sides found in the
            // borders.
            var noBordersSetting = this.borderSettings.Where(i => i.BorderType == BorderTypes.NoBorders).FirstOrDefault();
            if (noBordersSetting != null)
            {
                noBordersSetting.IsChecked = true;
            }

            // For a conditional style, the working copy is built from its four cell borders, with
            // null for the two remaining TableBorders arguments. For the whole table, it is the
            // table's own borders object.
            if (StyleDefinition != ActiveStyleDefinition)
            {
                tableBorders = new TableBorders(ActiveStyleDefinition.TableCellProperties.Borders.Left,ActiveStyleDefinition.TableCellProperties.Borders.Top,ActiveStyleDefinition.TableCellProperties.Borders.Right,ActiveStyleDefinition.TableCellProperties.Borders.Bottom,null,null);
            }
            else
            {
                this.tableBorders = styleDefinition.TableProperties.Borders;
            }

            // && binds tighter than ||. The test asks whether the borders source for the current
            // mode is not null: table borders for the whole table, or cell borders for a
            // conditional style.
            if (StyleDefinition == ActiveStyleDefinition && StyleDefinition.TableProperties.Borders != null || StyleDefinition != ActiveStyleDefinition && ActiveStyleDefinition.TableCellProperties.Borders != null)
            {
                // Style and thickness are read from TableProperties.Borders of the passed
                // definition, and color from that of the active definition, not from the working
                // copy. In conditional mode they therefore reflect that definition's table
                // borders.
                this.SetBorderTypes(this.tableBorders);
                this.SetSelectedBorderStyle(styleDefinition);
                this.SetSelectedBorderThickness(styleDefinition);
                this.SetSelectedBorderColor();
            }
            else
            {
                // With no borders object, the defaults are shown: AllBorders checked, the first
                // style, thickness 1 and black.
                var allBordersSetting = this.borderSettings.Where(i => i.BorderType == BorderTypes.AllBorders).FirstOrDefault();
                if (allBordersSetting != null)
                {
                    allBordersSetting.IsChecked = true;
                }
                this.radDropDownListBorderStyles.SelectedIndex = 0;
                this.radDropDownListBorderThickness.SelectedIndex = 0;
                this.radColorBoxBorderColor.Value = Color.Black;
            }

            // Rebuilds the header sample for whatever style is now selected.
            this.UpdateSelectedBorderImage();

            // Traced cases: a conditional style with its own non-default background shows that
            // color. A conditional style with the default background, or the whole table, shows
            // StyleDefinition's cell background if that is non-default. Otherwise the box shows
            // black. Setting Value here writes nothing back, because its handler sees changes
            // suspended.
            if (StyleDefinition != ActiveStyleDefinition && !ActiveStyleDefinition.TableCellProperties.Background.Equals(TableCell.BackgroundProperty.DefaultValue))
            {
                this.radColorBoxCellBackColor.Value = ActiveStyleDefinition.TableCellProperties.Background;
            }
            else
            {
                if (!StyleDefinition.TableCellProperties.Background.Equals(TableCell.BackgroundProperty.DefaultValue))
                {
                    this.radColorBoxCellBackColor.Value = StyleDefinition.TableCellProperties.Background;
                }
                else
                {
                    this.radColorBoxCellBackColor.Value = Color.Black;
                }
            }

            this.SetCellAlignment();

            notSuspendStyleDefinitionChanged = true;
        }

        /// <summary>
        /// Picks a style entry only when all six sides share one style. An exact match on
        /// thickness, style and color is tried first, using the item type's equality. If none
        /// matches, the first entry with the same style is taken, so sides that are all Dotted at
        /// thickness 3 in red select a Dotted entry whatever its thickness and color. Mixed styles,
        /// or a style missing from the list, select index 0.
        /// </summary>
        private void SetSelectedBorderStyle(StyleDefinition styleDefinition)
        {
            int selectedIndex = -1;

            var source = this.radDropDownListBorderStyles.DataSource as List<HorizontalBorderGridItem>;

            if (styleDefinition.TableProperties.Borders.Top.Style == styleDefinition.TableProperties.Borders.Bottom.Style
                 && styleDefinition.TableProperties.Borders.Top.Style == styleDefinition.TableProperties.Borders.Left.Style
                 && styleDefinition.TableProperties.Borders.Top.Style == styleDefinition.TableProperties.Borders.Right.Style
                 && styleDefinition.TableProperties.Borders.Top.Style == styleDefinition.TableProperties.Borders.InsideHorizontal.Style
                 && styleDefinition.TableProperties.Borders.Top.Style == styleDefinition.TableProperties.Borders.InsideVertical.Style)
            {
                HorizontalBorderGridItem item = TableBorderSelector.CreateBorderItem(styleDefinition.TableProperties.Borders.Top.Thickness, styleDefinition.TableProperties.Borders.Top.Style, styleDefinition.TableProperties.Borders.Top.Color);
                selectedIndex = source.IndexOf(item);
                if (selectedIndex == -1)
                {
                    item = source.Where(i => i.Border.Style == styleDefinition.TableProperties.Borders.Top.Style).FirstOrDefault();
                    if (item != null)
                    {
                        selectedIndex = source.IndexOf(item);
                    }
                }
            }

            if (selectedIndex > -1)
            {
                this.radDropDownListBorderStyles.SelectedIndex = selectedIndex;
            }
            else
            {
                this.radDropDownListBorderStyles.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Selects the thickness only when all six sides agree and the value is one of the list's
        /// floats. All sides at 3 select index 2. Mixed thicknesses, or a value such as 0.5, select
        /// index 0, which is 1.
        /// </summary>
        private void SetSelectedBorderThickness(StyleDefinition styleDefinition)
        {
            var source = this.radDropDownListBorderThickness.DataSource as LinkedList<float>;
            int selectedIndex = -1;

            if (styleDefinition.TableProperties.Borders.Top.Thickness == styleDefinition.TableProperties.Borders.Bottom.Thickness
                 && styleDefinition.TableProperties.Borders.Top.Thickness == styleDefinition.TableProperties.Borders.Left.Thickness
                 && styleDefinition.TableProperties.Borders.Top.Thickness == styleDefinition.TableProperties.Borders.Right.Thickness
                 && styleDefinition.TableProperties.Borders.Top.Thickness == styleDefinition.TableProperties.Borders.InsideHorizontal.Thickness
                 && styleDefinition.TableProperties.Borders.Top.Thickness == styleDefinition.TableProperties.Borders.InsideVertical.Thickness)
            {
                // LinkedList has no IndexOf, so its values are copied to a list to find the
                // position.
                selectedIndex = source.ToList().IndexOf(styleDefinition.TableProperties.Borders.Top.Thickness);
            }

            if (selectedIndex > -1)
            {
                this.radDropDownListBorderThickness.SelectedIndex = selectedIndex;
            }
            else
            {
                this.radDropDownListBorderThickness.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Reads the active definition's table borders. If all six colors are equal, the box shows
        /// that color; otherwise it shows black. The box's ValueChanged handler ignores this while
        /// changes are suspended.
        /// </summary>
        private void SetSelectedBorderColor()
        {
            if (activeStyleDefinition.TableProperties.Borders.Top.Color == activeStyleDefinition.TableProperties.Borders.Bottom.Color
                && activeStyleDefinition.TableProperties.Borders.Top.Color == activeStyleDefinition.TableProperties.Borders.Left.Color
                && activeStyleDefinition.TableProperties.Borders.Top.Color == activeStyleDefinition.TableProperties.Borders.Right.Color
                && activeStyleDefinition.TableProperties.Borders.Top.Color == activeStyleDefinition.TableProperties.Borders.InsideHorizontal.Color
                && activeStyleDefinition.TableProperties.Borders.Top.Color == activeStyleDefinition.TableProperties.Borders.InsideVertical.Color)
            {
                radColorBoxBorderColor.Value = activeStyleDefinition.TableProperties.Borders.Top.Color;
            } 
            else
            {
                this.radColorBoxBorderColor.Value = Color.Black;
            }
        }

        /// <summary>
        /// Checks the entry for each side whose style differs from the default style of the mode:
        /// the cell border default for a conditional style, or the table border default for the
        /// whole table. The two inside borders are always compared with the table border default.
        /// Only the six single-side entries are set here, and this method never unchecks an entry.
        /// </summary>
        private void SetBorderTypes(TableBorders borders)
        {
           Telerik.WinForms.Documents.Model.BorderStyle defaultStyle;
           if (StyleDefinition != ActiveStyleDefinition)
           {
               defaultStyle = TableCellBorders.DefaultBorder.Style;
           }
           else
           {
               defaultStyle = TableBorders.DefaultBorder.Style;
           }

            if (borders.Top.Style != defaultStyle)
            {
                var topSetting = this.borderSettings.Where(i => i.BorderType == BorderTypes.TopBorder).FirstOrDefault();
                if (topSetting != null)
                {
                    topSetting.IsChecked = true;
                }
            }

            if (borders.Bottom.Style != defaultStyle)
            {
                var bottomSetting = this.borderSettings.Where(i => i.BorderType == BorderTypes.BottomBorder).FirstOrDefault();
                if (bottomSetting != null)
                {
                    bottomSetting.IsChecked = true;
                }
            }

            if (borders.Left.Style != defaultStyle)
            {
                var leftSetting = this.borderSettings.Where(i => i.BorderType == BorderTypes.LeftBorder).FirstOrDefault();
                if (leftSetting != null)
                {
                    leftSetting.IsChecked = true;
                }
            }

            if (borders.Right.Style != defaultStyle)
            {
                var rightSetting = this.borderSettings.Where(i => i.BorderType == BorderTypes.RightBorder).FirstOrDefault();
                if (rightSetting != null)
                {
                    rightSetting.IsChecked = true;
                }
            }

            if (borders.InsideHorizontal.Style != TableBorders.DefaultBorder.Style)
            {
                var innerHorizontalSetting = this.borderSettings.Where(i => i.BorderType == BorderTypes.InnerHorizontalBorder).FirstOrDefault();
                if (innerHorizontalSetting != null)
                {
                    innerHorizontalSetting.IsChecked = true;
                }
            }

            if (borders.InsideVertical.Style != TableBorders.DefaultBorder.Style)
            {
                var innerVerticalSetting = this.borderSettings.Where(i => i.BorderType == BorderTypes.InnerVerticalBorder).FirstOrDefault();
                if (innerVerticalSetting != null)
                {
                    innerVerticalSetting.IsChecked = true;
                }
            }
        }

        /// <summary>
        /// Shows the active definition's horizontal paragraph alignment and vertical cell alignment
        /// in the alignment menu item, then copies that item's selected image to the button.
        /// </summary>
        private void SetCellAlignment()
        {
            CellContentAlignmentMenuItem cellAlignmentMenuItem = this.radDropDownButtonCellAlignment.Items[0] as CellContentAlignmentMenuItem;
            cellAlignmentMenuItem.SetSelected(this.ActiveStyleDefinition.ParagraphProperties.TextAlignment, this.ActiveStyleDefinition.TableCellProperties.VerticalAlignment);
            this.UpdateCellAlignment(cellAlignmentMenuItem);
        }

        /// <summary>
        /// Stores the active definition under the selected option's conditional type, once, when
        /// StyleDefinition does not yet contain that type. An option that ConvertOptionToType
        /// reports as unmapped adds nothing; for such an option the conditional drop-down edits
        /// StyleDefinition itself. Any exception, such as a missing selection or a bound item of
        /// another type, is swallowed and nothing is added.
        /// </summary>
        private void AddConditionalStyleIfMissing()
        {
            try
            {
                var dropDownSource = (Tuple<ConditionalTableStyleDialogOptions, string>)this.radDropDownListConditioanlStyles.SelectedItem.DataBoundItem;
                ConditionalTableStyleTypes ctsType;
                if (ConditionalTableStyleDialogOptionsMapping.ConvertOptionToType(dropDownSource.Item1, out ctsType))
                {
                    if (!this.StyleDefinition.ConditionalTableStylesCollection.ContainsKey(ctsType))
                    {
                        this.StyleDefinition.ConditionalTableStylesCollection.Add(ctsType, this.ActiveStyleDefinition);
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Character formatting edits from the embedded SpanProperties take the same notification
        /// path, so they also store a new conditional style.
        /// </summary>
        private void SpanPropertiesStyleDefinitionChanged(object sender, EventArgs e)
        {
            this.OnStyleDefinitionChanged();
        }

        /// <summary>
        /// Sets one thickness on all six sides of the working copy, keeping each side's style and
        /// color. For example, picking 4 turns a top border of Single 1 red into Single 4 red. Does
        /// nothing while suspended, and nothing reaches the definition until UpdateTableBorders
        /// runs.
        /// </summary>
        private void UpdateBorderThickness(float thickness)
        {
            if (this.tableBorders != null && notSuspendStyleDefinitionChanged)
            {
                this.tableBorders = this.tableBorders.SetTop(new Border(thickness, this.tableBorders.Top.Style, this.tableBorders.Top.Color));
                this.tableBorders = this.tableBorders.SetBottom(new Border(thickness, this.tableBorders.Bottom.Style, this.tableBorders.Bottom.Color));
                this.tableBorders = this.tableBorders.SetLeft(new Border(thickness, this.tableBorders.Left.Style, this.tableBorders.Left.Color));
                this.tableBorders = this.tableBorders.SetRight(new Border(thickness, this.tableBorders.Right.Style, this.tableBorders.Right.Color));
                this.tableBorders = this.tableBorders.SetInsideHorizontal(new Border(thickness, this.tableBorders.InsideHorizontal.Style, this.tableBorders.InsideHorizontal.Color));
                this.tableBorders = this.tableBorders.SetInsideVertical(new Border(thickness, this.tableBorders.InsideVertical.Style, this.tableBorders.InsideVertical.Color));
            }
        }

        /// <summary>
        /// Same pattern for style: every side takes the new style and keeps its own thickness and
        /// color.
        /// </summary>
        private void UpdateBorderStyle(Telerik.WinForms.Documents.Model.BorderStyle borderStyle)
        {
            if (this.tableBorders != null && notSuspendStyleDefinitionChanged)
            {
                this.tableBorders = this.tableBorders.SetTop(new Border(this.tableBorders.Top.Thickness, borderStyle, this.tableBorders.Top.Color));
                this.tableBorders = this.tableBorders.SetBottom(new Border(this.tableBorders.Bottom.Thickness, borderStyle, this.tableBorders.Bottom.Color));
                this.tableBorders = this.tableBorders.SetLeft(new Border(this.tableBorders.Left.Thickness, borderStyle, this.tableBorders.Left.Color));
                this.tableBorders = this.tableBorders.SetRight(new Border(this.tableBorders.Right.Thickness, borderStyle, this.tableBorders.Right.Color));
                this.tableBorders = this.tableBorders.SetInsideHorizontal(new Border(this.tableBorders.InsideHorizontal.Thickness, borderStyle, this.tableBorders.InsideHorizontal.Color));
                this.tableBorders = this.tableBorders.SetInsideVertical(new Border(this.tableBorders.InsideVertical.Thickness, borderStyle, this.tableBorders.InsideVertical.Color));
            }
        }

        /// <summary>
        /// Same pattern for color: every side takes the new color and keeps its own thickness and
        /// style.
        /// </summary>
        private void UpdateBorderColor(Color color)
        {
            if (this.tableBorders != null && notSuspendStyleDefinitionChanged)
            {
                this.tableBorders = this.tableBorders.SetTop(new Border(this.tableBorders.Top.Thickness, this.tableBorders.Top.Style, color));
                this.tableBorders = this.tableBorders.SetBottom(new Border(this.tableBorders.Bottom.Thickness, this.tableBorders.Bottom.Style, color));
                this.tableBorders = this.tableBorders.SetLeft(new Border(this.tableBorders.Left.Thickness, this.tableBorders.Left.Style, color));
                this.tableBorders = this.tableBorders.SetRight(new Border(this.tableBorders.Right.Thickness, this.tableBorders.Right.Style, color));
                this.tableBorders = this.tableBorders.SetInsideHorizontal(new Border(this.tableBorders.InsideHorizontal.Thickness, this.tableBorders.InsideHorizontal.Style, color));
                this.tableBorders = this.tableBorders.SetInsideVertical(new Border(this.tableBorders.InsideVertical.Thickness, this.tableBorders.InsideVertical.Style, color));
            }
        }

        /// <summary>
        /// The button shows only the image of the item's selected alignment.
        /// </summary>
        private void UpdateCellAlignment(CellContentAlignmentMenuItem item)
        {
            this.radDropDownButtonCellAlignment.Image = item.SelectedButton.Image;
        }

        /// <summary>
        /// Commits the working copy. Each single-side entry in the checked list is applied first: a
        /// checked side takes the selected line style, and an unchecked side takes the default
        /// style. The four composite entries are skipped because only single sides map to a border.
        /// The result then goes to ActiveStyleDefinition, and listeners are notified.
        /// </summary>
        private void UpdateTableBorders()
        {
            if (!notSuspendStyleDefinitionChanged)
            {
                return;
            }

            if (this.ActiveStyleDefinition != null && this.ActiveStyleDefinition.TableProperties != null)
            {
                BindingList<BorderTypePredefinedSettings> source = this.radCheckedDropDownListBorderTypes.DataSource as BindingList<BorderTypePredefinedSettings>;
                if (source != null)
                {
                    foreach (var item in source)
                    {
                        if (item.BorderType == BorderTypes.AllBorders || item.BorderType == BorderTypes.NoBorders || item.BorderType == BorderTypes.OutsideBorders || item.BorderType == BorderTypes.InsideBorders)
                        {
                            continue;
                        }
                        // useBorderNone is the inverse of the check. Unchecking Left sets the left
                        // side to the default style while keeping its thickness and color.
                        this.UpdateBorderType(item.BorderType, !item.IsChecked);
                    }
                }

                // A conditional style receives cell borders built from the four outer sides, so
                // the two inside borders of the working copy are dropped. The whole table receives
                // the working copy object itself.
                if (StyleDefinition != activeStyleDefinition)
                {
                    var tableCellBorders = new TableCellBorders(tableBorders.Left, tableBorders.Top, tableBorders.Right, tableBorders.Bottom);
                    ActiveStyleDefinition.TableCellProperties.Borders = tableCellBorders;
                }
                else
                {
                    ActiveStyleDefinition.TableProperties.Borders = this.tableBorders;
                }
                this.OnStyleDefinitionChanged();
            }
        }

        /// <summary>
        /// Creates a new sample element for the selected style, 2 pixels narrower than the
        /// drop-down (111 for the designer width of 113) and as thick as the entry's border. It
        /// centers the element vertically with integer division: for the 22-pixel drop-down and an
        /// element 4 pixels high, y is (22 - 4) / 2 = 9. It only replaces the field; the style
        /// handler adds it to the drop-down.
        /// </summary>
        private void UpdateSelectedBorderImage()
        {
            if (this.radDropDownListBorderStyles.SelectedItem == null)
            {
                return;
            }

            HorizontalBorderGridItem selectedItem = this.radDropDownListBorderStyles.SelectedItem.DataBoundItem as HorizontalBorderGridItem;
            this.uiElement = BorderItemConverter.GetBorderElement(selectedItem);
            this.uiElement.UpdateSize(this.radDropDownListBorderStyles.Width - 2, selectedItem.Border.Thickness);
            this.uiElement.Location = new System.Drawing.Point(0, (this.radDropDownListBorderStyles.Height - this.uiElement.Size.Height) / 2);
        }

        /// <summary>
        /// Chooses the style for one side and hands it to the matching SetTable method. The style
        /// is the mode's default style when useBorderNone is true, otherwise the style of the
        /// selected entry. Returns early when there is no selection, or when the selected entry is
        /// null and the side should be drawn. Composite border types fall to the default case and
        /// change nothing.
        /// </summary>
        private void UpdateBorderType(BorderTypes borderType, bool useBorderNone)
        {
            if (this.radDropDownListBorderStyles.SelectedItem == null)
            {
                return;
            }

            var borderStyle = (HorizontalBorderGridItem)this.radDropDownListBorderStyles.SelectedItem.DataBoundItem;
            if (borderStyle == null && !useBorderNone)
            {
                return;
            }

            Telerik.WinForms.Documents.Model.BorderStyle b;

            if (StyleDefinition != ActiveStyleDefinition)
            {
                b = TableCellBorders.DefaultBorder.Style;
            }
            else
            {
                b = TableBorders.DefaultBorder.Style;
            }

            if (!useBorderNone)
            {
                b = borderStyle.Border.Style;
            }

            switch (borderType)
            {
                case BorderTypes.TopBorder:
                    this.SetTableTopBorder(b);
                    break;

                case BorderTypes.BottomBorder:
                    this.SetTableBottomBorder(b);
                    break;

                case BorderTypes.LeftBorder:
                    this.SetTableLeftBorder(b);
                    break;

                case BorderTypes.RightBorder:
                    this.SetTableRightBorder(b);
                    break;

                case BorderTypes.InnerHorizontalBorder:
                    this.SetTableInnerHorizontalBorder(b);
                    break;

                case BorderTypes.InnerVerticalBorder:
                    this.SetTableInnerVerticalBorder(b);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Applies a style to the top side, keeping its color and its thickness. A thickness of 0
        /// becomes 1, so a side switched on from zero width is drawn; a thickness of 2 stays 2.
        /// </summary>
        private void SetTableTopBorder(Telerik.WinForms.Documents.Model.BorderStyle borderStyle)
        {
            float thickness = this.tableBorders.Top.Thickness != 0 ? this.tableBorders.Top.Thickness : 1f;
            this.tableBorders = this.tableBorders.SetTop(new Border(thickness, borderStyle, tableBorders.Top.Color));
        }

        /// <summary>
        /// The bottom, left, right and two inside setters follow the same rule, each for its own
        /// side.
        /// </summary>
        private void SetTableBottomBorder(Telerik.WinForms.Documents.Model.BorderStyle borderStyle)
        {
            var thickness = this.tableBorders.Bottom.Thickness != 0 ? this.tableBorders.Bottom.Thickness : 1f;
            this.tableBorders = this.tableBorders.SetBottom(new Border(thickness, borderStyle, tableBorders.Bottom.Color));
        }

        private void SetTableLeftBorder(Telerik.WinForms.Documents.Model.BorderStyle borderStyle)
        {
            float thickness = this.tableBorders.Left.Thickness != 0 ? this.tableBorders.Left.Thickness : 1f;
            this.tableBorders = this.tableBorders.SetLeft(new Border(thickness, borderStyle, tableBorders.Left.Color));
        }

        private void SetTableRightBorder(Telerik.WinForms.Documents.Model.BorderStyle borderStyle)
        {
            float thickness = this.tableBorders.Right.Thickness != 0 ? this.tableBorders.Right.Thickness : 1f;
            this.tableBorders = this.tableBorders.SetRight(new Border(thickness, borderStyle, tableBorders.Right.Color));
        }

        private void SetTableInnerHorizontalBorder(Telerik.WinForms.Documents.Model.BorderStyle borderStyle)
        {
            float thickness = this.tableBorders.InsideHorizontal.Thickness != 0 ? this.tableBorders.InsideHorizontal.Thickness : 1f;
            this.tableBorders = this.tableBorders.SetInsideHorizontal(new Border(thickness, borderStyle, tableBorders.InsideHorizontal.Color));
        }

        private void SetTableInnerVerticalBorder(Telerik.WinForms.Documents.Model.BorderStyle borderStyle)
        {
            float thickness = this.tableBorders.InsideVertical.Thickness != 0 ? this.tableBorders.InsideVertical.Thickness : 1f;
            this.tableBorders = this.tableBorders.SetInsideVertical(new Border(thickness, borderStyle, tableBorders.InsideVertical.Color));
        }

        #region UI location events

        /// <summary>
        /// Each border style item uses BorderVisualItem, which draws a line sample instead of text.
        /// </summary>
        private void radDropDownListBorderStyles_CreatingVisualListItem(object sender, CreatingVisualListItemEventArgs args)
        {
            args.VisualItem = new BorderVisualItem();
        }

        /// <summary>
        /// Border type entries are drawn as toggle buttons.
        /// </summary>
        private void radCheckedDropDownListBorderTypes_CreatingVisualListItem(object sender, CreatingVisualListItemEventArgs args)
        {
            args.VisualItem = new ToggleButtonCheckedListVisualItem();
        }

        /// <summary>
        /// Detaches this handler while the borders are rebuilt and the popup is hidden, so check
        /// changes raised meanwhile do not re-enter it, then attaches it again. The popup closes
        /// after every check change, so one change is made per opening.
        /// </summary>
        private void radCheckedDropDownListBorderTypes_ItemCheckedChanged(object sender, RadCheckedListDataItemEventArgs e)
        {
            this.radCheckedDropDownListBorderTypes.ItemCheckedChanged -= this.radCheckedDropDownListBorderTypes_ItemCheckedChanged;
            this.UpdateTableBorders();
            this.radCheckedDropDownListBorderTypes.Popup.Hide();
            this.radCheckedDropDownListBorderTypes.ItemCheckedChanged += this.radCheckedDropDownListBorderTypes_ItemCheckedChanged;
        }

        /// <summary>
        /// Writes the chosen color straight into the active definition's cell background and
        /// notifies listeners. Unlike border edits, this goes through no working copy.
        /// </summary>
        private void radColorBoxCellBackColor_ValueChanged(object sender, EventArgs e)
        {
            if (this.notSuspendStyleDefinitionChanged && this.ActiveStyleDefinition != null && this.ActiveStyleDefinition.TableCellProperties != null)
            {
                this.ActiveStyleDefinition.TableCellProperties.Background = this.radColorBoxCellBackColor.Value;
                this.OnStyleDefinitionChanged();
            }
        }

        /// <summary>
        /// The button image is updated even while suspended, so loading a definition shows its
        /// alignment. The definition itself changes only when changes are enabled. Horizontal
        /// alignment goes to paragraph properties, and vertical alignment goes to cell properties.
        /// </summary>
        private void item_AlignmentChanged(object sender, EventArgs e)
        {
            CellContentAlignmentMenuItem item = sender as CellContentAlignmentMenuItem;
            this.UpdateCellAlignment(item);
            if (this.notSuspendStyleDefinitionChanged && this.ActiveStyleDefinition != null && this.ActiveStyleDefinition.TableProperties != null && this.ActiveStyleDefinition.ParagraphProperties != null)
            {
                this.ActiveStyleDefinition.ParagraphProperties.TextAlignment = item.HorizontalAlignment;
                this.ActiveStyleDefinition.TableCellProperties.VerticalAlignment = item.VerticalAlignment;
                this.OnStyleDefinitionChanged();
            }
        }

        /// <summary>
        /// Recolors all six sides of the working copy, then commits.
        /// </summary>
        private void radColorBoxBorderColor_ValueChanged(object sender, EventArgs e)
        {
            if (notSuspendStyleDefinitionChanged)
            {
                this.UpdateBorderColor(this.radColorBoxBorderColor.Value);
                this.UpdateTableBorders();
            }
        }

        /// <summary>
        /// The closed drop-down draws no text, so the sample element is rebuilt and swapped into
        /// its editable area on every selection, even while suspended. With changes enabled, the
        /// thickness drop-down is first moved to the new style's default thickness; its own handler
        /// applies that thickness and commits. Then the style is applied to all sides and committed
        /// again.
        /// </summary>
        private void radDropDownListBorderStyles_SelectedIndexChanged(object sender, PositionChangedEventArgs e)
        {
            if (this.radDropDownListBorderStyles.SelectedItem == null)
            {
                return;
            }

            UpdateSelectedBorderImage();

            if (this.radDropDownListBorderStyles.DropDownListElement.EditableElement.Children.Count > 0)
            {
                this.radDropDownListBorderStyles.DropDownListElement.EditableElement.Children.Clear();
            }

            this.radDropDownListBorderStyles.DropDownListElement.EditableElement.Children.Add(this.uiElement);

            if (!notSuspendStyleDefinitionChanged)
            {
                return;
            }

            HorizontalBorderGridItem selectedItem = (HorizontalBorderGridItem)this.radDropDownListBorderStyles.SelectedItem.DataBoundItem;
            if (selectedItem == null)
            {
                return;
            }

            // Items holding no data are skipped. If no item equals the default thickness, the
            // thickness selection stays as it was.
            foreach (var item in this.radDropDownListBorderThickness.Items)
            {
                if (item.DataBoundItem == null)
                {
                    continue;
                }
                float thickness = (float)item.DataBoundItem;
                if (thickness == this.styleWidthSettings[selectedItem.Border.Style].Default)
                {
                    this.radDropDownListBorderThickness.SelectedItem = item;
                    break;
                }
            }

            this.UpdateBorderStyle(selectedItem.Border.Style);
            this.UpdateTableBorders();
        }

        /// <summary>
        /// Applies the picked thickness to all six sides and commits. DataBoundItem holds a boxed
        /// float from the thickness list, so the cast unboxes it.
        /// </summary>
        private void radDropDownListBorderThickness_SelectedIndexChanged(object sender, PositionChangedEventArgs e)
        {
            if (!notSuspendStyleDefinitionChanged)
            {
                return;
            }

            if (this.radDropDownListBorderThickness.SelectedItem == null)
            {
                return;
            }

            if (this.radDropDownListBorderThickness.SelectedItem.DataBoundItem != null)
            {
                this.UpdateBorderThickness((float)this.radDropDownListBorderThickness.SelectedItem.DataBoundItem);
                this.UpdateTableBorders();
            }
        }

        /// <summary>
        /// Switches the part being edited. An unmapped option edits StyleDefinition itself. A
        /// mapped type already in the collection edits that stored style. Otherwise a fresh table
        /// StyleDefinition is created but not yet stored; AddConditionalStyleIfMissing adds it on
        /// the first edit. Any exception is swallowed.
        /// </summary>
        private void radDropDownListConditioanlStyles_SelectedIndexChanged(object sender, PositionChangedEventArgs e)
        {
            if (!notSuspendStyleDefinitionChanged)
            {
                return;
            }

            try
            {
                var dropDownSource = (Tuple<ConditionalTableStyleDialogOptions, string>)this.radDropDownListConditioanlStyles.SelectedItem.DataBoundItem;
                ConditionalTableStyleTypes ctsType;
                if (!ConditionalTableStyleDialogOptionsMapping.ConvertOptionToType(dropDownSource.Item1, out ctsType))
                {
                    ActiveStyleDefinition = StyleDefinition;
                    this.SetCurrentlySelectedItems(ActiveStyleDefinition, true);
                }
                else if (this.StyleDefinition.ConditionalTableStylesCollection.ContainsKey(ctsType))
                {
                    this.ActiveStyleDefinition = this.StyleDefinition.ConditionalTableStylesCollection[ctsType];
                    this.SetCurrentlySelectedItems(ActiveStyleDefinition, true);
                }
                else
                {
                    // For a new style, the span editor first shows StyleDefinition's character
                    // formatting and is then redirected to write into the new style.
                    // SetCurrentlySelectedItems is told not to reset it. If the new style has no
                    // cell borders, the defaults branch is taken and the background falls back to
                    // StyleDefinition's.
                    this.ActiveStyleDefinition = new StyleDefinition(StyleType.Table);
                    this.spanProperties1.SetCurrentStyleDefinition(this.StyleDefinition);
                    this.spanProperties1.StyleDefinition = this.ActiveStyleDefinition;
                    this.SetCurrentlySelectedItems(ActiveStyleDefinition, false);
                }
            }
            catch { }
        }


        #endregion UI location events

        /// <summary>
        /// Disposes the designer components container when disposing, then the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: creates and places the child controls, and attaches the handlers of the
        /// conditional, style and thickness drop-downs and of the two color boxes. It turns off
        /// text drawing in the style drop-down so only the sample element shows, and hides the
        /// checked list's auto-complete box element.
        /// </summary>
        private void InitializeComponent()
        {
            this.radDropDownListConditioanlStyles = new Telerik.WinControls.UI.RadDropDownList();
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radSeparator1 = new Telerik.WinControls.UI.RadSeparator();
            this.radDropDownListBorderStyles = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListBorderThickness = new Telerik.WinControls.UI.RadDropDownList();
            this.radColorBoxBorderColor = new Telerik.WinControls.UI.RadColorBox();
            this.radColorBoxCellBackColor = new Telerik.WinControls.UI.RadColorBox();
            this.radCheckedDropDownListBorderTypes = new Telerik.WinControls.UI.RadCheckedDropDownList();
            this.radDropDownButtonCellAlignment = new Telerik.WinControls.UI.RadDropDownButton();
            this.spanProperties1 = new SpanProperties();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListConditioanlStyles)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListBorderStyles)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListBorderThickness)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radColorBoxBorderColor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radColorBoxCellBackColor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckedDropDownListBorderTypes)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownButtonCellAlignment)).BeginInit();
            this.SuspendLayout();
            // 
            // radDropDownListConditioanlStyles
            // 
            this.radDropDownListConditioanlStyles.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.radDropDownListConditioanlStyles.AutoSize = false;
            this.radDropDownListConditioanlStyles.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListConditioanlStyles.Location = new System.Drawing.Point(169, 4);
            this.radDropDownListConditioanlStyles.Name = "radDropDownListConditioanlStyles";
            this.radDropDownListConditioanlStyles.Size = new System.Drawing.Size(364, 20);
            this.radDropDownListConditioanlStyles.TabIndex = 4;
            this.radDropDownListConditioanlStyles.Text = "radDropDownList1";
            this.radDropDownListConditioanlStyles.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListConditioanlStyles_SelectedIndexChanged);
            // 
            // radLabel1
            // 
            this.radLabel1.Location = new System.Drawing.Point(1, 4);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(107, 18);
            this.radLabel1.TabIndex = 3;
            this.radLabel1.Text = "Apply formatting to:";
            // 
            // radSeparator1
            // 
            this.radSeparator1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.radSeparator1.Location = new System.Drawing.Point(3, 53);
            this.radSeparator1.Name = "radSeparator1";
            this.radSeparator1.Size = new System.Drawing.Size(531, 4);
            this.radSeparator1.TabIndex = 6;
            this.radSeparator1.Text = "radSeparator1";
            // 
            // radDropDownListBorderStyles
            // 
            this.radDropDownListBorderStyles.AutoSize = false;
            this.radDropDownListBorderStyles.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListBorderStyles.Location = new System.Drawing.Point(3, 60);
            this.radDropDownListBorderStyles.Name = "radDropDownListBorderStyles";
            this.radDropDownListBorderStyles.Size = new System.Drawing.Size(113, 22);
            this.radDropDownListBorderStyles.TabIndex = 7;
            this.radDropDownListBorderStyles.Text = "radDropDownList1";
            this.radDropDownListBorderStyles.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListBorderStyles_SelectedIndexChanged);
            ((Telerik.WinControls.UI.RadDropDownListElement)(this.radDropDownListBorderStyles.GetChildAt(0))).DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            ((Telerik.WinControls.UI.RadDropDownListEditableAreaElement)(this.radDropDownListBorderStyles.GetChildAt(0).GetChildAt(2).GetChildAt(0))).DrawText = false;
            // 
            // radDropDownListBorderThickness
            // 
            this.radDropDownListBorderThickness.AutoSize = false;
            this.radDropDownListBorderThickness.Location = new System.Drawing.Point(122, 60);
            this.radDropDownListBorderThickness.Name = "radDropDownListBorderThickness";
            this.radDropDownListBorderThickness.Size = new System.Drawing.Size(56, 22);
            this.radDropDownListBorderThickness.TabIndex = 7;
            this.radDropDownListBorderThickness.Text = "radDropDownList1";
            this.radDropDownListBorderThickness.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListBorderThickness_SelectedIndexChanged);
            // 
            // radColorBoxBorderColor
            // 
            this.radColorBoxBorderColor.AutoSize = false;
            this.radColorBoxBorderColor.Location = new System.Drawing.Point(185, 60);
            this.radColorBoxBorderColor.Name = "radColorBoxBorderColor";
            this.radColorBoxBorderColor.Size = new System.Drawing.Size(100, 22);
            this.radColorBoxBorderColor.TabIndex = 8;
            this.radColorBoxBorderColor.Text = "radColorBox1";
            this.radColorBoxBorderColor.ValueChanged += new System.EventHandler(this.radColorBoxBorderColor_ValueChanged);
            // 
            // radColorBoxCellBackColor
            // 
            this.radColorBoxCellBackColor.AutoSize = false;
            this.radColorBoxCellBackColor.Location = new System.Drawing.Point(348, 60);
            this.radColorBoxCellBackColor.Name = "radColorBoxCellBackColor";
            this.radColorBoxCellBackColor.Size = new System.Drawing.Size(100, 22);
            this.radColorBoxCellBackColor.TabIndex = 8;
            this.radColorBoxCellBackColor.Text = "radColorBox1";
            this.radColorBoxCellBackColor.ValueChanged += new System.EventHandler(this.radColorBoxCellBackColor_ValueChanged);
            // 
            // radCheckedDropDownListBorderTypes
            // 
            this.radCheckedDropDownListBorderTypes.AutoSize = false;
            this.radCheckedDropDownListBorderTypes.CheckedMember = null;
            this.radCheckedDropDownListBorderTypes.DropDownMinSize = new System.Drawing.Size(100, 0);
            this.radCheckedDropDownListBorderTypes.Location = new System.Drawing.Point(291, 60);
            this.radCheckedDropDownListBorderTypes.Name = "radCheckedDropDownListBorderTypes";
            this.radCheckedDropDownListBorderTypes.Size = new System.Drawing.Size(51, 22);
            this.radCheckedDropDownListBorderTypes.TabIndex = 9;
            ((Telerik.WinControls.UI.RadCheckedDropDownListElement)(this.radCheckedDropDownListBorderTypes.GetChildAt(0))).DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            ((Telerik.WinControls.UI.CheckedDropDownAutoCompleteBoxElement)(this.radCheckedDropDownListBorderTypes.GetChildAt(0).GetChildAt(2).GetChildAt(0).GetChildAt(0))).Visibility = Telerik.WinControls.ElementVisibility.Hidden;
            // 
            // radDropDownButtonCellAlignment
            // 
            this.radDropDownButtonCellAlignment.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radDropDownButtonCellAlignment.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radDropDownButtonCellAlignment.Location = new System.Drawing.Point(454, 60);
            this.radDropDownButtonCellAlignment.Name = "radDropDownButtonCellAlignment";
            this.radDropDownButtonCellAlignment.Size = new System.Drawing.Size(39, 22);
            this.radDropDownButtonCellAlignment.TabIndex = 10;
            this.radDropDownButtonCellAlignment.Text = "radDropDownButton1";
            // 
            // spanProperties1
            // 
            this.spanProperties1.Location = new System.Drawing.Point(1, 26);
            this.spanProperties1.Name = "spanProperties1";
            this.spanProperties1.Size = new System.Drawing.Size(399, 27);
            this.spanProperties1.StyleDefinition = null;
            this.spanProperties1.TabIndex = 5;
            // 
            // TableProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.radDropDownButtonCellAlignment);
            this.Controls.Add(this.radCheckedDropDownListBorderTypes);
            this.Controls.Add(this.radColorBoxCellBackColor);
            this.Controls.Add(this.radColorBoxBorderColor);
            this.Controls.Add(this.radDropDownListBorderThickness);
            this.Controls.Add(this.radDropDownListBorderStyles);
            this.Controls.Add(this.radSeparator1);
            this.Controls.Add(this.spanProperties1);
            this.Controls.Add(this.radDropDownListConditioanlStyles);
            this.Controls.Add(this.radLabel1);
            this.Name = "TableProperties";
            this.Size = new System.Drawing.Size(536, 86);
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListConditioanlStyles)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListBorderStyles)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListBorderThickness)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radColorBoxBorderColor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radColorBoxCellBackColor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckedDropDownListBorderTypes)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownButtonCellAlignment)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// List visual item that shows a border style as a line sample. It reports
        /// RadListVisualItem as its theme type, so it is styled like ordinary list items. Its text
        /// is cleared on every property sync, so only the sample is visible.
        /// </summary>
        private class BorderVisualItem : RadListVisualItem
        {
            private HorizontalTableBorderUIElement uiElement;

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
                this.Text = "";
            }

            /// <summary>
            /// Creates the sample for the bound entry and centers it in the owner's item height.
            /// With the 34-pixel height set in FillBorderStyles and an element 2 pixels high, y is
            /// (34 - 2) / 2 = 16.
            /// </summary>
            public override void Attach(RadListDataItem data, object context)
            {
                base.Attach(data, context);
                HorizontalBorderGridItem borderItem = data.DataBoundItem as HorizontalBorderGridItem;
                this.uiElement = BorderItemConverter.GetBorderElement(borderItem);
                this.uiElement.Location = new System.Drawing.Point(0, (data.Owner.ItemHeight - this.uiElement.Size.Height) / 2);
                this.Children.Add(this.uiElement);
            }

            /// <summary>
            /// Removes the sample that Attach added, so attaching this item to another entry later
            /// does not leave two samples.
            /// </summary>
            public override void Detach()
            {
                base.Detach();
                if (this.uiElement != null)
                {
                    this.Children.Remove(this.uiElement);
                }
            }
        }
    }
}
