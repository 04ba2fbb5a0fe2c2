/*
 * Lets the user browse the characters that a registered font supports and pick one of them. A font
 * drop-down bound to FontManager's registered fonts drives a category drop-down. That list holds
 * only the Unicode categories the chosen font has, with an all-symbols entry first, and the two
 * choices decide what the SymbolsTable shows. Hovering a cell fills a large preview label and a
 * code-point description, and leaving the cell clears them. Clicking a cell re-raises the table's
 * selection as this control's SymbolSelected event. Changing the font rebuilds the filter and
 * tries to keep the category that was chosen before.
 */
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.Symbols
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Text;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Forms;
    using Telerik.WinControls;
    using Telerik.WinControls.Primitives;
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinControls.UI;
    using Telerik.WinControls.UI.Data;
    using Telerik.WinForms.Documents.Layout;
    using FontFamily = Telerik.WinControls.RichTextEditor.UI.FontFamily;

    [ToolboxItem(false)]
    public class SymbolsPicker : UserControl
    {
        /// <summary>
        /// Localized display name for each UnicodeCategory value, used as category list captions
        /// and in hover descriptions.
        /// </summary>
        private Dictionary<UnicodeCategory, string> unicodeCategoryNames;

        public event EventHandler<SymbolEventArgs> SymbolSelected;

        public SymbolsPicker()
        {
            this.InitializeComponent();
            // Renders the preview glyph with anti-aliased grid-fit text, the same hint the table
            // cells use.
            this.textSymbolPreview.LabelElement.FindDescendant<TextPrimitive>().TextRenderingHint = TextRenderingHint.AntiAliasGridFit;
            // The name map must be complete before PopulateFilter and GetDescription run, since
            // both index it directly and a missing key would throw.
            this.unicodeCategoryNames = new Dictionary<UnicodeCategory, string>();
            foreach (UnicodeCategory cat in Enum.GetValues(typeof(UnicodeCategory)))
            {
                // Every enum member gets an entry, keyed by its enum name, so later lookups for
                // any category find a string.
                this.unicodeCategoryNames.Add(cat, LocalizationManager.GetString("Documents_InsertSymbolDialog_UnicodeCategory_" + cat.ToString()));
            }

            this.radLabel1.Text = LocalizationManager.GetString("Documents_InsertSymbolDialog_Font");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_InsertSymbolDialog_Filter");
            // Fonts are bound first because PopulateFilter reads the selected font and returns
            // early when none is selected.
            this.PopulateFonts();
            this.PopulateFilter();
        }

        public FontFamily SelectedFontFamily
        {
            get
            {
                return (FontFamily)this.radDropDownListFont.SelectedValue;
            }

            set
            {
                // Compares by reference, so passing the instance already selected does nothing and
                // skips rebuilding the filter.
                if (this.radDropDownListFont.SelectedValue != (object)value)
                {
                    this.radDropDownListFont.SelectedValue = value;
                    // A value that is not in the bound font list leaves nothing selected, so the
                    // first font is used instead.
                    if (this.radDropDownListFont.SelectedValue == null)
                    {
                        this.radDropDownListFont.SelectedIndex = 0;
                    }
                    this.PopulateFilter();
                }
            }
        }

        private UnicodeCategory[] GetCategoriesForFont(FontFamily fontFamily)
        {
            // Flags indexed by the category's integer value; 32 slots cover all UnicodeCategory
            // members, which run from 0 to 29.
            var doesCatExist = new bool[32];
            foreach (char c in FontManager.GetSupportedCharacters(fontFamily))
            {
                doesCatExist[(int)char.GetUnicodeCategory(c)] = true;
            }

            List<UnicodeCategory> lst = new List<UnicodeCategory>();

            // Walking the flags in index order yields each category at most once, in enum order,
            // whatever the order of the font's characters.
            for (int i = 0; i < doesCatExist.Length; i++)
            {
                if (doesCatExist[i])
                {
                    lst.Add((UnicodeCategory)i);
                }
            }

            return lst.ToArray();
        }

        private void PopulateFonts()
        {
            this.radDropDownListFont.DisplayMember = "DisplayName";
            this.radDropDownListFont.DataSource = FontManager.GetRegisteredFonts();
            this.radDropDownListFont.SelectedIndex = 0;
        }

        private void PopulateFilter()
        {
            if (this.radDropDownListFont.SelectedValue == null)
            {
                return;
            }

            // Pairs each category the font has with its localized name, keeping the nullable
            // category as the value.
            var cats = from c in this.GetCategoriesForFont((FontFamily)this.radDropDownListFont.SelectedValue)
                       select new Tuple<string, UnicodeCategory?>(this.unicodeCategoryNames[c], c);

            // Sorted by display name so the list reads alphabetically in the current language.
            var lst = new List<Tuple<string, UnicodeCategory?>>(cats.OrderBy(t => t.Item1));
            // The entry with a null value means no filter; UpdateSymbolTable treats null as "show
            // every supported character".
            lst.Insert(0, new Tuple<string, UnicodeCategory?>(LocalizationManager.GetString("Documents_InsertSymbolDialog_UnicodeCategory_AllSymbols"), null));

            this.radDropDownListCategory.DisplayMember = "Item1";
            this.radDropDownListCategory.ValueMember = "Item2";
            this.radDropDownListCategory.DataSource = lst;
            this.radDropDownListCategory.SelectedIndex = 0;
        }

        private void UpdateSymbolTable()
        {
            // Both lists can be empty or unselected while they are being rebound, so the table is
            // left as it is until both have a selection.
            if (this.radDropDownListFont.SelectedItem == null || this.radDropDownListCategory.SelectedItem == null)
            {
                return;
            }

            FontFamily font = (FontFamily)this.radDropDownListFont.SelectedValue;
            UnicodeCategory? cat = (UnicodeCategory?)this.radDropDownListCategory.SelectedValue;
            if (cat != null)
            {
                this.symbolTable.PopulateWith(font, cat.Value);
            }
            else
            {
                this.symbolTable.PopulateWithAll(font);
            }
        }

        private void radDropDownListFont_SelectionChanged(object sender, PositionChangedEventArgs e)
        {
            if (this.radDropDownListFont.SelectedValue == null)
            {
                return;
            }

            // The category is read before PopulateFilter replaces the list and resets its
            // selection to index 0.
            UnicodeCategory? cat = (UnicodeCategory?)this.radDropDownListCategory.SelectedValue;

            this.PopulateFilter();

            // Tries to restore the old category; if the new font has no characters in it, nothing
            // matches, the index becomes -1 and the all-symbols entry is chosen.
            this.radDropDownListCategory.SelectedValue = cat;
            if (this.radDropDownListCategory.SelectedIndex == -1)
            {
                this.radDropDownListCategory.SelectedIndex = 0;
            }

            this.UpdateSymbolTable();
            // Keeps the preview size but switches to the new font family and to a style that font
            // supports.
            this.textSymbolPreview.Font = new Font(((FontFamily)this.radDropDownListFont.SelectedValue).Source, this.textSymbolPreview.Font.Size, FontManager.GetFontSupportedStyle((FontFamily)this.radDropDownListFont.SelectedValue));
        }

        private void radDropDownListCategory_SelectionChanged(object sender, PositionChangedEventArgs e)
        {
            this.UpdateSymbolTable();
        }

        private string GetDescription(char c)
        {
            // Formats the code point as at least four upper-case hex digits, so 'A' (65) gives
            // "U+0041: " followed by the localized name of UppercaseLetter.
            return string.Format("U+{0:X4}: {1}", (int)c, unicodeCategoryNames[char.GetUnicodeCategory(c)]);
        }

        private void characterTable_CharMouseEnter(object sender, SymbolEventArgs e)
        {
            this.textSymbolPreview.Text = e.Symbol.ToString();
            this.textDescription.Text = this.GetDescription(e.Symbol);
        }

        private void characterTable_CharMouseLeave(object sender, SymbolEventArgs e)
        {
            this.textSymbolPreview.Text = string.Empty;
            this.textDescription.Text = string.Empty;
        }

        private void characterTable_CharSelected(object sender, SymbolEventArgs e)
        {
            // Raises a fresh event with this picker as sender, so subscribers never see the inner
            // table.
            this.OnSymbolSelected(new SymbolEventArgs(e.Symbol));
        }

        protected virtual void OnSymbolSelected(SymbolEventArgs e)
        {
            // Copies the delegate to a local first, so a handler removed between the null check
            // and the call cannot cause a null invocation.
            var handler = this.SymbolSelected;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the child controls and wires the table's symbol events and both drop-downs'
        /// SelectedIndexChanged to the handlers above; it runs before the constructor touches any
        /// of these fields.
        /// </summary>
        private void InitializeComponent()
        {
            this.symbolTable = new SymbolsTable();
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.radDropDownListFont = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListCategory = new Telerik.WinControls.UI.RadDropDownList();
            this.textSymbolPreview = new Telerik.WinControls.UI.RadLabel();
            this.textDescription = new Telerik.WinControls.UI.RadLabel();
            ((System.ComponentModel.ISupportInitialize)(this.symbolTable)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFont)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListCategory)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textSymbolPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.textDescription)).BeginInit();
            this.SuspendLayout();
            // symbolTable
            this.symbolTable.FullRowSelect = false;
            this.symbolTable.ItemSize = new System.Drawing.Size(30, 30);
            this.symbolTable.Location = new System.Drawing.Point(14, 12);
            this.symbolTable.MaximumSize = new System.Drawing.Size(500, 210);
            this.symbolTable.MinimumSize = new System.Drawing.Size(500, 210);
            this.symbolTable.Name = "symbolTable";
            this.symbolTable.RootElement.MaxSize = new System.Drawing.Size(500, 210);
            this.symbolTable.RootElement.MinSize = new System.Drawing.Size(500, 210);
            this.symbolTable.Size = new System.Drawing.Size(500, 210);
            this.symbolTable.TabIndex = 0;
            this.symbolTable.Text = "symbolsTable1";
            this.symbolTable.ViewType = Telerik.WinControls.UI.ListViewType.IconsView;
            this.symbolTable.SymbolMouseEnter += new System.EventHandler<SymbolEventArgs>(this.characterTable_CharMouseEnter);
            this.symbolTable.SymbolMouseLeave += new System.EventHandler<SymbolEventArgs>(this.characterTable_CharMouseLeave);
            this.symbolTable.SymbolSelected += new System.EventHandler<SymbolEventArgs>(this.characterTable_CharSelected);
            // radLabel1
            this.radLabel1.Location = new System.Drawing.Point(14, 236);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(31, 18);
            this.radLabel1.TabIndex = 1;
            this.radLabel1.Text = "Font:";
            // radLabel2
            this.radLabel2.Location = new System.Drawing.Point(14, 271);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(33, 18);
            this.radLabel2.TabIndex = 1;
            this.radLabel2.Text = "Filter:";
            // radDropDownListFont
            this.radDropDownListFont.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListFont.Location = new System.Drawing.Point(85, 236);
            this.radDropDownListFont.Name = "radDropDownListFont";
            this.radDropDownListFont.Size = new System.Drawing.Size(150, 20);
            this.radDropDownListFont.TabIndex = 2;
            this.radDropDownListFont.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListFont_SelectionChanged);
            // radDropDownListCategory
            this.radDropDownListCategory.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListCategory.Location = new System.Drawing.Point(85, 271);
            this.radDropDownListCategory.Name = "radDropDownListCategory";
            this.radDropDownListCategory.Size = new System.Drawing.Size(150, 20);
            this.radDropDownListCategory.TabIndex = 2;
            this.radDropDownListCategory.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListCategory_SelectionChanged);
            // textSymbolPreview
            this.textSymbolPreview.AutoSize = false;
            this.textSymbolPreview.Font = new System.Drawing.Font("Segoe UI", 36F);
            this.textSymbolPreview.Location = new System.Drawing.Point(450, 229);
            this.textSymbolPreview.Name = "textSymbolPreview";
            this.textSymbolPreview.Size = new System.Drawing.Size(64, 64);
            this.textSymbolPreview.TabIndex = 3;
            this.textSymbolPreview.Text = "S";
            this.textSymbolPreview.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            ((BorderPrimitive)this.textSymbolPreview.GetChildAt(0).GetChildAt(1)).FitToSizeMode = RadFitToSizeMode.FitToParentContent;
            ((BorderPrimitive)this.textSymbolPreview.GetChildAt(0).GetChildAt(1)).ForeColor = System.Drawing.Color.Silver;
            ((BorderPrimitive)this.textSymbolPreview.GetChildAt(0).GetChildAt(1)).Visibility = ElementVisibility.Visible;
            // textDescription
            this.textDescription.Location = new System.Drawing.Point(238, 272);
            this.textDescription.Name = "textDescription";
            this.textDescription.Size = new System.Drawing.Size(2, 2);
            this.textDescription.TabIndex = 4;
            // SymbolsPicker
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.textDescription);
            this.Controls.Add(this.textSymbolPreview);
            this.Controls.Add(this.radDropDownListCategory);
            this.Controls.Add(this.radDropDownListFont);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.radLabel1);
            this.Controls.Add(this.symbolTable);
            this.Name = "SymbolsPicker";
            this.Size = new System.Drawing.Size(527, 308);
            ((System.ComponentModel.ISupportInitialize)(this.symbolTable)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFont)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListCategory)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textSymbolPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.textDescription)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        private IContainer components;
        private SymbolsTable symbolTable;
        private RadLabel radLabel1;
        private RadLabel radLabel2;
        private RadDropDownList radDropDownListFont;
        /// <summary>
        /// Items are Tuple&lt;string, UnicodeCategory?&gt; bound with Item1 as text and Item2 as
        /// value.
        /// </summary>
        private RadDropDownList radDropDownListCategory;
        private RadLabel textSymbolPreview;
        private RadLabel textDescription;
    }
}
