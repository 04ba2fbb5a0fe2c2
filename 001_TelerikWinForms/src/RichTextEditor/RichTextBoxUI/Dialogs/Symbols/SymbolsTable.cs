/*
 * Shows a fixed-size grid of one-character list view items and reports hover and click on them as
 * symbol events. PopulateWith stores the font and the character array, rebuilds the items and
 * scrolls back to the top. The category and all-characters overloads only decide which of the
 * font's supported characters are passed in. Each cell's visual item draws its character in the
 * table's current font at a small size and switches to a larger size while the mouse is over it.
 * Because those visual items read the owner's currentFontFamily, the font must be stored before
 * the items are created.
 */
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.Symbols
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Text;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Forms;
    using Telerik.WinControls;
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinControls.UI;
    using Telerik.WinForms.Documents.Layout;
    using FontFamily = Telerik.WinControls.RichTextEditor.UI.FontFamily;

    [System.ComponentModel.ToolboxItem(false)]
    public class SymbolsTable : RadListView
    {
        /// <summary>
        /// Width and height of each square cell in pixels; also used below to size the control.
        /// </summary>
        private const int CELL_SIZE = 30;

        /// <summary>
        /// Number of columns visible without scrolling.
        /// </summary>
        private const int TABLE_WIDTH = 16;

        /// <summary>
        /// Number of rows visible without scrolling.
        /// </summary>
        private const int TABLE_HEIGHT = 7;

        private const int CELL_FONT_SIZE = 15;

        /// <summary>
        /// Point size used while the mouse is over a cell, larger than the normal cell size.
        /// </summary>
        private const int CELL_FONT_SIZE_HOVER = 25;

        /// <summary>
        /// Read by every SymbolIconVisualItem when it builds its fonts; PopulateWith assigns it
        /// before it adds items.
        /// </summary>
        private FontFamily currentFontFamily;
        private char[] currentSymbols;

        /// <summary>
        /// Visual item for one cell, holding a normal and a hovered font built from the owner's
        /// current family and a style that family supports.
        /// </summary>
        class SymbolIconVisualItem : IconListViewVisualItem
        {
            private Font hoveredFont;
            private Font normalFont;
            private SymbolsTable owner;

            public SymbolIconVisualItem(SymbolsTable owner)
            {
                this.owner = owner;
                this.UpdateFonts();
                this.Font = normalFont;
                this.TextRenderingHint = TextRenderingHint.AntiAliasGridFit;
                this.TextAlignment = ContentAlignment.MiddleCenter;
                this.DrawFill = false;
            }

            private void UpdateFonts()
            {
                System.Drawing.FontStyle fs = FontManager.GetFontSupportedStyle(owner.currentFontFamily);
                this.hoveredFont = new Font((System.Drawing.FontFamily)owner.currentFontFamily, CELL_FONT_SIZE_HOVER, fs);
                this.normalFont = new Font((System.Drawing.FontFamily)owner.currentFontFamily, CELL_FONT_SIZE, fs);
            }

            /// <summary>
            /// Hover size is applied from the mouse events and again from ContainsMouse changes, so
            /// the font follows the pointer either way.
            /// </summary>
            protected override void OnMouseEnter(EventArgs e)
            {
                base.OnMouseEnter(e);

                this.Font = this.hoveredFont;
            }

            protected override void OnMouseLeave(EventArgs e)
            {
                base.OnMouseLeave(e);

                this.Font = this.normalFont;
            }

            protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
            {
                base.OnPropertyChanged(e);

                if (e.Property == RadElement.ContainsMouseProperty)
                {
                    this.Font = this.ContainsMouse ? this.hoveredFont : this.normalFont;
                }
            }

            protected override void DisposeManagedResources()
            {
                base.DisposeManagedResources();
                // Both fonts are owned by this item and are released with it.
                this.hoveredFont.Dispose();
                this.normalFont.Dispose();
            }

            protected override void SynchronizeProperties()
            {
                base.SynchronizeProperties();

                // If the owner has switched fonts since this item's fonts were built, a
                // family-name mismatch triggers a rebuild for the new family.
                if (this.owner.currentFontFamily.Source != this.normalFont.FontFamily.Name)
                {
                    this.UpdateFonts();
                }

                // Reapplies the font for the current hover state and re-centres the glyph after
                // the base synchronization.
                this.Font = this.ContainsMouse ? this.hoveredFont : this.normalFont;
                this.TextAlignment = ContentAlignment.MiddleCenter;
            }

            protected override void OnUnloaded(ComponentThemableElementTree oldTree)
            {
                base.OnUnloaded(oldTree);

                // On unload the cell returns to the normal font, unless it has already been
                // disposed and its fonts released.
                if (!this.IsDisposed)
                {
                    this.Font = this.normalFont;
                }
            }
        }

        public SymbolsTable()
            : base()
        {
            this.ViewType = ListViewType.IconsView;
            this.ItemSize = new System.Drawing.Size(CELL_SIZE, CELL_SIZE);
            this.AllowEdit = false;
            this.AllowRemove= false;
            // Width is 30 * 16 = 480 plus the scroll bar width plus 3, so a 17-pixel scroll bar
            // gives 500; height is 30 * 7 = 210, which matches the size the picker sets.
            this.Size= this.MaximumSize = this.MinimumSize = new System.Drawing.Size(CELL_SIZE * TABLE_WIDTH + SystemInformation.VerticalScrollBarWidth + 3, CELL_SIZE * TABLE_HEIGHT);
            this.ItemMouseEnter += this.cell_MouseEnter;
            this.ItemMouseLeave += this.cell_MouseLeave;
            this.ItemMouseUp += this.cell_MouseLeftButtonUp;
            this.VisualItemCreating += SymbolsTable_VisualItemCreating;
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
        }

        void SymbolsTable_VisualItemCreating(object sender, ListViewVisualItemCreatingEventArgs e)
        {
            // Every cell the list view creates uses the symbol-specific visual item.
            e.VisualItem = new SymbolIconVisualItem(this);
        }

        public event EventHandler<SymbolEventArgs> SymbolMouseEnter;

        protected virtual void OnSymbolMouseEnter(SymbolEventArgs e)
        {
            var handler = this.SymbolMouseEnter;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        public event EventHandler<SymbolEventArgs> SymbolMouseLeave;

        protected virtual void OnSymbolMouseLeave(SymbolEventArgs e)
        {
            var handler = this.SymbolMouseLeave;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        public event EventHandler<SymbolEventArgs> SymbolSelected;

        protected virtual void OnSymbolSelected(SymbolEventArgs e)
        {
            var handler = this.SymbolSelected;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        IEnumerable<char> EnumerateSymbols(FontFamily font, UnicodeCategory cat)
        {
            // Lazy filter over the font's supported characters; callers materialize it with
            // ToArray.
            return FontManager.GetSupportedCharacters(font).Where(c => char.GetUnicodeCategory(c) == cat);
        }

        public ListViewDataItem GetCellText(ListViewItemEventArgs args)
        {
            return args.Item;
        }

        private void cell_MouseLeftButtonUp(object sender, ListViewItemMouseEventArgs e)
        {
            ListViewDataItem td = this.GetCellText(e);
            // Items are built from single characters, but an empty text would leave no character
            // to report, so it is skipped.
            if (td.Text.Length == 0)
            {
                return;
            }

            this.OnSymbolSelected(new SymbolEventArgs(td.Text[0]));
        }

        private void cell_MouseEnter(object sender, ListViewItemEventArgs e)
        {
            ListViewDataItem td = this.GetCellText(e);
            if (td.Text.Length == 0)
            {
                return;
            }

            this.OnSymbolMouseEnter(new SymbolEventArgs(td.Text[0]));
        }

        private void cell_MouseLeave(object sender, ListViewItemEventArgs e)
        {
            ListViewDataItem td = this.GetCellText(e);
            if (td.Text.Length == 0)
            {
                return;
            }

            this.OnSymbolMouseLeave(new SymbolEventArgs(td.Text[0]));
        }

        private void PopulateView()
        {
            // The clear and all the adds are applied inside one BeginUpdate/EndUpdate pair.
            this.BeginUpdate();
            this.Items.Clear();

            foreach (char c in this.currentSymbols)
            {
                // Each item's text is exactly one character, which the mouse handlers read back as
                // Text[0].
                this.Items.Add(new ListViewDataItem(c.ToString()));
            }

            this.EndUpdate();
        }

        public void PopulateWith(FontFamily font, char[] symbols)
        {
            // The font is stored before PopulateView so the visual items created for the new items
            // pick it up.
            this.currentFontFamily = font;
            this.currentSymbols = symbols;

            this.PopulateView();
            (this.ListViewElement.ViewElement as IconListViewElement).VScrollBar.Value = 0;
        }

        public void PopulateWith(FontFamily font, UnicodeCategory cat)
        {
            // For example, a MathSymbol filter keeps only the font's supported characters whose
            // category is MathSymbol.
            this.PopulateWith(font, this.EnumerateSymbols(font, cat).ToArray());
        }

        public void PopulateWithAll(FontFamily font)
        {
            // Unfiltered: every character FontManager reports for the font, in the order it
            // reports them.
            this.PopulateWith(font, FontManager.GetSupportedCharacters(font).ToArray());
        }
    }
}
