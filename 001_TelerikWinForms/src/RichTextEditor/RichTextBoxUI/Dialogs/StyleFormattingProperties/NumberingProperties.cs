/*
 * A WinForms user control that edits the numbering of a multi-level list style, one level at a
 * time. SetCurrentListStyle loads a ListStyle, adds any symbol bullets that style uses to the
 * bullet-type drop-down, and shows the bullet of level 0, all with change notifications muted.
 * Choosing a level, a bullet type, a symbol or an indent step writes straight into the selected
 * ListLevelStyle and then raises StyleDefinitionChanged. The two toggle buttons and the
 * bullet-type drop-down keep each other in step through a shared flag. The button handlers read
 * listStyle with no null check, so SetCurrentListStyle must run before the user can reach them.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Telerik.WinControls.RichTextEditor;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.UI;
using Telerik.WinControls.UI.Properties;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    [ToolboxItem(false)]
    public class NumberingProperties : UserControl
    {
        private StyleDefinition styleDefinition;
        private ListStyle listStyle;
        /// <summary>
        /// While false, OnStyleDefinitionChanged and OnListLevelChanged raise nothing, and the
        /// bullet-type handler writes nothing into the list style. It starts false, so nothing is
        /// raised or written before the first SetCurrentListStyle call.
        /// </summary>
        bool notSuspendStyleDefinitionChanged;
        /// <summary>
        /// Display texts for the nine levels. The selected index in the level drop-down is used
        /// directly as the index into listStyle.Levels.
        /// </summary>
        private string[] numberingLevelsArray;
        /// <summary>
        /// Items bound to the bullet-type drop-down. Indexes 0 to 4 are the numbered formats and
        /// index 5 onward are symbol bullets. The toggle and bullet-type handlers depend on this
        /// order.
        /// </summary>
        private ObservableCollection<PseudoBulletVisualPair> numberingPseudoBulletsList;
        /// <summary>
        /// Called to show the symbol picker. It receives InsertSymbol as the callback that gets the
        /// chosen character, plus the current level's font and the owner editor.
        /// </summary>
        private Action<Action<char, FontFamily>, FontFamily, RadRichTextBox> showInsertSymbolDialogAction;
        private RadRichTextBox owner;
        /// <summary>
        /// Set while the bullet-type handler updates the toggles, so the toggle handlers do not
        /// reset the drop-down selection to their default item.
        /// </summary>
        bool isRadioButtonChangedByBulletTypeComboBox;

        private IContainer components;
        private RadLabel radLabel1;
        private RadDropDownList radDropDownListListLevels;
        private SpanProperties spanProperties1;
        private RadButton radButtonAdvanced;
        private RadSeparator radSeparator1;
        private RadToggleButton radToggleButtonNumberedBullet;
        private RadToggleButton radToggleButtonSymbolBullet;
        private RadSeparator radSeparator2;
        private RadDropDownList radDropDownListBulletType;
        private RadButton radButtonPickSymbol;
        private RadSeparator radSeparator3;
        private RadButton radButtonOutdent;
        private RadButton radButtonIndent;

        public NumberingProperties()
        {
            // The event handlers are wired inside InitializeComponent. Every selection change
            // below therefore already runs them, but with notifications muted and no list style
            // stored.
            this.InitializeComponent();
            this.spanProperties1.StyleDefinitionChanged += this.SpanPropertiesStyleDefinitionChanged;
            this.numberingLevelsArray = this.GetNumberingLevels();
            this.numberingPseudoBulletsList = this.GetBullets();
            this.radDropDownListListLevels.DataSource = this.numberingLevelsArray;
            this.radDropDownListBulletType.DisplayMember = "BulletPresentation";
            this.radDropDownListBulletType.ValueMember = "FormatType";
            this.radDropDownListBulletType.DataSource = this.numberingPseudoBulletsList;
            this.radDropDownListListLevels.SelectedIndex = 0;
            // Checking this toggle runs its handler, which sets the bullet-type index to 0. The
            // next line sets the same index explicitly.
            this.radToggleButtonNumberedBullet.IsChecked = true;
            this.radDropDownListBulletType.SelectedIndex = 0;
            this.LocalizeStrings();
        }

        private void LocalizeStrings()
        {
            this.radLabel1.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_ApplyFormattingTo");
            this.radButtonAdvanced.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_Advanced");
        }

        /// <summary>
        /// Raised only while notifications are not muted.
        /// </summary>
        public EventHandler StyleDefinitionChanged;

        public EventHandler<ListLevelChangedEventArgs> ListLevelChanged;

        public StyleDefinition StyleDefinition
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

        public void SetCurrentListStyle(ListStyle listStyle, Action<Action<char, FontFamily>, FontFamily, RadRichTextBox> showInsertSymbolDialogAction, RadRichTextBox owner)
        {
            // Muting here keeps the level reset and the bullet selection below from writing into
            // the style or raising events. Only the last line of this method turns notifications
            // back on.
            this.notSuspendStyleDefinitionChanged = false;
            this.radDropDownListListLevels.SelectedIndex = 0;
            this.listStyle = listStyle;
            this.showInsertSymbolDialogAction = showInsertSymbolDialogAction;
            this.owner = owner;
            this.spanProperties1.SetCurrentListStyle(listStyle, this.radDropDownListListLevels.SelectedIndex);
            // AddMissingBulletToPseudoBulletsList adds only Bullet-format pairs. Numbered levels
            // add nothing; each custom symbol used by a level becomes a drop-down item once.
            foreach (ListLevelStyle level in this.listStyle.Levels)
            {
                PseudoBulletVisualPair pseudoBulletVisualPair = new PseudoBulletVisualPair(level.NumberingFormat, level.LevelText);
                this.AddMissingBulletToPseudoBulletsList(pseudoBulletVisualPair);
            }
            this.ChangeSelectedBulletType(this.listStyle, this.radDropDownListListLevels.SelectedIndex);
            this.notSuspendStyleDefinitionChanged = true;
        }

        private string[] GetNumberingLevels()
        {
            return new string[] { "1st level", "2nd level", "3rd level", "4th level", "5th level", "6th level", "7th level", "8th level", "9th level" };
        }

        private ObservableCollection<PseudoBulletVisualPair> GetBullets()
        {
            ObservableCollection<PseudoBulletVisualPair> bullets = new ObservableCollection<PseudoBulletVisualPair>();
            bullets.Add(this.CreatePseudoBulletItem(ListNumberingFormat.Decimal));
            bullets.Add(this.CreatePseudoBulletItem(ListNumberingFormat.LowerLetter));
            bullets.Add(this.CreatePseudoBulletItem(ListNumberingFormat.UpperLetter));
            bullets.Add(this.CreatePseudoBulletItem(ListNumberingFormat.LowerRoman));
            bullets.Add(this.CreatePseudoBulletItem(ListNumberingFormat.UpperRoman));
            bullets.Add(new PseudoBulletVisualPair(ListNumberingFormat.Bullet, "•"));
            return bullets;
        }

        /// <summary>
        /// Builds the sample text from the formatter's strings for 1, 2 and 3, each followed by a
        /// comma, and then "...". This gives text of the shape a,b,c,... for the given format.
        /// </summary>
        private PseudoBulletVisualPair CreatePseudoBulletItem(ListNumberingFormat listNumberingFormat)
        {
            int[] numbers = new int[] { 1, 2, 3 };
            StringBuilder text = new StringBuilder();
            foreach (int item in numbers)
            {
                text.Append(ListItemStringFormatter.GetBulletString(listNumberingFormat, item));
                text.Append(",");
            }
            text.Append("...");
            PseudoBulletVisualPair pseudoBulletVisualPair = new PseudoBulletVisualPair(listNumberingFormat, text.ToString());
            return pseudoBulletVisualPair;
        }

        /// <summary>
        /// Returns the drop-down index, which is also the index used into listStyle.Levels.
        /// </summary>
        internal int GetSelectedListLevel()
        {
            return this.radDropDownListListLevels.SelectedIndex;
        }

        private void SpanPropertiesStyleDefinitionChanged(object sender, EventArgs e)
        {
            this.OnStyleDefinitionChanged();
        }

        /// <summary>
        /// Returns the existing item with the same format and text if there is one. Otherwise it
        /// adds and returns the pair only when its format is Bullet. For a numbered format with
        /// unmatched text the result is null.
        /// </summary>
        private PseudoBulletVisualPair AddMissingBulletToPseudoBulletsList(PseudoBulletVisualPair pseudoBulletVisualPair)
        {
            PseudoBulletVisualPair result = this.numberingPseudoBulletsList.Where(i => i.FormatType == pseudoBulletVisualPair.FormatType && i.BulletPresentation == pseudoBulletVisualPair.BulletPresentation).FirstOrDefault();
            if (result == null && pseudoBulletVisualPair.FormatType == ListNumberingFormat.Bullet)
            {
                this.numberingPseudoBulletsList.Add(pseudoBulletVisualPair);
                result = pseudoBulletVisualPair;
            }
            return result;
        }

        /// <summary>
        /// Looks for a stored item matching both format and text, then selects the drop-down item
        /// whose DataBoundItem is that same object. If nothing matches, the selection is left
        /// unchanged.
        /// </summary>
        private void SelectBulletTypeInComboBox(PseudoBulletVisualPair pseudoBulletVisualPair)
        {
            PseudoBulletVisualPair bulletVisualPair = this.numberingPseudoBulletsList.Where(i => i.FormatType == pseudoBulletVisualPair.FormatType && i.BulletPresentation == pseudoBulletVisualPair.BulletPresentation).FirstOrDefault();
            if (bulletVisualPair != null)
            {
                foreach (RadListDataItem item in this.radDropDownListBulletType.Items)
                {
                    if (item.DataBoundItem == bulletVisualPair)
                    {
                        this.radDropDownListBulletType.SelectedItem = item;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Callback from the symbol picker. It reuses or adds a bullet item for the symbol, stores
        /// the font on the current level, and selects the item. That selection runs the bullet-type
        /// handler, which sets NumberingFormat to Bullet and LevelText to the symbol, raises
        /// StyleDefinitionChanged and checks the symbol toggle.
        /// </summary>
        private void InsertSymbol(char symbol, FontFamily fontFamily)
        {
            PseudoBulletVisualPair newPseudoBullet = new PseudoBulletVisualPair(ListNumberingFormat.Bullet, symbol.ToString());
            PseudoBulletVisualPair pseudoBulletsListPseudoBullet = this.AddMissingBulletToPseudoBulletsList(newPseudoBullet);
            // The handler is detached around Rebind so that refreshing the items after the
            // addition does not write a style change for whatever item the rebind selects.
            this.radDropDownListBulletType.SelectedIndexChanged -= new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListBulletType_SelectedIndexChanged);
            this.radDropDownListBulletType.Rebind();
            this.radDropDownListBulletType.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListBulletType_SelectedIndexChanged);
            this.listStyle.Levels[this.radDropDownListListLevels.SelectedIndex].FontFamily = fontFamily;
            foreach (RadListDataItem item in this.radDropDownListBulletType.Items)
            {
                if (item.DataBoundItem == pseudoBulletsListPseudoBullet)
                {
                    this.radDropDownListBulletType.SelectedItem = item;
                    break;
                }
            }
        }

        /// <summary>
        /// Selects the drop-down item that represents the given level's current format.
        /// </summary>
        private void ChangeSelectedBulletType(ListStyle listStyle, int selectedListLevel)
        {
            PseudoBulletVisualPair pseudoBulletVisualPair = new PseudoBulletVisualPair();
            pseudoBulletVisualPair.FormatType = listStyle.Levels[selectedListLevel].NumberingFormat;
            pseudoBulletVisualPair.BulletPresentation = listStyle.Levels[selectedListLevel].LevelText;
            PseudoBulletVisualPair pseudoBullet = null;
            // Bullet levels are matched on format and text, so each symbol maps to its own item.
            // Numbered levels are matched on format alone, because their LevelText holds a pattern
            // such as "{0})" and not the sample text shown in the list.
            if (pseudoBulletVisualPair.FormatType == ListNumberingFormat.Bullet)
                pseudoBullet = this.numberingPseudoBulletsList.Where(i => i.FormatType == pseudoBulletVisualPair.FormatType && i.BulletPresentation == pseudoBulletVisualPair.BulletPresentation).FirstOrDefault();
            else
                pseudoBullet = this.numberingPseudoBulletsList.Where(i => i.FormatType == pseudoBulletVisualPair.FormatType).FirstOrDefault();
            if (pseudoBullet != null)
            {
                foreach (RadListDataItem item in this.radDropDownListBulletType.Items)
                {
                    if (item.DataBoundItem == pseudoBullet)
                    {
                        this.radDropDownListBulletType.SelectedItem = item;
                        break;
                    }
                }
            }
        }

        private void OnStyleDefinitionChanged()
        {
            // Central guard for StyleDefinitionChanged: it is raised only when notifications are
            // on and a handler is attached.
            if (this.notSuspendStyleDefinitionChanged && this.StyleDefinitionChanged != null)
            {
                this.StyleDefinitionChanged(this, EventArgs.Empty);
            }
        }

        private void OnListLevelChanged(int listLevel)
        {
            if (this.notSuspendStyleDefinitionChanged && this.ListLevelChanged != null)
            {
                this.ListLevelChanged(this, new ListLevelChangedEventArgs(listLevel));
            }
        }

        /// <summary>
        /// When the level changes, the span properties reload for that level and ListLevelChanged
        /// is raised. The matching bullet is then selected with notifications muted, so merely
        /// showing a level does not write its LevelText back. Without the mute, a numbered level's
        /// LevelText would be rewritten to the "{n})" form.
        /// </summary>
        private void radDropDownListListLevels_SelectedIndexChanged(object sender, Telerik.WinControls.UI.Data.PositionChangedEventArgs e)
        {
            if (this.listStyle != null)
            {
                this.spanProperties1.SetCurrentListStyle(this.listStyle, this.radDropDownListListLevels.SelectedIndex);
                this.OnListLevelChanged(this.radDropDownListListLevels.SelectedIndex);
                // Saves the current mute state so that running inside SetCurrentListStyle, where
                // notifications are already muted, does not switch them on early.
                bool notSuspended = this.notSuspendStyleDefinitionChanged;
                this.notSuspendStyleDefinitionChanged = false;
                this.ChangeSelectedBulletType(this.listStyle, this.radDropDownListListLevels.SelectedIndex);
                this.notSuspendStyleDefinitionChanged = notSuspended;
            }
        }

        private void radToggleButtonNumberedBullet_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            // Only the switch to On acts; switching Off is ignored.
            if (args.ToggleState != Telerik.WinControls.Enumerations.ToggleState.On)
            {
                return;
            }
            // When the user clicks this toggle, the first numbered format (index 0) is chosen.
            // When the drop-down itself checked the toggle, the selection is kept.
            if (!this.isRadioButtonChangedByBulletTypeComboBox) 
                this.radDropDownListBulletType.SelectedIndex = 0;
            this.isRadioButtonChangedByBulletTypeComboBox = false;
        }

        private void radToggleButtonSymbolBullet_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (args.ToggleState != Telerik.WinControls.Enumerations.ToggleState.On)
            {
                return;
            }
            // Index 5 is the "•" item added last in GetBullets, the first symbol bullet.
            if (!this.isRadioButtonChangedByBulletTypeComboBox) 
                this.radDropDownListBulletType.SelectedIndex = 5;
            this.isRadioButtonChangedByBulletTypeComboBox = false;
        }

        private void radDropDownListBulletType_SelectedIndexChanged(object sender, Telerik.WinControls.UI.Data.PositionChangedEventArgs e)
        {
            // Writes to the style only when notifications are on and an item is selected. The
            // toggle sync further down runs in every case.
            if (this.notSuspendStyleDefinitionChanged && this.radDropDownListBulletType.SelectedItem != null)
            {
                PseudoBulletVisualPair pseudoBullet = this.radDropDownListBulletType.SelectedItem.DataBoundItem as PseudoBulletVisualPair;
                if (pseudoBullet != null)
                {
                    this.listStyle.Levels[this.radDropDownListListLevels.SelectedIndex].NumberingFormat = pseudoBullet.FormatType;
                    if (pseudoBullet.FormatType == ListNumberingFormat.Bullet)
                    {
                        this.listStyle.Levels[this.radDropDownListListLevels.SelectedIndex].LevelText = pseudoBullet.BulletPresentation;
                    }
                    else
                    {
                        int listLevel = this.radDropDownListListLevels.SelectedIndex;
                        // The level index becomes the placeholder. For example, with level 2
                        // selected, LevelText becomes "{2})".
                        this.listStyle.Levels[listLevel].LevelText = "{" + listLevel + "})";
                    }
                    this.OnStyleDefinitionChanged();
                }
            }
            // Raising the flag first stops the toggle handlers from choosing index 0 or 5 over the
            // item the user just picked.
            this.isRadioButtonChangedByBulletTypeComboBox = true;
            // Index -1, meaning no selection, checks neither toggle.
            if (this.radDropDownListBulletType.SelectedIndex >= 0 && this.radDropDownListBulletType.SelectedIndex < 5)
            {
                this.radToggleButtonNumberedBullet.IsChecked = true;
            }
            else if (this.radDropDownListBulletType.SelectedIndex >= 5)
            {
                this.radToggleButtonSymbolBullet.IsChecked = true;
            }
            this.isRadioButtonChangedByBulletTypeComboBox = false;
        }

        private void radButtonOutdent_Click(object sender, EventArgs e)
        {
            ListLevelStyle textListLevel = this.listStyle.Levels[this.radDropDownListListLevels.SelectedIndex];
            // Each click moves the selected level's indent 24 units left; the next click on Indent
            // moves it 24 units right. No bounds are checked here.
            textListLevel.Indent = textListLevel.Indent - 24;
            this.OnStyleDefinitionChanged();
        }

        private void radButtonIndent_Click(object sender, EventArgs e)
        {
            ListLevelStyle textListLevel = this.listStyle.Levels[this.radDropDownListListLevels.SelectedIndex];
            textListLevel.Indent = textListLevel.Indent + 24;
            this.OnStyleDefinitionChanged();
        }

        private void radButtonPickSymbol_Click(object sender, EventArgs e)
        {
            FontFamily fontFamily = this.listStyle.Levels[this.radDropDownListListLevels.SelectedIndex].FontFamily;
            // Opens the picker with the current level's font. The chosen symbol comes back through
            // InsertSymbol.
            this.showInsertSymbolDialogAction(this.InsertSymbol, fontFamily, this.owner);
        }

        private void radButtonAdvanced_Click(object sender, EventArgs e)
        {
            ModifyMultiLevelListDialog dialog = new ModifyMultiLevelListDialog();
            // The advanced dialog edits the same listStyle object and calls
            // OnStyleDefinitionChanged, so its changes pass through the same mute check.
            dialog.Show(this.listStyle, this.OnStyleDefinitionChanged);
        }

        protected override void Dispose(bool disposing)
        {
            // components is disposed only when it was created and disposal is explicit.
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout code that creates the child controls, positions them, and wires the
        /// SelectedIndexChanged, ToggleStateChanged and Click handlers used above.
        /// </summary>
        private void InitializeComponent()
        {
            this.radLabel1 = new RadLabel();
            this.radDropDownListListLevels = new RadDropDownList();
            this.spanProperties1 = new SpanProperties();
            this.radButtonAdvanced = new RadButton();
            this.radSeparator1 = new RadSeparator();
            this.radSeparator2 = new RadSeparator();
            this.radDropDownListBulletType = new RadDropDownList();
            this.radSeparator3 = new RadSeparator();
            this.radButtonIndent = new RadButton();
            this.radButtonOutdent = new RadButton();
            this.radButtonPickSymbol = new RadButton();
            this.radToggleButtonSymbolBullet = new RadToggleButton();
            this.radToggleButtonNumberedBullet = new RadToggleButton();
            ((ISupportInitialize)(this.radLabel1)).BeginInit();
            ((ISupportInitialize)(this.radDropDownListListLevels)).BeginInit();
            ((ISupportInitialize)(this.radButtonAdvanced)).BeginInit();
            ((ISupportInitialize)(this.radSeparator1)).BeginInit();
            ((ISupportInitialize)(this.radSeparator2)).BeginInit();
            ((ISupportInitialize)(this.radDropDownListBulletType)).BeginInit();
            ((ISupportInitialize)(this.radSeparator3)).BeginInit();
            ((ISupportInitialize)(this.radButtonIndent)).BeginInit();
            ((ISupportInitialize)(this.radButtonOutdent)).BeginInit();
            ((ISupportInitialize)(this.radButtonPickSymbol)).BeginInit();
            ((ISupportInitialize)(this.radToggleButtonSymbolBullet)).BeginInit();
            ((ISupportInitialize)(this.radToggleButtonNumberedBullet)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Location = new System.Drawing.Point(2, 4);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(107, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Apply formatting to:";
            // 
            // radDropDownListListLevels
            // 
            this.radDropDownListListLevels.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.radDropDownListListLevels.AutoSize = false;
            this.radDropDownListListLevels.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListListLevels.Location = new System.Drawing.Point(168, 4);
            this.radDropDownListListLevels.Name = "radDropDownListListLevels";
            this.radDropDownListListLevels.Size = new System.Drawing.Size(361, 20);
            this.radDropDownListListLevels.TabIndex = 1;
            this.radDropDownListListLevels.Text = "radDropDownList1";
            this.radDropDownListListLevels.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListListLevels_SelectedIndexChanged);
            // 
            // spanProperties1
            // 
            this.spanProperties1.Location = new System.Drawing.Point(1, 26);
            this.spanProperties1.Name = "spanProperties1";
            this.spanProperties1.Size = new System.Drawing.Size(399, 27);
            this.spanProperties1.StyleDefinition = null;
            this.spanProperties1.TabIndex = 2;
            // 
            // radButtonAdvanced
            // 
            this.radButtonAdvanced.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.radButtonAdvanced.Location = new System.Drawing.Point(406, 29);
            this.radButtonAdvanced.Name = "radButtonAdvanced";
            this.radButtonAdvanced.Size = new System.Drawing.Size(124, 22);
            this.radButtonAdvanced.TabIndex = 3;
            this.radButtonAdvanced.Text = "Advanced";
            this.radButtonAdvanced.Click += new EventHandler(this.radButtonAdvanced_Click);
            // 
            // radSeparator1
            // 
            this.radSeparator1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.radSeparator1.Location = new System.Drawing.Point(4, 54);
            this.radSeparator1.Name = "radSeparator1";
            this.radSeparator1.Size = new System.Drawing.Size(528, 4);
            this.radSeparator1.TabIndex = 4;
            this.radSeparator1.Text = "radSeparator1";
            // 
            // radSeparator2
            // 
            this.radSeparator2.Location = new System.Drawing.Point(94, 62);
            this.radSeparator2.Name = "radSeparator2";
            this.radSeparator2.Orientation = Orientation.Vertical;
            this.radSeparator2.ShowShadow = false;
            this.radSeparator2.Size = new System.Drawing.Size(5, 22);
            this.radSeparator2.TabIndex = 6;
            this.radSeparator2.Text = "radSeparator2";
            // 
            // radDropDownListBulletType
            // 
            this.radDropDownListBulletType.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListBulletType.Location = new System.Drawing.Point(103, 63);
            this.radDropDownListBulletType.Name = "radDropDownListBulletType";
            this.radDropDownListBulletType.Size = new System.Drawing.Size(125, 20);
            this.radDropDownListBulletType.TabIndex = 7;
            this.radDropDownListBulletType.Text = "radDropDownList2";
            this.radDropDownListBulletType.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListBulletType_SelectedIndexChanged);
            // 
            // radSeparator3
            // 
            this.radSeparator3.Location = new System.Drawing.Point(278, 62);
            this.radSeparator3.Name = "radSeparator3";
            this.radSeparator3.Orientation = Orientation.Vertical;
            this.radSeparator3.ShowShadow = false;
            this.radSeparator3.Size = new System.Drawing.Size(5, 22);
            this.radSeparator3.TabIndex = 6;
            this.radSeparator3.Text = "radSeparator2";
            // 
            // radButtonIndent
            // 
            this.radButtonIndent.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonIndent.Image = Telerik.WinControls.UI.Properties.Resources.indent16;
            this.radButtonIndent.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonIndent.Location = new System.Drawing.Point(333, 62);
            this.radButtonIndent.Name = "radButtonIndent";
            this.radButtonIndent.Size = new System.Drawing.Size(40, 22);
            this.radButtonIndent.TabIndex = 8;
            this.radButtonIndent.Text = "Increase indent";
            this.radButtonIndent.Click += new EventHandler(this.radButtonIndent_Click);
            // 
            // radButtonOutdent
            // 
            this.radButtonOutdent.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonOutdent.Image = Telerik.WinControls.UI.Properties.Resources.outdent16;
            this.radButtonOutdent.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonOutdent.Location = new System.Drawing.Point(287, 62);
            this.radButtonOutdent.Name = "radButtonOutdent";
            this.radButtonOutdent.Size = new System.Drawing.Size(40, 22);
            this.radButtonOutdent.TabIndex = 8;
            this.radButtonOutdent.Text = "Decrease indent";
            this.radButtonOutdent.Click += new EventHandler(this.radButtonOutdent_Click);
            // 
            // radButtonPickSymbol
            // 
            this.radButtonPickSymbol.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonPickSymbol.Image = Telerik.WinControls.UI.Properties.Resources.symbol16;
            this.radButtonPickSymbol.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonPickSymbol.Location = new System.Drawing.Point(234, 62);
            this.radButtonPickSymbol.Name = "radButtonPickSymbol";
            this.radButtonPickSymbol.Size = new System.Drawing.Size(40, 22);
            this.radButtonPickSymbol.TabIndex = 8;
            this.radButtonPickSymbol.Text = "Pick symbol";
            this.radButtonPickSymbol.Click += new EventHandler(this.radButtonPickSymbol_Click);
            // 
            // radToggleButtonSymbolBullet
            // 
            this.radToggleButtonSymbolBullet.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonSymbolBullet.Image = Telerik.WinControls.UI.Properties.Resources.list_bullets16;
            this.radToggleButtonSymbolBullet.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonSymbolBullet.Location = new System.Drawing.Point(50, 62);
            this.radToggleButtonSymbolBullet.Name = "radToggleButtonSymbolBullet";
            this.radToggleButtonSymbolBullet.Size = new System.Drawing.Size(40, 22);
            this.radToggleButtonSymbolBullet.TabIndex = 5;
            this.radToggleButtonSymbolBullet.Text = "Symbol bullet";
            this.radToggleButtonSymbolBullet.ToggleStateChanged += new StateChangedEventHandler(this.radToggleButtonSymbolBullet_ToggleStateChanged);
            // 
            // radToggleButtonNumberedBullet
            // 
            this.radToggleButtonNumberedBullet.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonNumberedBullet.Image = Telerik.WinControls.UI.Properties.Resources.list_numbered16;
            this.radToggleButtonNumberedBullet.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonNumberedBullet.Location = new System.Drawing.Point(3, 62);
            this.radToggleButtonNumberedBullet.Name = "radToggleButtonNumberedBullet";
            this.radToggleButtonNumberedBullet.Size = new System.Drawing.Size(40, 22);
            this.radToggleButtonNumberedBullet.TabIndex = 5;
            this.radToggleButtonNumberedBullet.Text = "Numbered bullet";
            this.radToggleButtonNumberedBullet.ToggleStateChanged += new StateChangedEventHandler(this.radToggleButtonNumberedBullet_ToggleStateChanged);
            // 
            // NumberingProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.radButtonIndent);
            this.Controls.Add(this.radButtonOutdent);
            this.Controls.Add(this.radButtonPickSymbol);
            this.Controls.Add(this.radDropDownListBulletType);
            this.Controls.Add(this.radSeparator3);
            this.Controls.Add(this.radSeparator2);
            this.Controls.Add(this.radToggleButtonSymbolBullet);
            this.Controls.Add(this.radToggleButtonNumberedBullet);
            this.Controls.Add(this.radSeparator1);
            this.Controls.Add(this.radButtonAdvanced);
            this.Controls.Add(this.spanProperties1);
            this.Controls.Add(this.radDropDownListListLevels);
            this.Controls.Add(this.radLabel1);
            this.Name = "NumberingProperties";
            this.Size = new System.Drawing.Size(534, 88);
            ((ISupportInitialize)(this.radLabel1)).EndInit();
            ((ISupportInitialize)(this.radDropDownListListLevels)).EndInit();
            ((ISupportInitialize)(this.radButtonAdvanced)).EndInit();
            ((ISupportInitialize)(this.radSeparator1)).EndInit();
            ((ISupportInitialize)(this.radSeparator2)).EndInit();
            ((ISupportInitialize)(this.radDropDownListBulletType)).EndInit();
            ((ISupportInitialize)(this.radSeparator3)).EndInit();
            ((ISupportInitialize)(this.radButtonIndent)).EndInit();
            ((ISupportInitialize)(this.radButtonOutdent)).EndInit();
            ((ISupportInitialize)(this.radButtonPickSymbol)).EndInit();
            ((ISupportInitialize)(this.radToggleButtonSymbolBullet)).EndInit();
            ((ISupportInitialize)(this.radToggleButtonNumberedBullet)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
