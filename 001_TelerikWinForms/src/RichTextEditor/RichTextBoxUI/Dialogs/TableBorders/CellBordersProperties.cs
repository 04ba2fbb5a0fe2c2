/*
 * Lets the user choose a border for each side of a table cell, shows the result live in a one-cell
 * preview document, and writes the four sides back through a TablePropertiesEditor. FillUI stores
 * the editor and loads the first target cell's borders. After that, the side buttons, invisible
 * hit strips on the preview and the border selector change the TopBorder, BottomBorder, LeftBorder
 * and RightBorder properties, and each change ends in UpdatePreview. The None, Box and Custom
 * toggles act as one exclusive mode, guarded by updatingToggleButtons. SaveChanges applies the
 * four sides to the target cells and needs FillUI to have run first.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinControls.UI;
using Telerik.WinControls.Primitives;
using System.Drawing;
using BorderStyle = Telerik.WinForms.Documents.Model.BorderStyle;
using Padding = System.Windows.Forms.Padding;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders
{
    /// <summary>
    /// Represents control for managing cell border properties.
    /// </summary>
    [ToolboxItem(false)]
    public partial class CellBordersProperties : UserControl
    {
        /// <summary>
        /// <see cref="TablePropertiesEditor"/> instance for managing cell border properties
        /// </summary>
        TablePropertiesEditor tablePropertiesEditor;

        /// <summary>
        /// Bool value for checking if click was from mouse
        /// </summary>
        private bool updatingToggleButtons = false;

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="CellBordersProperties"/> class.
        /// </summary>
        public CellBordersProperties()
        {
            // InitializeComponent must run first, because the border properties, preview and
            // labels below all use controls it creates. Every side starts as a Single border until
            // FillUI loads the cell's values.
            InitializeComponent(); 
            this.TopBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
            this.BottomBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
            this.LeftBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
            this.RightBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);

            InitPreview();

            // Measures the document against the largest allowed size and refreshes the editor
            // layout, so the one-cell table built by InitPreview has its size computed; the caret
            // position is then reset.
            richTextPreview.Document.Measure(RadDocument.MAX_DOCUMENT_SIZE);
            richTextPreview.RichTextBoxElement.UpdateEditorLayout();
            richTextPreview.Document.CaretPosition.Reset();

            // Runs last, replacing the designer's fixed label texts with localized strings.
            LocalizeStrings();
        }

        private void LocalizeStrings()
        {
            radLabel1.Text = LocalizationManager.GetString("Documents_TableCellBorders_Setting");
            radLabel2.Text = LocalizationManager.GetString("Documents_TableCellBorders_ApplyBordersText");
            this.radLabelNone.Text = LocalizationManager.GetString("Documents_TableCellBorders_None");
            this.radLabelBox.Text = LocalizationManager.GetString("Documents_TableCellBorders_Box");
            this.radLabelCustom.Text = LocalizationManager.GetString("Documents_TableCellBorders_Custom");
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets top cell border
        /// </summary>
        public Border TopBorder { get; set; }

        /// <summary>
        /// Gets or sets bottom cell border
        /// </summary>
        public Border BottomBorder { get; set; }

        /// <summary>
        /// Gets or sets left cell border
        /// </summary>
        public Border LeftBorder { get; set; }

        /// <summary>
        /// Gets or sets right cell border
        /// </summary>
        public Border RightBorder { get; set; }

        #endregion

        #region Methods

        #region Initialization

        private void InitPreview()
        {
            // The preview is display-only: no border, selection, editing, spell checking or scroll
            // bars. The editor element also ignores hit tests; the side strips that take clicks
            // are added to the root element instead.
            richTextPreview.RichTextBoxElement.BorderThickness = new Padding(0);
            richTextPreview.RichTextBoxElement.IsSelectionEnabled = false;
            richTextPreview.RichTextBoxElement.IsHitTestVisible = false;
            richTextPreview.RichTextBoxElement.IsReadOnly = true;
            richTextPreview.RichTextBoxElement.IsSpellCheckingEnabled = false;
            richTextPreview.RichTextBoxElement.VerticalScrollBarVisibility = Telerik.WinControls.RichTextEditor.UI.ScrollBarVisibility.Hidden;
            richTextPreview.RichTextBoxElement.HorizontalScrollBarVisibility = Telerik.WinControls.RichTextEditor.UI.ScrollBarVisibility.Hidden;
            // Keeps the default cursor over the preview.
            richTextPreview.MouseMove += new MouseEventHandler(richTextPreview_MouseMove);

            // Initial document should be a table with one cell
            Section section = new Section();
            Table table = new Table();
            // The single row is 5 pixels shorter than the preview control; with the designer
            // height of 193 pixels that is 188.
            TableRow row = new TableRow() { Height = this.richTextPreview.Height - 5 };
            TableCell cell = new TableCell();

            row.Cells.Add(cell);
            table.Rows.Add(row);
            section.Blocks.Add(table);

            // Clears the editor's starting sections so the document holds only this one-cell
            // table.
            this.richTextPreview.Document.Sections.Clear();
            this.richTextPreview.Document.Sections.Add(section);

            // Create invisible buttons
            LightVisualElement button = GetInvisibleButton("TopButton", true, true);
            button.MouseUp += btnTop_Click;
            richTextPreview.RootElement.Children.Add(button);

            button = GetInvisibleButton("BottomButton", true, false);
            button.MouseUp += btnBottom_Click;
            richTextPreview.RootElement.Children.Add(button);

            button = GetInvisibleButton("LeftButton", false, true);
            button.MouseUp += btnLeft_Click;
            this.richTextPreview.RootElement.Children.Add(button);

            button = GetInvisibleButton("RightButton", false, false);
            button.MouseUp += btnRight_Click;
            this.richTextPreview.RootElement.Children.Add(button);
        }

        void richTextPreview_MouseMove(object sender, MouseEventArgs e)
        {
            richTextPreview.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Creates invisible button
        /// </summary>
        /// <param name="text">Button text</param>
        /// <param name="horizontal">Horizontal direction = true</param>
        /// <param name="top">If direction is horizontal true for top, false for bottom, if direction is vertical true for left false for right</param>
        /// <returns>LightVisualElement - invisible button</returns>
        private static LightVisualElement GetInvisibleButton(string text, bool horizontal, bool top)
        {
            // Horizontal strips stretch across and are at least 20 pixels tall; vertical ones
            // stretch down and are at least 20 wide. For example, (horizontal false, top false)
            // gives a 20-wide strip aligned MiddleRight. ZIndex 10000 keeps the strip above the
            // document, ShouldPaint false keeps it invisible, and the text goes only into Tag.
            LightVisualElement button = new LightVisualElement
            {
                Tag = text,
                StretchHorizontally = horizontal,
                StretchVertically = !horizontal,
                MinSize = !horizontal ? new Size(20, 0) : new Size(0, 20),
                Alignment = !horizontal ?
                    top ? ContentAlignment.MiddleLeft : ContentAlignment.MiddleRight
                    :
                    top ? ContentAlignment.TopCenter : ContentAlignment.BottomCenter,
                ZIndex = 10000,
                ShouldPaint = false,
            };
            return button;
        }

        /// <summary>
        /// Must be called before SaveChanges, which uses the stored editor. Checking Box first
        /// applies the selector's border to all four sides through the toggle handler;
        /// GetValuesFromTable then overwrites them with the cell's own borders if a target cell
        /// exists.
        /// </summary>
        public void FillUI(TablePropertiesEditor tablePropertiesEditor)
        {
            this.tablePropertiesEditor = tablePropertiesEditor;

            this.btnBoxBorder.IsChecked = true;
            this.GetValuesFromTable();
        }

        /// <summary>
        /// Get and setup cell border properties from table to this window
        /// </summary>
        private void GetValuesFromTable()
        {
            // Only the first target cell is read. With no target cell nothing changes, and the
            // sides keep their previous values.
            TableCell cell = this.tablePropertiesEditor.GetTargetCells().FirstOrDefault();
            if (cell != null)
            {
                TableCellBorders borders = new TableCellBorders(cell.Borders);

                // A side whose style is None is loaded as a new Single border instead. For
                // example, a cell with only a top line keeps Top as it is and gets Single for the
                // other three sides.
                this.TopBorder = (borders.Top.Style != Telerik.WinForms.Documents.Model.BorderStyle.None) ? borders.Top : new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
                this.BottomBorder = (borders.Bottom.Style != Telerik.WinForms.Documents.Model.BorderStyle.None) ? borders.Bottom : new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
                this.LeftBorder = (borders.Left.Style != Telerik.WinForms.Documents.Model.BorderStyle.None) ? borders.Left : new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
                this.RightBorder = (borders.Right.Style != Telerik.WinForms.Documents.Model.BorderStyle.None) ? borders.Right : new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);

                // The selector takes the cell's left border, then the preview and side toggles are
                // refreshed from the four properties.
                this.borderSelector.SelectedBorder = borders.Left;
                this.UpdatePreview();
            }
        }

        public void SaveChanges()
        {
            // Argument order is left, top, right, bottom.
            var newBorders = new TableCellBorders(LeftBorder, TopBorder, RightBorder, BottomBorder);

            // Existing borders of the selected cells are cleared only when the table has no cell
            // spacing. The new borders are then set on the target cells, and ExecuteCommands runs
            // last, after both calls.
            if (!this.tablePropertiesEditor.GetCurrentTable().HasCellSpacing)
            {
                this.tablePropertiesEditor.ClearSelectedCellBorders();
            }
            this.tablePropertiesEditor.SetTargetCellsBorders(newBorders);
            this.tablePropertiesEditor.ExecuteCommands();
        }        

        private void UpdatePreview()
        {
            // The last two arguments are null, so only the four outer sides are passed for the
            // preview's single cell.
            var borders = new Telerik.WinForms.Documents.Model.TableBorders(LeftBorder, TopBorder, RightBorder, BottomBorder, null, null);
            this.richTextPreview.RichTextBoxElement.ChangeTableBorders(borders);
            this.UpdateButtons();
        }

        /// <summary>
        /// Updates the buttons that are used to toggle table borders.
        /// </summary>
        private void UpdateButtons()
        {
            // A side button is checked exactly when that side's style is not None. Its state is
            // set here from the properties after every preview update.
            this.btnTop.IsChecked = TopBorder.Style != Telerik.WinForms.Documents.Model.BorderStyle.None;
            this.btnBottom.IsChecked = BottomBorder.Style != Telerik.WinForms.Documents.Model.BorderStyle.None;
            this.btnLeft.IsChecked = LeftBorder.Style != Telerik.WinForms.Documents.Model.BorderStyle.None;
            this.btnRight.IsChecked = RightBorder.Style != Telerik.WinForms.Documents.Model.BorderStyle.None;
        }

        private Border GetSelectedBorder()
        {
            return this.borderSelector.SelectedBorder;
        }       

        private void SetBoxBorder()
        {
            // Each side gets its own new Border built from the selected one, so the four sides are
            // separate objects.
            Border border = this.borderSelector.SelectedBorder;

            this.TopBorder = new Border(border);
            this.BottomBorder = new Border(border);
            this.LeftBorder = new Border(border);
            this.RightBorder = new Border(border);

            this.UpdatePreview();
        }

        public void SetAllValuesToDefault()
        {
            // Checking Box re-applies the selector's current border to all sides before the
            // selector itself is reset.
            this.btnBoxBorder.IsChecked = true;
            this.borderSelector.SetAllValuesToDefault();
        }

        #endregion
        #endregion

        /// <summary>
        /// Clears the reference to the <see cref="TablePropertiesEditor"/>.
        /// </summary>
        internal void ClearReferences()
        {
            // After this call, FillUI must run again before SaveChanges or GetValuesFromTable,
            // because both dereference the editor.
            this.tablePropertiesEditor = null;
        }

        #region Events

        private void LayoutRoot_Loaded(object sender, EventArgs e)
        {
            this.UpdatePreview();
        }

        void btnTop_Click(object sender, EventArgs e)
        {
            // If the side == the selector's border, clicking turns it off by giving it style None;
            // otherwise the side takes the selector's border. Either way Custom becomes the active
            // mode, which through btnsBorder_ToggleStateChanged switches None and Box off, and the
            // preview is redrawn.
            if (this.TopBorder == this.borderSelector.SelectedBorder)
            {
                this.TopBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            }
            else
            {
                this.TopBorder = GetSelectedBorder();
            }

            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        void btnBottom_Click(object sender, EventArgs e)
        {
            // Same toggle as btnTop_Click, for the bottom side.
            if (this.BottomBorder == this.borderSelector.SelectedBorder)
            {
                this.BottomBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            }
            else
            {
                this.BottomBorder = GetSelectedBorder();
            }

            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        void btnLeft_Click(object sender, EventArgs e)
        {
            // Same toggle as btnTop_Click, for the left side.
            if (this.LeftBorder == this.borderSelector.SelectedBorder)
            {
                this.LeftBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            }
            else
            {
                this.LeftBorder = GetSelectedBorder();
            }

            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        void btnRight_Click(object sender, EventArgs e)
        {
            // Same toggle as btnTop_Click, for the right side.
            if (this.RightBorder == this.borderSelector.SelectedBorder)
            {
                this.RightBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            }
            else
            {
                this.RightBorder = GetSelectedBorder();
            }

            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        void borderSelector_SelectedBorderChanged(object sender, EventArgs e)
        {
            // With Box active, a new selector choice is copied to all four sides. With None
            // active, the mode switches to Box, which applies the choice the same way through the
            // toggle handler. With Custom active, nothing changes until a side is clicked.
            if (this.btnBoxBorder.IsChecked)
            {
                this.SetBoxBorder();
            }
            else if (this.btnNoneBorder.IsChecked)
            {
                this.btnBoxBorder.IsChecked = true;
            }
        }

        private void btnNoneBorder_Checked(object sender, EventArgs e)
        {
            // All four sides become new None borders, so every side toggle shows unchecked after
            // the preview update.
            this.TopBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.BottomBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.LeftBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.RightBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.UpdatePreview();
        }

        private void btnBoxBorder_Checked(object sender, EventArgs e)
        {
            this.SetBoxBorder();
        }

        private void btnsBorder_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            // Only a change to On is handled. The flag is raised while the other two mode buttons
            // are switched Off, so btnNoneBorder_ToggleStateChanging lets those changes through;
            // turning one of None, Box or Custom on therefore turns the other two off. Custom only
            // switches the others off and keeps the current sides.
            if (args.ToggleState == Telerik.WinControls.Enumerations.ToggleState.On)
            {
                this.updatingToggleButtons = true;
                if (sender == this.btnNoneBorder)
                {
                    this.btnBoxBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                    this.btnCustomBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                    btnNoneBorder_Checked(sender, args);
                }
                else if (sender == this.btnBoxBorder)
                {
                    this.btnNoneBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                    this.btnCustomBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                    btnBoxBorder_Checked(sender, args);
                }
                else if (sender == this.btnCustomBorder)
                {
                    btnNoneBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                    btnBoxBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                }

                this.updatingToggleButtons = false;
            }
        }

        private void btnNoneBorder_ToggleStateChanging(object sender, StateChangingEventArgs args)
        {
            // Attached to all three mode buttons. Any change to Off is canceled unless it happens
            // while btnsBorder_ToggleStateChanged has the flag raised, so clicking the active mode
            // button cannot leave no mode selected.
            if(args.NewValue == Telerik.WinControls.Enumerations.ToggleState.Off && updatingToggleButtons == false)
            {
                args.Cancel = true;
            }
        }

        #endregion
    }
}
