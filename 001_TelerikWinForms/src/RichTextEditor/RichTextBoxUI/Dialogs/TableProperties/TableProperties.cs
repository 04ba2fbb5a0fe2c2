/*
 * Edits the table-level properties of the current table in a rich text document: preferred width,
 * default cell padding, cell spacing, flow direction, indent and horizontal alignment. FillUI must
 * run first: it takes the editor, loads the current table's values into the controls and keeps a
 * snapshot of them. SaveChanges then checks the width, compares each control's value with the
 * snapshot, and sends only the changed values to the editor. The alignment buttons show alignment
 * as it looks on screen, so Left and Right are swapped when loading and saving a right-to-left
 * table. Toggle handlers keep the alignment buttons in step with the flow direction and enable the
 * indent box only when the table sits on its starting side.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI;
using Telerik.WinControls.RichTextEditor.UI;
using Padding = Telerik.WinForms.Documents.Layout.Padding;
using FlowDirection = Telerik.WinControls.RichTextEditor.UI.FlowDirection;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties
{
    [ToolboxItem(false)]
    public partial class TableProperties : UserControl
    {
        /// <summary>
        /// Editor supplied by FillUI. It provides the table being edited and receives every change
        /// SaveChanges writes. ClearReferences sets it back to null.
        /// </summary>
        private TablePropertiesEditor tablePropertiesEditor;
        /// <summary>
        /// Values read from the table by FillUI. SaveChanges compares against these so that
        /// unchanged properties cause no editor call. The alignment snapshot holds the table's own
        /// value, before any right-to-left swap.
        /// </summary>
        private Padding initialDefaultCellPadding;
        private double initialCellSpacing;
        private TableWidthUnit initialTableWidth;
        private FlowDirection initialFlowDirection;
        private RadHorizontalAlignment initialHorizontalAlignment;
        private double initialTableIndent;

        public TableProperties()
        {
            // The designer setup has to run first, because LocalizeStrings overwrites the label
            // texts that it assigns.
            this.InitializeComponent();
            this.LocalizeStrings();
        }

        private void LocalizeStrings()
        {
            this.radLabel1.Text = LocalizationManager.GetString("Documents_TableProperties_Size");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_TableProperties_Alignment");
            this.radLabel3.Text = LocalizationManager.GetString("Documents_TableCellProperties_TextAlignment_Left");
            this.radLabel4.Text = LocalizationManager.GetString("Documents_TableCellProperties_TextAlignment_Center");
            this.radLabel5.Text = LocalizationManager.GetString("Documents_TableCellProperties_TextAlignment_Right");
            this.radLabel6.Text = LocalizationManager.GetString("Documents_TableProperties_TableIndent");
            this.radLabel7.Text = LocalizationManager.GetString("Documents_TableProperties_DefaultCellPaddings");
            this.radLabel8.Text = LocalizationManager.GetString("Documents_TableProperties_DefaultCellSpacing");
            this.radLabel9.Text = LocalizationManager.GetString("Documents_TableProperties_SpacingBetweenCells");
            this.radLabel10.Text = LocalizationManager.GetString("Documents_TableProperties_TableDirection");
            this.radioButtonLeftToRight.Text = LocalizationManager.GetString("Documents_TableProperties_TableDirection_LeftToRight");
            this.radioButtonRightToLeft.Text = LocalizationManager.GetString("Documents_TableProperties_TableDirection_RightToLeft");
        }

        public void FillUI(TablePropertiesEditor tablePropertiesEditor)
        {
            // Kept for SaveChanges, which writes through the same editor.
            this.tablePropertiesEditor = tablePropertiesEditor;

            Table table = this.tablePropertiesEditor.GetCurrentTable();

            Padding defaultCellPadding = table.CellPadding;
            double cellSpacing = table.CellSpacing;
            TableWidthUnit width = table.PreferredWidth;
            FlowDirection flowDirection = table.FlowDirection;
            double tableIndent = table.TableIndent;
            RadHorizontalAlignment tableHorizontalAlignment = table.HorizontalAlignment;

            // The same-for-all checkbox is cleared before the four paddings are loaded, since they
            // may differ from one another.
            this.tableCellDefaultPaddingPicker.UncheckAllTheSameCheckBox();
            this.SetCellPaddings(defaultCellPadding);
            this.SetCellSpacing(cellSpacing);
            this.tableWidthControl.SetValue(width);
            // Flow direction is set before alignment. If setting the radio buttons runs their
            // toggle handler, that handler may flip the alignment buttons, and the
            // SetTableHorizontalAlignment call below then replaces whatever they held.
            this.SetFlowDirection(flowDirection);
            this.SetTableIndent(tableIndent);
            // Shows the on-screen side. For example, a right-to-left table with Left alignment
            // gets its Right button checked.
            this.SetTableHorizontalAlignment(GetHorizontalAligmentRespectingFlow(tableHorizontalAlignment, flowDirection));

            this.initialDefaultCellPadding = defaultCellPadding;
            this.initialCellSpacing = cellSpacing;
            this.initialTableWidth = width;
            this.initialFlowDirection = flowDirection;
            this.initialTableIndent = tableIndent;
            this.initialHorizontalAlignment = tableHorizontalAlignment;
        }

        /// <summary>
        /// Returns false and changes nothing when the width text is invalid, because the width is
        /// checked before any property is written. Otherwise it writes each value that differs from
        /// the FillUI snapshot and returns true.
        /// </summary>
        public bool SaveChanges()
        {
            TableWidthUnit newWidth;
            if (!this.tableWidthControl.TryGetValue(out newWidth))
            {
                RadMessageBox.Show(
                    LocalizationManager.GetString("Documents_ColumnProperties_PreferredWidth_InvalidNumberMessage"),
                    LocalizationManager.GetString("Documents_ColumnProperties_PreferredWidth_InvalidNumberMessageHeader"));
                return false;
            }
            if (this.initialTableWidth != newWidth)
            {
                this.tablePropertiesEditor.SetTableWidth(newWidth);
            }

            Padding newPadding = this.GetDefaultCellPadding();
            if (this.initialDefaultCellPadding != newPadding)
            {
                this.tablePropertiesEditor.SetTableDefaultCellPadding(newPadding);
                // The picker is refreshed only after a new padding has been sent to the editor.
                this.tableCellDefaultPaddingPicker.UpdateFields();
            }

            // Doubles are compared exactly, so any difference from the snapshot counts as a
            // change.
            double newCellSpacing = this.GetCellSpacing();
            if (this.initialCellSpacing != newCellSpacing)
            {
                this.tablePropertiesEditor.SetTableCellSpacing(newCellSpacing);
            }

            FlowDirection newFlowDirection = this.GetFlowDirection();
            if (this.initialFlowDirection != newFlowDirection)
            {
                this.tablePropertiesEditor.SetTableFlowDirection(newFlowDirection);
            }

            double newTableIndent = this.GetTableIndent();
            if (this.initialTableIndent != newTableIndent)
            {
                this.tablePropertiesEditor.SetTableIndent(newTableIndent);
            }

            // The buttons give the on-screen side. Swapping it with the new flow direction turns
            // it back into the document value. Example: a right-to-left table with Left alignment
            // and no edits has Right checked, which becomes Left after the swap. That equals the
            // snapshot, so no call is made.
            RadHorizontalAlignment newHorizontalAlignment = this.GetTableHorizontalAlignment();
            newHorizontalAlignment = this.GetHorizontalAligmentRespectingFlow(newHorizontalAlignment, newFlowDirection);
            if (this.initialHorizontalAlignment != newHorizontalAlignment)
            {
                this.tablePropertiesEditor.SetTableHorizontalAlignment(newHorizontalAlignment);
            }

            return true;
        }

        /// <summary>
        /// Swaps Left and Right only for right-to-left flow. Center and every left-to-right value
        /// pass through unchanged. Applying it twice returns the input, so the same method serves
        /// both loading and saving.
        /// </summary>
        private RadHorizontalAlignment GetHorizontalAligmentRespectingFlow(RadHorizontalAlignment align, FlowDirection flow)
        {
            RadHorizontalAlignment newHorizontalAlignment = align;
            if (flow == FlowDirection.RightToLeft)
            {
                if (align == RadHorizontalAlignment.Left)
                {
                    newHorizontalAlignment = RadHorizontalAlignment.Right;
                }
                else if (align == RadHorizontalAlignment.Right)
                {
                    newHorizontalAlignment = RadHorizontalAlignment.Left;
                }
            }

            return newHorizontalAlignment;
        }

        private void SetCellPaddings(Padding cellPadding)
        {
            this.tableCellDefaultPaddingPicker.LeftPadding = cellPadding.Left;
            this.tableCellDefaultPaddingPicker.TopPadding = cellPadding.Top;
            this.tableCellDefaultPaddingPicker.RightPadding = cellPadding.Right;
            this.tableCellDefaultPaddingPicker.BottomPadding = cellPadding.Bottom;
        }

        private void SetCellSpacing(double cellSpacing)
        {
            // The double-to-decimal cast throws OverflowException for NaN, infinities or values
            // outside the decimal range.
            this.numCellSpacing.Value = (decimal)cellSpacing;
        }

        private void SetFlowDirection(FlowDirection flowDirection)
        {
            this.radioButtonLeftToRight.IsChecked = flowDirection == FlowDirection.LeftToRight;
            this.radioButtonRightToLeft.IsChecked = flowDirection == FlowDirection.RightToLeft;
        }

        /// <summary>
        /// Falls back to LeftToRight when neither radio button is checked.
        /// </summary>
        private FlowDirection GetFlowDirection()
        {
            if (this.radioButtonLeftToRight.IsChecked)
            {
                return FlowDirection.LeftToRight;
            }
            if (this.radioButtonRightToLeft.IsChecked)
            {
                return FlowDirection.RightToLeft;
            }
            return FlowDirection.LeftToRight;
        }

        private double GetTableIndent()
        {
            // The decimal spin value is converted to the double that the table model uses.
            return (double)this.tableIndent.Value;
        }

        private void SetTableIndent(double tableIndent)
        {
            this.tableIndent.Value = (decimal)tableIndent;
        }

        /// <summary>
        /// All three buttons are unchecked first so that only the matching one ends up checked. Any
        /// value other than Left, Center or Right throws ArgumentException after that uncheck,
        /// which leaves no button checked.
        /// </summary>
        private void SetTableHorizontalAlignment(RadHorizontalAlignment tableAlign)
        {
            this.UncheckAlignmentButtons();
            switch (tableAlign)
            {
                case RadHorizontalAlignment.Left:
                    this.alignLeftButton.IsChecked = true;
                    break;
                case RadHorizontalAlignment.Center:
                    this.alignCenterButton.IsChecked = true;
                    break;
                case RadHorizontalAlignment.Right:
                    this.alignRightButton.IsChecked = true;
                    break;
                default:
                    throw new ArgumentException("Invalid horizontal alignment!"); 
            }
        }

        /// <summary>
        /// Right is the fallback, including when no button is checked at all.
        /// </summary>
        private RadHorizontalAlignment GetTableHorizontalAlignment()
        {
            if (this.alignLeftButton.IsChecked)
            {
                return RadHorizontalAlignment.Left;
            }
            if (this.alignCenterButton.IsChecked)
            {
                return RadHorizontalAlignment.Center;
            }
           return RadHorizontalAlignment.Right;
        }

        private Padding GetDefaultCellPadding()
        {
            Padding newPadding = new Padding(
                            this.tableCellDefaultPaddingPicker.LeftPadding,
                            this.tableCellDefaultPaddingPicker.TopPadding,
                            this.tableCellDefaultPaddingPicker.RightPadding,
                            this.tableCellDefaultPaddingPicker.BottomPadding);
            return newPadding;
        }

        private double GetCellSpacing()
        {
            double newCellSpacing = (double)this.numCellSpacing.Value;
            return newCellSpacing;
        }

        /// <summary>
        /// Runs on a click of any of the three alignment buttons and unchecks all of them.
        /// </summary>
        private void AlignmentRadToggleButton_PreviewClick(object sender, EventArgs e)
        {
            this.UncheckAlignmentButtons();
        }

        /// <summary>
        /// The alignment is reversed before the indent state is recomputed, because
        /// UpdateIndentEnabled reads the alignment buttons.
        /// </summary>
        private void FlowDirection_Checked(object sender, EventArgs e)
        {
            this.ReverseHorizontalAlignment();
            this.UpdateIndentEnabled();
        }

        private void Alignment_Checked(object sender, EventArgs e)
        {
            this.UpdateIndentEnabled();
        }

        private void UncheckAlignmentButtons()
        {
            this.alignLeftButton.IsChecked = false;
            this.alignCenterButton.IsChecked = false;
            this.alignRightButton.IsChecked = false;
        }

        /// <summary>
        /// Acts on the direction that is now checked, not on the previous one. Example: with Left
        /// checked, choosing right-to-left checks Right instead. SaveChanges swaps that back to
        /// Left, so the document alignment is kept. Center is left untouched.
        /// </summary>
        private void ReverseHorizontalAlignment()
        {
            FlowDirection flowDirection = this.GetFlowDirection();
            if (flowDirection == FlowDirection.RightToLeft && this.alignLeftButton.IsChecked)
            {
                this.alignLeftButton.IsChecked = false;
                this.alignRightButton.IsChecked = true;
            }
            else if (flowDirection == FlowDirection.LeftToRight && this.alignRightButton.IsChecked)
            {
                this.alignRightButton.IsChecked = false;
                this.alignLeftButton.IsChecked = true;
            }
        }

        /// <summary>
        /// The indent box is enabled only for Left with left-to-right flow, or the Right button
        /// with right-to-left flow. Both cases mean document alignment Left after the swap.
        /// </summary>
        private void UpdateIndentEnabled()
        {
            RadHorizontalAlignment align = this.GetTableHorizontalAlignment();
            FlowDirection direction = this.GetFlowDirection();
            bool enabled = (align == RadHorizontalAlignment.Left && direction == FlowDirection.LeftToRight ||
                                  align == RadHorizontalAlignment.Right && direction == FlowDirection.RightToLeft);
            this.tableIndent.Enabled = enabled;
        }

        /// <summary>
        /// Resets the controls only; the FillUI snapshot stays. A later SaveChanges therefore
        /// writes each default that differs from the loaded table: Auto width, zero spacing and
        /// indent, left-to-right flow and Left alignment.
        /// </summary>
        public void SetAllValuesToDefault()
        {
            this.tableCellDefaultPaddingPicker.SetAllValuesToDefault();
            this.numCellSpacing.Value = 0;
            this.tableWidthControl.SetValue(new TableWidthUnit(TableWidthUnitType.Auto));
            this.SetFlowDirection(FlowDirection.LeftToRight);
            this.SetTableIndent(0);
            this.SetTableHorizontalAlignment(RadHorizontalAlignment.Left);
        }

        /// <summary>
        /// Drops the editor reference set by FillUI. FillUI has to run again before SaveChanges is
        /// called.
        /// </summary>
        internal void ClearReferences()
        {
            this.tablePropertiesEditor = null;
        }

        /// <summary>
        /// Reacts only to the On state. Switching direction also turns the other radio button Off,
        /// and ignoring that event keeps the reversal from running twice.
        /// </summary>
        private void radioButton_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            if (args.ToggleState == Telerik.WinControls.Enumerations.ToggleState.On)
            {
                this.FlowDirection_Checked(sender, args);
            }
        }

        /// <summary>
        /// Likewise reacts only to the button turned On, so the indent state is recomputed once for
        /// each new alignment.
        /// </summary>
        private void alignmentButton_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            if (args.ToggleState == Telerik.WinControls.Enumerations.ToggleState.On)
            {
                 this.Alignment_Checked(sender, args);
            }
        }
    }
}
