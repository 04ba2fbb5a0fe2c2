/*
 * Lets the user pick the six borders of a table (four outer sides plus inside horizontal and
 * inside vertical), shows them live on a small two-by-two sample table, and writes them back
 * through a TablePropertiesEditor. The six Border properties hold the working state. Preset
 * toggles, side buttons, clicks on invisible regions over the preview and changes in the border
 * selector all rewrite them and then call UpdatePreview, which pushes them to the preview and
 * re-syncs the side buttons. FillUI must run first because it stores the editor and loads the
 * current table's borders. SaveChanges then clears cell borders, sets the table borders and
 * executes the editor's commands, while the five preset toggles act as a single choice guarded by
 * the updatingToggleButtons flag.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Extensibility;
using BorderStyle = Telerik.WinForms.Documents.Model.BorderStyle;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders
{
    [ToolboxItem(false)]
    public class TableBordersProperties : UserControl
    {
        /// <summary>
        /// Editor supplied by FillUI. GetValuesFromTable reads its target cells and SaveChanges
        /// sends the result to it. It is null before FillUI and after ClearReferences, and both of
        /// those methods dereference it.
        /// </summary>
        private TablePropertiesEditor tablePropertiesEditor;

        /// <summary>
        /// True only while btnsBorder_ToggleStateChanged switches the other presets off. The
        /// changing handler lets an Off transition through only while this is set.
        /// </summary>
        private bool updatingToggleButtons;

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// These six border properties are the working state read by GetSelectedTableBorders.
        /// Handlers replace the Border objects rather than editing them in place.
        /// </summary>
        public Border TopBorder { get; set; }

        public Border BottomBorder { get; set; }

        public Border LeftBorder { get; set; }

        public Border RightBorder { get; set; }

        public Border InsideHorizontal { get; set; }

        public Border InsideVertical { get; set; }

        public TableBordersProperties()
        {
            this.InitializeComponent();

            // Every side starts as Single, so the preview shows a full grid until FillUI loads the
            // real table.
            this.TopBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
            this.BottomBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
            this.LeftBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
            this.RightBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
            this.InsideHorizontal = new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);
            this.InsideVertical = new Border(Telerik.WinForms.Documents.Model.BorderStyle.Single);

            // InitPreview must come before Measure, because it replaces the preview document's
            // sections with the sample table. The table is then measured and the editor layout
            // refreshed.
            this.InitPreview();
            this.richTextPreview.Document.Measure(RadDocument.MAX_DOCUMENT_SIZE);
            this.richTextPreview.RichTextBoxElement.UpdateEditorLayout();

            this.richTextPreview.Document.CaretPosition.Reset();

            this.LocalizeStrings();
        }

        /// <summary>
        /// Runs after InitializeComponent, so these localized texts replace the literal texts the
        /// designer assigned.
        /// </summary>
        private void LocalizeStrings()
        {
            this.radLabel1.Text = LocalizationManager.GetString("Documents_TableBorders_Setting"); //"Settings:";
            this.radLabel2.Text = LocalizationManager.GetString("Documents_TableBorders_ApplyBordersText"); //"Click on the image or use the buttons to apply borders";
            this.radLabelNone.Text = LocalizationManager.GetString("Documents_TableBorders_None"); //"None";
            this.radLabelBox.Text = LocalizationManager.GetString("Documents_TableBorders_Box"); //"Box";
            this.radLabelAll.Text = LocalizationManager.GetString("Documents_TableBorders_All"); //"All";
            this.radLabelGrid.Text = LocalizationManager.GetString("Documents_TableBorders_Grid"); //"Grid";
            this.radLabelCustom.Text = LocalizationManager.GetString("Documents_TableBorders_Custom"); //"Custom";
        }

        /// <summary>
        /// Turns the rich text editor into a non-interactive picture with no border, selection, hit
        /// testing, editing, spell checking or scroll bars. Clicks are instead caught by seven
        /// invisible elements added to its root element.
        /// </summary>
        private void InitPreview()
        {
            this.richTextPreview.RichTextBoxElement.BorderThickness = new Padding(0);

            this.richTextPreview.RichTextBoxElement.IsSelectionEnabled = false;
            this.richTextPreview.RichTextBoxElement.IsHitTestVisible = false;
            this.richTextPreview.RichTextBoxElement.IsReadOnly = true;
            this.richTextPreview.RichTextBoxElement.IsSpellCheckingEnabled = false;
            this.richTextPreview.RichTextBoxElement.VerticalScrollBarVisibility = Telerik.WinControls.RichTextEditor.UI.ScrollBarVisibility.Hidden;
            this.richTextPreview.RichTextBoxElement.HorizontalScrollBarVisibility = Telerik.WinControls.RichTextEditor.UI.ScrollBarVisibility.Hidden;
            this.richTextPreview.MouseMove += this.richTextPreview_MouseMove;

            Section section = new Section();
            Table table = new Table();
            TableRow tr1 = new TableRow();
            // Two equal rows fill the preview height less 5 pixels. With the designer height of
            // 193, each row is (193 - 5) / 2 = 94, using integer division before the assignment.
            tr1.Height = (this.richTextPreview.Height - 5) / 2;
            TableRow tr2 = new TableRow();
            tr2.Height = (this.richTextPreview.Height - 5) / 2;
            TableCell tc1 = new TableCell();
            TableCell tc2 = new TableCell();
            TableCell tc21 = new TableCell();
            TableCell tc22 = new TableCell();

            tr1.Cells.Add(tc1);
            tr1.Cells.Add(tc2);
            tr2.Cells.Add(tc21);
            tr2.Cells.Add(tc22);
            table.Rows.Add(tr1);
            table.Rows.Add(tr2);
            section.Blocks.Add(table);
            
            // Clearing first leaves the two-by-two table as the preview document's only section.
            this.richTextPreview.Document.Sections.Clear();
            this.richTextPreview.Document.Sections.Add(section);

            // Each edge region's MouseUp runs the same handler as its matching side toggle button,
            // so clicking the picture and clicking the button have the same effect.
            var topButton = GetInvisibleButton("TopButton", true, true);
            topButton.MouseUp += this.btnTop_Click;
            this.richTextPreview.RootElement.Children.Add(topButton);

            var horButton = GetInvisibleButton("InnerHorizontalButton", true);
            horButton.MouseUp += this.btnInsideHorizontal_Click;
            this.richTextPreview.RootElement.Children.Add(horButton);

            var bottomButton = GetInvisibleButton("BottomButton", true, false);
            bottomButton.MouseUp += this.btnBottom_Click;
            this.richTextPreview.RootElement.Children.Add(bottomButton);

            var leftButton = GetInvisibleButton("LeftButton", false, true);
            leftButton.MouseUp += this.btnLeft_Click;
            this.richTextPreview.RootElement.Children.Add(leftButton);

            var verButton = GetInvisibleButton("InnerVerticalButton", false);
            verButton.MouseUp += this.btnInsideVertical_Click;
            this.richTextPreview.RootElement.Children.Add(verButton);

            var rightButton = GetInvisibleButton("RightButton", false, false);
            rightButton.MouseUp += this.btnRight_Click;
            this.richTextPreview.RootElement.Children.Add(rightButton);

            // Created as a horizontal strip but capped at 20 by 20 and centered, giving a small
            // square where the inside borders cross. It toggles both inside borders.
            var centerButton = GetInvisibleButton("CenterButton", true);
            centerButton.StretchHorizontally = false;
            centerButton.MaxSize = new System.Drawing.Size(20, 20);
            centerButton.Alignment = ContentAlignment.MiddleCenter;
            centerButton.MouseUp += this.btnInsideCenter_Click;
            this.richTextPreview.RootElement.Children.Add(centerButton);
        }

        /// <summary>
        /// Forces the default arrow cursor on every mouse move over the preview.
        /// </summary>
        private void richTextPreview_MouseMove(object sender, MouseEventArgs e)
        {
            this.richTextPreview.Cursor = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// Builds a transparent click target: horizontal strips stretch across and are at least 20
        /// high, vertical strips stretch down and are at least 20 wide. For a horizontal strip, top
        /// true gives TopCenter and false gives BottomCenter; for a vertical strip, true gives
        /// MiddleLeft and false gives MiddleRight; null centers it for the inside borders. The high
        /// ZIndex with painting off keeps it above the table yet unseen.
        /// </summary>
        private static LightVisualElement GetInvisibleButton(string text, bool horizontal, bool? top = null)
        {
            var result = new LightVisualElement();
            result.Tag = text;
            result.StretchHorizontally = horizontal;
            result.StretchVertically = !horizontal;
            result.MinSize = (!horizontal) ? new System.Drawing.Size(20, 0) : new System.Drawing.Size(0, 20);
            result.Alignment = (!horizontal) ? (!top.HasValue ? ContentAlignment.MiddleCenter : (!top.Value ? ContentAlignment.MiddleRight : ContentAlignment.MiddleLeft))
                                             : (!top.HasValue ? ContentAlignment.MiddleCenter : (!top.Value ? ContentAlignment.BottomCenter : ContentAlignment.TopCenter));
            result.ZIndex = 10000;
            result.ShouldPaint = false;
            return result;
        }

        /// <summary>
        /// Checking All, when that changes its state, runs SetAllBorders through the toggle
        /// handler. The table's own borders loaded next then overwrite that result.
        /// </summary>
        public void FillUI(TablePropertiesEditor tablePropertiesEditor)
        {
            this.tablePropertiesEditor = tablePropertiesEditor;
            this.btnAllBorder.IsChecked = true;
            this.GetValuesFromTable();
        }

        /// <summary>
        /// Reads borders from the table that owns the first target cell. With no target cells
        /// nothing changes, and the preview keeps its current borders.
        /// </summary>
        private void GetValuesFromTable()
        {
            TableCell tableCell = this.tablePropertiesEditor.GetTargetCells().FirstOrDefault();
            if (tableCell != null)
            {
                Telerik.WinForms.Documents.Model.TableBorders tableBorders = new Telerik.WinForms.Documents.Model.TableBorders(tableCell.Row.Table.Borders);
                this.TopBorder = tableBorders.Top;
                this.BottomBorder = tableBorders.Bottom;
                this.LeftBorder = tableBorders.Left;
                this.RightBorder = tableBorders.Right;
                this.InsideHorizontal = tableBorders.InsideHorizontal;
                this.InsideVertical = tableBorders.InsideVertical;

                // The selector is set to the loaded left border, so later preset and side clicks
                // start from it.
                this.borderSelector.SelectedBorder = tableBorders.Left;

                this.UpdatePreview();
            }
        }

        /// <summary>
        /// Needs FillUI first, since it uses the stored editor. The result comes from the same six
        /// properties the preview shows.
        /// </summary>
        public void SaveChanges()
        {
            Telerik.WinForms.Documents.Model.TableBorders tableBorders = this.GetSelectedTableBorders();

            this.tablePropertiesEditor.ClearAllTableCellBorders();
            this.tablePropertiesEditor.SetTableBorders(tableBorders);
            this.tablePropertiesEditor.ExecuteCommands();
        }

        /// <summary>
        /// Every border change ends here: the preview table receives the six borders, and the side
        /// buttons are re-synced to them.
        /// </summary>
        private void UpdatePreview()
        {
            Telerik.WinForms.Documents.Model.TableBorders tableBorders = this.GetSelectedTableBorders();
            this.richTextPreview.RichTextBoxElement.ChangeTableBorders(tableBorders);
            this.UpdateButtons();
        }

        /// <summary>
        /// The TableBorders constructor takes left, top, right, bottom, then inside horizontal and
        /// inside vertical. That order differs from the order of the properties, so keep it when
        /// editing.
        /// </summary>
        private Telerik.WinForms.Documents.Model.TableBorders GetSelectedTableBorders()
        {
            Telerik.WinForms.Documents.Model.TableBorders result = new Telerik.WinForms.Documents.Model.TableBorders(this.LeftBorder, this.TopBorder, this.RightBorder, this.BottomBorder,
                                                   this.InsideHorizontal, this.InsideVertical);
            return result;
        }

        /// <summary>
        /// A side button is checked when its border style is anything but None. After the Box
        /// preset, for example, the four outer buttons are checked and the two inside ones are not.
        /// </summary>
        private void UpdateButtons()
        {
            this.btnTop.IsChecked = !(this.TopBorder.Style == Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.btnBottom.IsChecked = !(this.BottomBorder.Style == Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.btnLeft.IsChecked = !(this.LeftBorder.Style == Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.btnRight.IsChecked = !(this.RightBorder.Style == Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.btnInsideHorizontal.IsChecked = !(this.InsideHorizontal.Style == Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.btnInsideVertical.IsChecked = !(this.InsideVertical.Style == Telerik.WinForms.Documents.Model.BorderStyle.None);
        }

        private Border GetSelectedBorder()
        {
            return this.borderSelector.SelectedBorder;            
        }

        /// <summary>
        /// An inside border that already equals the selector's border is cleared to None; otherwise
        /// it takes the selector's border object itself. Two clicks in a row therefore set it and
        /// then clear it.
        /// </summary>
        private void ToggleInsideHorizontalBorder()
        {
            if (this.InsideHorizontal == this.borderSelector.SelectedBorder)
                this.InsideHorizontal = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            else
                this.InsideHorizontal = this.GetSelectedBorder();
        }

        private void ToggleInsideVerticalBorder()
        {
            if (this.InsideVertical == this.borderSelector.SelectedBorder)
                this.InsideVertical = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            else
                this.InsideVertical = this.GetSelectedBorder();
        }

        /// <summary>
        /// None preset: all six borders become style None.
        /// </summary>
        private void SetNoneBorders()
        {
            this.TopBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.BottomBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.LeftBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.RightBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.InsideHorizontal = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.InsideVertical = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.UpdatePreview();
        }

        /// <summary>
        /// Box preset: the four outer sides get new Border objects built from the selector's
        /// border, and the inside borders become None.
        /// </summary>
        private void SetBoxBorders()
        {
            Border border = this.borderSelector.SelectedBorder;
            this.TopBorder = new Border(border);
            this.BottomBorder = new Border(border);
            this.LeftBorder = new Border(border);
            this.RightBorder = new Border(border);
            this.InsideHorizontal = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.InsideVertical = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            this.UpdatePreview();
        }

        /// <summary>
        /// Grid preset: outer sides follow the selector, but the inside borders are always a
        /// width-1 single black line, whatever the selector shows.
        /// </summary>
        private void SetGridBorders()
        {
            Border border = this.borderSelector.SelectedBorder;
            this.TopBorder = new Border(border);
            this.BottomBorder = new Border(border);
            this.LeftBorder = new Border(border);
            this.RightBorder = new Border(border);
            this.InsideHorizontal = new Border(1, Telerik.WinForms.Documents.Model.BorderStyle.Single, Telerik.WinControls.RichTextEditor.UI.Colors.Black);
            this.InsideVertical = new Border(1, Telerik.WinForms.Documents.Model.BorderStyle.Single, Telerik.WinControls.RichTextEditor.UI.Colors.Black);
            this.UpdatePreview();
        }

        /// <summary>
        /// All preset: each of the six borders is built from the selector's border.
        /// </summary>
        private void SetAllBorders()
        {
            Border border = this.borderSelector.SelectedBorder;
            this.TopBorder = new Border(border);
            this.BottomBorder = new Border(border);
            this.LeftBorder = new Border(border);
            this.RightBorder = new Border(border);
            this.InsideHorizontal = new Border(border);
            this.InsideVertical = new Border(border);
            this.UpdatePreview();
        }

        /// <summary>
        /// If All is already checked, None is checked first, which applies None and switches All
        /// off. All is then checked again, so it goes through a real Off-to-On change and
        /// SetAllBorders runs again. The selector is reset afterwards.
        /// </summary>
        public void SetAllValuesToDefault()
        {
            if (this.btnAllBorder.IsChecked == true)
            {
                this.btnNoneBorder.IsChecked = true;
                this.btnAllBorder.IsChecked = true;
            }
            else
            {
                this.btnAllBorder.IsChecked = true;
            }
            this.borderSelector.SetAllValuesToDefault();
        }

        /// <summary>
        /// Drops the editor reference, so FillUI must run again before SaveChanges or
        /// GetValuesFromTable.
        /// </summary>
        internal void ClearReferences()
        {
            this.tablePropertiesEditor = null;
        }

        private void LayoutRoot_Loaded(object sender, EventArgs e)
        {
            this.UpdatePreview();
        }

        /// <summary>
        /// The top side is cleared if it already equals the selector's border; otherwise it is
        /// assigned the selector's border. Any manual side edit then checks Custom, which switches
        /// the other presets off without changing the borders, before the preview refreshes.
        /// </summary>
        private void btnTop_Click(object sender, EventArgs e)
        {
            if (this.TopBorder == this.borderSelector.SelectedBorder)
                this.TopBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            else
                this.TopBorder = this.GetSelectedBorder();
            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        private void btnBottom_Click(object sender, EventArgs e)
        {
            if (this.BottomBorder == this.borderSelector.SelectedBorder)
                this.BottomBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            else
                this.BottomBorder = this.GetSelectedBorder();
            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        private void btnLeft_Click(object sender, EventArgs e)
        {
            if (this.LeftBorder == this.borderSelector.SelectedBorder)
                this.LeftBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            else
                this.LeftBorder = this.GetSelectedBorder();
            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        private void btnRight_Click(object sender, EventArgs e)
        {
            if (this.RightBorder == this.borderSelector.SelectedBorder)
                this.RightBorder = new Border(Telerik.WinForms.Documents.Model.BorderStyle.None);
            else
                this.RightBorder = this.GetSelectedBorder();
            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        private void btnInsideHorizontal_Click(object sender, EventArgs e)
        {
            this.ToggleInsideHorizontalBorder();
            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        private void btnInsideVertical_Click(object sender, EventArgs e)
        {
            this.ToggleInsideVerticalBorder();
            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        /// <summary>
        /// Toggles each inside border on its own, so the two need not end up alike. For example,
        /// with vertical equal to the selector and horizontal None, one click gives vertical None
        /// and horizontal set.
        /// </summary>
        private void btnInsideCenter_Click(object sender, EventArgs e)
        {
            this.ToggleInsideVerticalBorder();
            this.ToggleInsideHorizontalBorder();
            this.btnCustomBorder.IsChecked = true;
            this.UpdatePreview();
        }

        /// <summary>
        /// These four handlers are reached from btnsBorder_ToggleStateChanged when the matching
        /// preset turns On.
        /// </summary>
        private void btnNoneBorder_Checked(object sender, EventArgs e)
        {
            this.SetNoneBorders();
        }

        private void btnBoxBorder_Checked(object sender, EventArgs e)
        {
            this.SetBoxBorders();
        }

        private void btnAllBorder_Checked(object sender, EventArgs e)
        {
            this.SetAllBorders();
        }

        private void btnGridBorder_Checked(object sender, EventArgs e)
        {
            this.SetGridBorders();
        }

        /// <summary>
        /// A new selector border is applied through the active preset. None switches to Box, whose
        /// toggle handler then applies the box with the new border; Box, Grid and All reapply
        /// themselves; Custom leaves the borders as they are.
        /// </summary>
        private void borderSelector_SelectedBorderChanged(object sender, EventArgs e)
        {
            if (this.btnNoneBorder.IsChecked == true)
            {
                this.btnBoxBorder.IsChecked = true;
            }
            else if (this.btnBoxBorder.IsChecked == true)
            {
                this.SetBoxBorders();
            }
            else if (this.btnGridBorder.IsChecked == true)
            {
                this.SetGridBorders();
            }
            else if (this.btnAllBorder.IsChecked == true)
            {
                this.SetAllBorders();
            }
        }

        /// <summary>
        /// When one preset turns On, the other four are set Off under the updatingToggleButtons
        /// flag, and then its preset is applied. Off transitions, including those raised here, do
        /// nothing. Custom applies no preset, so manually edited borders stay.
        /// </summary>
        private void btnsBorder_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            if (args.ToggleState == Telerik.WinControls.Enumerations.ToggleState.On)
            {
                updatingToggleButtons = true;
                if (sender == this.btnNoneBorder)
                {
                    this.btnBoxBorder.ToggleState = this.btnAllBorder.ToggleState = this.btnGridBorder.ToggleState = this.btnCustomBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                    this.btnNoneBorder_Checked(sender, args);
                }
                else if (sender == this.btnBoxBorder)
                {
                    this.btnNoneBorder.ToggleState = this.btnAllBorder.ToggleState = this.btnGridBorder.ToggleState = this.btnCustomBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                    this.btnBoxBorder_Checked(sender, args);
                }
                else if (sender == this.btnAllBorder)
                {
                    this.btnNoneBorder.ToggleState = this.btnBoxBorder.ToggleState = this.btnGridBorder.ToggleState = this.btnCustomBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                    this.btnAllBorder_Checked(sender, args);
                }
                else if (sender == this.btnGridBorder)
                {
                    this.btnNoneBorder.ToggleState = this.btnBoxBorder.ToggleState = this.btnAllBorder.ToggleState = this.btnCustomBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                    this.btnGridBorder_Checked(sender, args);
                }
                else if (sender == this.btnCustomBorder)
                {
                    this.btnNoneBorder.ToggleState = this.btnBoxBorder.ToggleState = this.btnAllBorder.ToggleState = this.btnGridBorder.ToggleState = Telerik.WinControls.Enumerations.ToggleState.Off;
                }
                updatingToggleButtons = false;
            }
        }


        /// <summary>
        /// Attached to all five presets. An Off request is cancelled unless it comes from
        /// btnsBorder_ToggleStateChanged, so clicking the active preset cannot leave every preset
        /// unchecked.
        /// </summary>
        private void btnNoneBorder_ToggleStateChanging(object sender, StateChangingEventArgs args)
        {
            if (args.NewValue == Telerik.WinControls.Enumerations.ToggleState.Off && !updatingToggleButtons)
            {
                args.Cancel = true;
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.radLabelAll = new Telerik.WinControls.UI.RadLabel();
            this.radLabelBox = new Telerik.WinControls.UI.RadLabel();
            this.radLabelNone = new Telerik.WinControls.UI.RadLabel();
            this.radSeparator4 = new Telerik.WinControls.UI.RadSeparator();
            this.radSeparator3 = new Telerik.WinControls.UI.RadSeparator();
            this.radSeparator2 = new Telerik.WinControls.UI.RadSeparator();
            this.radSeparator1 = new Telerik.WinControls.UI.RadSeparator();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.btnRight = new Telerik.WinControls.UI.RadToggleButton();
            this.btnLeft = new Telerik.WinControls.UI.RadToggleButton();
            this.btnBottom = new Telerik.WinControls.UI.RadToggleButton();
            this.btnTop = new Telerik.WinControls.UI.RadToggleButton();
            this.btnAllBorder = new Telerik.WinControls.UI.RadToggleButton();
            this.btnBoxBorder = new Telerik.WinControls.UI.RadToggleButton();
            this.btnNoneBorder = new Telerik.WinControls.UI.RadToggleButton();
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radLabelGrid = new Telerik.WinControls.UI.RadLabel();
            this.btnGridBorder = new Telerik.WinControls.UI.RadToggleButton();
            this.radLabelCustom = new Telerik.WinControls.UI.RadLabel();
            this.btnCustomBorder = new Telerik.WinControls.UI.RadToggleButton();
            this.radSeparator5 = new Telerik.WinControls.UI.RadSeparator();
            this.btnInsideHorizontal = new Telerik.WinControls.UI.RadToggleButton();
            this.radSeparator6 = new Telerik.WinControls.UI.RadSeparator();
            this.btnInsideVertical = new Telerik.WinControls.UI.RadToggleButton();
            this.richTextPreview = new Telerik.WinControls.UI.RadRichTextEditor();
            this.borderSelector = new TableBorderSelector();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelAll)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelNone)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnLeft)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnAllBorder)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnBoxBorder)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnNoneBorder)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelGrid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnGridBorder)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelCustom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnCustomBorder)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnInsideHorizontal)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnInsideVertical)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.richTextPreview)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabelAll
            // 
            this.radLabelAll.Location = new System.Drawing.Point(52, 138);
            this.radLabelAll.Name = "radLabelAll";
            this.radLabelAll.Size = new System.Drawing.Size(19, 18);
            this.radLabelAll.TabIndex = 26;
            this.radLabelAll.Text = "All";
            // 
            // radLabelBox
            // 
            this.radLabelBox.Location = new System.Drawing.Point(52, 90);
            this.radLabelBox.Name = "radLabelBox";
            this.radLabelBox.Size = new System.Drawing.Size(24, 18);
            this.radLabelBox.TabIndex = 25;
            this.radLabelBox.Text = "Box";
            // 
            // radLabelNone
            // 
            this.radLabelNone.Location = new System.Drawing.Point(51, 41);
            this.radLabelNone.Name = "radLabelNone";
            this.radLabelNone.Size = new System.Drawing.Size(34, 18);
            this.radLabelNone.TabIndex = 24;
            this.radLabelNone.Text = "None";
            // 
            // radSeparator4
            // 
            this.radSeparator4.Location = new System.Drawing.Point(486, 253);
            this.radSeparator4.Name = "radSeparator4";
            this.radSeparator4.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator4.Size = new System.Drawing.Size(24, 10);
            this.radSeparator4.TabIndex = 23;
            this.radSeparator4.Text = "radSeparator3";
            // 
            // radSeparator3
            // 
            this.radSeparator3.Location = new System.Drawing.Point(360, 253);
            this.radSeparator3.Name = "radSeparator3";
            this.radSeparator3.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator3.Size = new System.Drawing.Size(24, 10);
            this.radSeparator3.TabIndex = 22;
            this.radSeparator3.Text = "radSeparator3";
            // 
            // radSeparator2
            // 
            this.radSeparator2.Location = new System.Drawing.Point(347, 226);
            this.radSeparator2.Name = "radSeparator2";
            this.radSeparator2.Size = new System.Drawing.Size(10, 24);
            this.radSeparator2.TabIndex = 21;
            this.radSeparator2.Text = "radSeparator2";
            // 
            // radSeparator1
            // 
            this.radSeparator1.Location = new System.Drawing.Point(347, 57);
            this.radSeparator1.Name = "radSeparator1";
            this.radSeparator1.Size = new System.Drawing.Size(10, 24);
            this.radSeparator1.TabIndex = 20;
            this.radSeparator1.Text = "radSeparator1";
            // 
            // radLabel2
            // 
            this.radLabel2.AutoSize = false;
            this.radLabel2.Font = new System.Drawing.Font("Segoe UI", 7.75F);
            this.radLabel2.Location = new System.Drawing.Point(360, 19);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(150, 32);
            this.radLabel2.TabIndex = 19;
            this.radLabel2.Text = "Click on the image or use the buttons to apply borders";
            this.radLabel2.TextAlignment = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnRight
            // 
            this.btnRight.Image = global::Telerik.WinControls.UI.Properties.Resources.rightBorder16;
            this.btnRight.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnRight.Location = new System.Drawing.Point(486, 267);
            this.btnRight.Name = "btnRight";
            this.btnRight.ReadOnly = true;
            this.btnRight.Size = new System.Drawing.Size(24, 24);
            this.btnRight.TabIndex = 17;
            this.btnRight.Click += new System.EventHandler(this.btnRight_Click);
            // 
            // btnLeft
            // 
            this.btnLeft.Image = global::Telerik.WinControls.UI.Properties.Resources.leftBorder16;
            this.btnLeft.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnLeft.Location = new System.Drawing.Point(360, 267);
            this.btnLeft.Name = "btnLeft";
            this.btnLeft.ReadOnly = true;
            this.btnLeft.Size = new System.Drawing.Size(24, 24);
            this.btnLeft.TabIndex = 16;
            this.btnLeft.Click += new System.EventHandler(this.btnLeft_Click);
            // 
            // btnBottom
            // 
            this.btnBottom.Image = global::Telerik.WinControls.UI.Properties.Resources.bottomBorder16;
            this.btnBottom.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnBottom.Location = new System.Drawing.Point(319, 226);
            this.btnBottom.Name = "btnBottom";
            this.btnBottom.ReadOnly = true;
            this.btnBottom.Size = new System.Drawing.Size(24, 24);
            this.btnBottom.TabIndex = 15;
            this.btnBottom.Click += new System.EventHandler(this.btnBottom_Click);
            // 
            // btnTop
            // 
            this.btnTop.Image = global::Telerik.WinControls.UI.Properties.Resources.topBorder16;
            this.btnTop.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnTop.Location = new System.Drawing.Point(319, 57);
            this.btnTop.Name = "btnTop";
            this.btnTop.ReadOnly = true;
            this.btnTop.Size = new System.Drawing.Size(24, 24);
            this.btnTop.TabIndex = 14;
            this.btnTop.Click += new System.EventHandler(this.btnTop_Click);
            // 
            // btnAllBorder
            // 
            this.btnAllBorder.Image = global::Telerik.WinControls.UI.Properties.Resources.TableAllBorder32;
            this.btnAllBorder.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnAllBorder.Location = new System.Drawing.Point(7, 129);
            this.btnAllBorder.Name = "btnAllBorder";
            this.btnAllBorder.Size = new System.Drawing.Size(38, 38);
            this.btnAllBorder.TabIndex = 13;
            this.btnAllBorder.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(btnsBorder_ToggleStateChanged);
            this.btnAllBorder.ToggleStateChanging += new Telerik.WinControls.UI.StateChangingEventHandler(btnNoneBorder_ToggleStateChanging);
            // 
            // btnBoxBorder
            // 
            this.btnBoxBorder.Image = global::Telerik.WinControls.UI.Properties.Resources.TableBoxBorder32;
            this.btnBoxBorder.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnBoxBorder.Location = new System.Drawing.Point(7, 80);
            this.btnBoxBorder.Name = "btnBoxBorder";
            this.btnBoxBorder.Size = new System.Drawing.Size(38, 38);
            this.btnBoxBorder.TabIndex = 12;
            this.btnBoxBorder.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(btnsBorder_ToggleStateChanged);
            this.btnBoxBorder.ToggleStateChanging += new Telerik.WinControls.UI.StateChangingEventHandler(btnNoneBorder_ToggleStateChanging);
            // 
            // btnNoneBorder
            // 
            this.btnNoneBorder.Image = global::Telerik.WinControls.UI.Properties.Resources.TableNoneBorder32;
            this.btnNoneBorder.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnNoneBorder.Location = new System.Drawing.Point(7, 31);
            this.btnNoneBorder.Name = "btnNoneBorder";
            this.btnNoneBorder.Size = new System.Drawing.Size(38, 38);
            this.btnNoneBorder.TabIndex = 11;
            this.btnNoneBorder.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(btnsBorder_ToggleStateChanged);
            this.btnNoneBorder.ToggleStateChanging += new Telerik.WinControls.UI.StateChangingEventHandler(btnNoneBorder_ToggleStateChanging);
            // 
            // radLabel1
            // 
            this.radLabel1.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel1.Location = new System.Drawing.Point(3, 3);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(53, 18);
            this.radLabel1.TabIndex = 10;
            this.radLabel1.Text = "Settings:";
            // 
            // radLabelGrid
            // 
            this.radLabelGrid.Location = new System.Drawing.Point(52, 187);
            this.radLabelGrid.Name = "radLabelGrid";
            this.radLabelGrid.Size = new System.Drawing.Size(27, 18);
            this.radLabelGrid.TabIndex = 28;
            this.radLabelGrid.Text = "Grid";
            // 
            // btnGridBorder
            // 
            this.btnGridBorder.Image = global::Telerik.WinControls.UI.Properties.Resources.TableGridBorder32;
            this.btnGridBorder.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnGridBorder.Location = new System.Drawing.Point(7, 178);
            this.btnGridBorder.Name = "btnGridBorder";
            this.btnGridBorder.Size = new System.Drawing.Size(38, 38);
            this.btnGridBorder.TabIndex = 27;
            this.btnGridBorder.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(btnsBorder_ToggleStateChanged);
            this.btnGridBorder.ToggleStateChanging += new Telerik.WinControls.UI.StateChangingEventHandler(btnNoneBorder_ToggleStateChanging);
            // 
            // radLabelCustom
            // 
            this.radLabelCustom.Location = new System.Drawing.Point(52, 236);
            this.radLabelCustom.Name = "radLabelCustom";
            this.radLabelCustom.Size = new System.Drawing.Size(45, 18);
            this.radLabelCustom.TabIndex = 30;
            this.radLabelCustom.Text = "Custom";
            // 
            // btnCustomBorder
            // 
            this.btnCustomBorder.Image = global::Telerik.WinControls.UI.Properties.Resources.TableCustomBorder32;
            this.btnCustomBorder.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnCustomBorder.Location = new System.Drawing.Point(7, 227);
            this.btnCustomBorder.Name = "btnCustomBorder";
            this.btnCustomBorder.Size = new System.Drawing.Size(38, 38);
            this.btnCustomBorder.TabIndex = 29;
            this.btnCustomBorder.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(btnsBorder_ToggleStateChanged);
            this.btnCustomBorder.ToggleStateChanging += new Telerik.WinControls.UI.StateChangingEventHandler(btnNoneBorder_ToggleStateChanging);
            // 
            // radSeparator5
            // 
            this.radSeparator5.Location = new System.Drawing.Point(347, 141);
            this.radSeparator5.Name = "radSeparator5";
            this.radSeparator5.Size = new System.Drawing.Size(10, 24);
            this.radSeparator5.TabIndex = 32;
            this.radSeparator5.Text = "radSeparator5";
            // 
            // btnInsideHorizontal
            // 
            this.btnInsideHorizontal.Image = global::Telerik.WinControls.UI.Properties.Resources.innerHorizontalBorder16;
            this.btnInsideHorizontal.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnInsideHorizontal.Location = new System.Drawing.Point(319, 141);
            this.btnInsideHorizontal.Name = "btnInsideHorizontal";
            this.btnInsideHorizontal.ReadOnly = true;
            this.btnInsideHorizontal.Size = new System.Drawing.Size(24, 24);
            this.btnInsideHorizontal.TabIndex = 31;
            this.btnInsideHorizontal.Click += new System.EventHandler(this.btnInsideHorizontal_Click);
            // 
            // radSeparator6
            // 
            this.radSeparator6.Location = new System.Drawing.Point(424, 253);
            this.radSeparator6.Name = "radSeparator6";
            this.radSeparator6.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator6.Size = new System.Drawing.Size(24, 10);
            this.radSeparator6.TabIndex = 34;
            this.radSeparator6.Text = "radSeparator6";
            // 
            // btnInsideVertical
            // 
            this.btnInsideVertical.Image = global::Telerik.WinControls.UI.Properties.Resources.innerVerticalBorder16;
            this.btnInsideVertical.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnInsideVertical.Location = new System.Drawing.Point(423, 267);
            this.btnInsideVertical.Name = "btnInsideVertical";
            this.btnInsideVertical.ReadOnly = true;
            this.btnInsideVertical.Size = new System.Drawing.Size(24, 24);
            this.btnInsideVertical.TabIndex = 33;
            this.btnInsideVertical.Click += new System.EventHandler(this.btnInsideVertical_Click);
            // 
            // richTextPreview
            // 
            this.richTextPreview.Location = new System.Drawing.Point(360, 57);
            this.richTextPreview.Name = "richTextPreview";
            this.richTextPreview.Size = new System.Drawing.Size(150, 193);
            this.richTextPreview.TabIndex = 18;
            this.richTextPreview.Text = "radRichTextEditor1";
            // 
            // borderSelector
            // 
            this.borderSelector.Location = new System.Drawing.Point(126, 3);
            this.borderSelector.Name = "borderSelector";
            this.borderSelector.Size = new System.Drawing.Size(168, 313);
            this.borderSelector.TabIndex = 9;
            this.borderSelector.SelectedBorderChanged += new System.EventHandler(this.borderSelector_SelectedBorderChanged);
            // 
            // TableBordersProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.radSeparator6);
            this.Controls.Add(this.btnInsideVertical);
            this.Controls.Add(this.radSeparator5);
            this.Controls.Add(this.btnInsideHorizontal);
            this.Controls.Add(this.radLabelCustom);
            this.Controls.Add(this.btnCustomBorder);
            this.Controls.Add(this.radLabelGrid);
            this.Controls.Add(this.btnGridBorder);
            this.Controls.Add(this.radLabelAll);
            this.Controls.Add(this.radLabelBox);
            this.Controls.Add(this.radLabelNone);
            this.Controls.Add(this.radSeparator4);
            this.Controls.Add(this.radSeparator3);
            this.Controls.Add(this.radSeparator2);
            this.Controls.Add(this.radSeparator1);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.richTextPreview);
            this.Controls.Add(this.btnRight);
            this.Controls.Add(this.btnLeft);
            this.Controls.Add(this.btnBottom);
            this.Controls.Add(this.btnTop);
            this.Controls.Add(this.btnAllBorder);
            this.Controls.Add(this.btnBoxBorder);
            this.Controls.Add(this.btnNoneBorder);
            this.Controls.Add(this.radLabel1);
            this.Controls.Add(this.borderSelector);
            this.Name = "TableBordersProperties";
            this.Size = new System.Drawing.Size(528, 316);
            ((System.ComponentModel.ISupportInitialize)(this.radLabelAll)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelNone)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnLeft)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnAllBorder)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnBoxBorder)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnNoneBorder)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelGrid)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnGridBorder)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelCustom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnCustomBorder)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnInsideHorizontal)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnInsideVertical)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.richTextPreview)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private Telerik.WinControls.UI.RadLabel radLabelAll;
        private Telerik.WinControls.UI.RadLabel radLabelBox;
        private Telerik.WinControls.UI.RadLabel radLabelNone;
        private Telerik.WinControls.UI.RadSeparator radSeparator4;
        private Telerik.WinControls.UI.RadSeparator radSeparator3;
        private Telerik.WinControls.UI.RadSeparator radSeparator2;
        private Telerik.WinControls.UI.RadSeparator radSeparator1;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        /// <summary>
        /// Read-only two-by-two sample table whose borders mirror the six properties. Its overlay
        /// elements take the clicks.
        /// </summary>
        private RadRichTextEditor richTextPreview;
        /// <summary>
        /// The side toggle buttons are ReadOnly, and their checked state is set only by
        /// UpdateButtons. Their Click handlers are the same ones wired to the preview overlay.
        /// </summary>
        private Telerik.WinControls.UI.RadToggleButton btnRight;
        private Telerik.WinControls.UI.RadToggleButton btnLeft;
        private Telerik.WinControls.UI.RadToggleButton btnBottom;
        private Telerik.WinControls.UI.RadToggleButton btnTop;
        /// <summary>
        /// Preset toggles share one changed handler and one changing handler, which together keep
        /// exactly one preset on after a user choice.
        /// </summary>
        private Telerik.WinControls.UI.RadToggleButton btnAllBorder;
        private Telerik.WinControls.UI.RadToggleButton btnBoxBorder;
        private Telerik.WinControls.UI.RadToggleButton btnNoneBorder;
        private Telerik.WinControls.UI.RadLabel radLabel1;
        /// <summary>
        /// Supplies the border used by presets and side clicks. Its SelectedBorderChanged event
        /// reapplies the active preset.
        /// </summary>
        private TableBorderSelector borderSelector;
        private Telerik.WinControls.UI.RadLabel radLabelGrid;
        private Telerik.WinControls.UI.RadToggleButton btnGridBorder;
        private Telerik.WinControls.UI.RadLabel radLabelCustom;
        private Telerik.WinControls.UI.RadToggleButton btnCustomBorder;
        private Telerik.WinControls.UI.RadSeparator radSeparator5;
        private Telerik.WinControls.UI.RadToggleButton btnInsideHorizontal;
        private Telerik.WinControls.UI.RadSeparator radSeparator6;
        private Telerik.WinControls.UI.RadToggleButton btnInsideVertical;
        #endregion
    }
}
