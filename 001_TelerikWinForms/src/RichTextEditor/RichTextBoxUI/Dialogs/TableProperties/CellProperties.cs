/*
 * Shows the vertical alignment and four margins of the first cell the TablePropertiesEditor
 * targets. On save it sends back only what differs from those shown values. FillUI must run before
 * SaveChanges, which does nothing without an editor. The initial* fields hold the baseline; null
 * there means there is no baseline, so every shown value is sent. After ClearReferences, saving
 * does nothing but still reports success.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Extensibility;
using Padding = Telerik.WinForms.Documents.Layout.Padding;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties
{
    /// <summary>
    /// The "Cell" page of the table properties dialog: vertical alignment of the content and the
    /// cell margins (pixels) of the selected cells. Only values changed from those shown are
    /// applied.
    /// </summary>
    [ToolboxItem(false)]
    public class CellProperties : UserControl
    {
        private readonly RadioButton top = new RadioButton { AutoSize = true };
        private readonly RadioButton center = new RadioButton { AutoSize = true };
        private readonly RadioButton bottom = new RadioButton { AutoSize = true };
        /// <summary>
        /// Each margin box accepts numbers from 0 to 1000. Values read from a cell are clamped into
        /// that range before they are shown.
        /// </summary>
        private readonly NumericUpDown left = Margin();
        private readonly NumericUpDown topMargin = Margin();
        private readonly NumericUpDown right = Margin();
        private readonly NumericUpDown bottomMargin = Margin();
        private TablePropertiesEditor tablePropertiesEditor;
        /// <summary>
        /// Null before FillUI or after SetAllValuesToDefault, which makes SaveChanges apply
        /// whatever alignment is checked.
        /// </summary>
        private RadVerticalAlignment? initialAlignment;
        private Padding? initialPadding;

        public CellProperties()
        {
            this.top.Text = LocalizationManager.GetString("Documents_CellProperties_Top");
            this.center.Text = LocalizationManager.GetString("Documents_CellProperties_Center");
            this.bottom.Text = LocalizationManager.GetString("Documents_CellProperties_Bottom");
            // Labels go in column 0 and editors in column 1. Row 0 holds the alignment buttons and
            // rows 1 to 4 hold the margins.
            TableLayoutPanel layout = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true };
            layout.Controls.Add(new Label { Text = LocalizationManager.GetString("Documents_CellProperties_VerticalAlignment"), AutoSize = true }, 0, 0);
            FlowLayoutPanel alignment = new FlowLayoutPanel { AutoSize = true };
            // The three buttons share one container, so WinForms radio grouping keeps at most one
            // of them checked.
            alignment.Controls.AddRange(new Control[] { this.top, this.center, this.bottom });
            layout.Controls.Add(alignment, 1, 0);
            AddRow(layout, 1, LocalizationManager.GetString("Documents_CellProperties_LeftMargin"), this.left);
            AddRow(layout, 2, LocalizationManager.GetString("Documents_CellProperties_TopMargin"), this.topMargin);
            AddRow(layout, 3, LocalizationManager.GetString("Documents_CellProperties_RightMargin"), this.right);
            AddRow(layout, 4, LocalizationManager.GetString("Documents_CellProperties_BottomMargin"), this.bottomMargin);
            this.Controls.Add(layout);
        }

        private static NumericUpDown Margin()
        {
            return new NumericUpDown { Minimum = 0, Maximum = 1000 };
        }

        private static void AddRow(TableLayoutPanel layout, int row, string label, Control control)
        {
            layout.Controls.Add(new Label { Text = label, AutoSize = true }, 0, row);
            layout.Controls.Add(control, 1, row);
        }

        public void FillUI(TablePropertiesEditor tablePropertiesEditor)
        {
            this.tablePropertiesEditor = tablePropertiesEditor;
            // Only the first target cell is shown. With none, the defaults are shown and the
            // baseline is cleared.
            TableCell cell = tablePropertiesEditor.GetTargetCells().FirstOrDefault();
            if (cell == null)
            {
                this.SetAllValuesToDefault();
                return;
            }

            this.initialAlignment = cell.VerticalAlignment;
            this.top.Checked = cell.VerticalAlignment == RadVerticalAlignment.Top;
            this.center.Checked = cell.VerticalAlignment == RadVerticalAlignment.Center;
            this.bottom.Checked = cell.VerticalAlignment == RadVerticalAlignment.Bottom;
            this.initialPadding = cell.Padding;
            // Clamp keeps NumericUpDown.Value inside Minimum and Maximum, which would otherwise
            // throw. For example, a left padding of 1500 shows as 1000; that differs from the
            // baseline, so saving writes 1000.
            this.left.Value = Clamp(cell.Padding.Left);
            this.topMargin.Value = Clamp(cell.Padding.Top);
            this.right.Value = Clamp(cell.Padding.Right);
            this.bottomMargin.Value = Clamp(cell.Padding.Bottom);
        }

        private static decimal Clamp(int value)
        {
            return Math.Max(0, Math.Min(1000, value));
        }

        /// <summary>Queues the changed values on the editor; always valid.</summary>
        public bool SaveChanges()
        {
            if (this.tablePropertiesEditor == null)
            {
                return true;
            }

            // The first checked button wins. With none checked the result is null, and the
            // alignment is left as it was.
            RadVerticalAlignment? alignment = this.top.Checked ? RadVerticalAlignment.Top
                : this.center.Checked ? RadVerticalAlignment.Center
                : this.bottom.Checked ? RadVerticalAlignment.Bottom : (RadVerticalAlignment?)null;
            if (alignment.HasValue && alignment != this.initialAlignment)
            {
                this.tablePropertiesEditor.SetTargetCellsVerticalAlignment(alignment.Value);
            }

            Padding padding = new Padding((int)this.left.Value, (int)this.topMargin.Value, (int)this.right.Value, (int)this.bottomMargin.Value);
            // The padding is compared as a whole: changing one margin sends all four. With no
            // baseline, the shown padding is always sent.
            if (!this.initialPadding.HasValue || !padding.Equals(this.initialPadding.Value))
            {
                this.tablePropertiesEditor.SetTargetCellsPadding(padding);
            }

            return true;
        }

        public void SetAllValuesToDefault()
        {
            // Checking Top unchecks Center and Bottom through radio grouping. With the baseline
            // cleared, a later save writes Top and zero margins if an editor is set.
            this.top.Checked = true;
            this.left.Value = this.right.Value = this.topMargin.Value = this.bottomMargin.Value = 0;
            this.initialAlignment = null;
            this.initialPadding = null;
        }

        public void ClearReferences()
        {
            // The control stops referencing the editor; FillUI sets it again.
            this.tablePropertiesEditor = null;
        }
    }
}
