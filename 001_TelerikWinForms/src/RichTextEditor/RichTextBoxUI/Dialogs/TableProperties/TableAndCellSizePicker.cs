/*
 * Edits four padding values through spin editors, with a "same for all sides" check box that makes
 * the left value drive the other three. Turning the box on takes a snapshot of all four values,
 * copies left into top, right and bottom, and disables those three editors. Turning it off
 * restores their snapshot values and enables them again. While the box is on, each change to left
 * is copied to the others. UpdateFields refreshes the snapshot, so unchecking keeps the current
 * values instead of reverting them.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinControls.Enumerations;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties
{
    [ToolboxItem(false)]
    public partial class TableAndCellSizePicker : UserControl
    {
        /// <summary>
        /// Snapshot taken when the check box turns on. The top, right and bottom values are
        /// restored when it turns off.
        /// </summary>
        int initialLeftPadding;
        int initialTopPadding;
        int initialRightPadding;
        int initialBottomPadding;

        public TableAndCellSizePicker()
        {
            InitializeComponent();
            LocalizeStrings();
        }

        void LocalizeStrings()
        {
            this.radLabel1.Text = LocalizationManager.GetString("Documents_TableAndCellPadding_Top");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_TableAndCellPadding_Bottom");
            this.radLabel3.Text = LocalizationManager.GetString("Documents_TableAndCellPadding_Left");
            this.radLabel4.Text = LocalizationManager.GetString("Documents_TableAndCellPadding_Right");
            this.radCheckBoxSameForAllSides.Text = LocalizationManager.GetString("Documents_TableAndCellPadding_AllTheSame");            
        }

        public int LeftPadding
        {
            get
            {
                // The decimal is truncated toward zero by the cast, so 2.7 reads as 2.
                return (int)this.leftPaddingSelector.Value;
            }
            set
            {
                // While the check box is on, this setter also updates the other three sides
                // through the ValueChanged handler.
                this.leftPaddingSelector.Value = (decimal)value;
            }
        }

        public int TopPadding
        {
            get
            {
                return (int)this.topPaddingSelector.Value;
            }
            set
            {
                this.topPaddingSelector.Value = (decimal)value;
            }
        }

        public int RightPadding
        {
            get
            {
                return (int)this.rightPaddingSelector.Value;
            }
            set
            {
                this.rightPaddingSelector.Value = (decimal)value;
            }
        }

        public int BottomPadding
        {
            get
            {
                return (int)this.bottomPaddingSelector.Value;
            }
            set
            {
                this.bottomPaddingSelector.Value = (decimal)value;
            }
        }        

        void CheckBox_Checked(object sender, EventArgs e)
        {
            // The snapshot must come before the copy. For example, with left 5 and top 2, all four
            // become 5, and top returns to 2 on uncheck.
            this.initialLeftPadding = (int)leftPaddingSelector.Value;
            this.initialTopPadding = (int)topPaddingSelector.Value;
            this.initialRightPadding = (int)rightPaddingSelector.Value;
            this.initialBottomPadding = (int)bottomPaddingSelector.Value;

            topPaddingSelector.Value = initialLeftPadding;
            rightPaddingSelector.Value = initialLeftPadding;
            bottomPaddingSelector.Value = initialLeftPadding;

            topPaddingSelector.Enabled =      false;
            rightPaddingSelector.Enabled =    false;
            bottomPaddingSelector.Enabled =   false;
        }

        void CheckBox_Unchecked(object sender, EventArgs e)
        {          
            // Left keeps its current value, and the other three return to their snapshots.
            topPaddingSelector.Value = initialTopPadding;
            rightPaddingSelector.Value = initialRightPadding;
            bottomPaddingSelector.Value = initialBottomPadding;

            topPaddingSelector.Enabled =      true;
            rightPaddingSelector.Enabled =    true;
            bottomPaddingSelector.Enabled =   true;
        }

        void leftPaddingSelector_ValueChanged(object sender, EventArgs e)
        {
            // Left only drives the other sides while the check box is on. Otherwise each side is
            // independent.
            if (this.radCheckBoxSameForAllSides.IsChecked)
            {
                this.topPaddingSelector.Value = this.leftPaddingSelector.Value;
                this.rightPaddingSelector.Value = this.leftPaddingSelector.Value;
                this.bottomPaddingSelector.Value = this.leftPaddingSelector.Value;
            }
        }

        private void radCheckBoxSameForAllSides_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            // Any state other than On, including Indeterminate, is handled as unchecked.
            if (args.ToggleState == ToggleState.On)
            {
                this.CheckBox_Checked(sender, args);
            }
            else
            {
                this.CheckBox_Unchecked(sender, args);
            }
        }

        public void UpdateFields()
        {
            // Updates only the top, right and bottom snapshots, which then equal the current left
            // value. Nothing changes while the box is off.
            if (this.radCheckBoxSameForAllSides.IsChecked)
            {
                this.initialTopPadding = (int)this.topPaddingSelector.Value;
                this.initialRightPadding = (int)this.rightPaddingSelector.Value;
                this.initialBottomPadding = (int)this.bottomPaddingSelector.Value;
            }
        }

        public void SetAllValuesToDefault()
        {
            // Unchecking comes first. If the box was on, its handler restores the snapshot.
            // Unchecking after the assignments would overwrite the defaults with that snapshot.
            this.radCheckBoxSameForAllSides.IsChecked = false;
            this.LeftPadding = Documents.Model.DocumentDefaultSettings.DEFAULT_CELL_PADDING.Left;
            this.TopPadding = Documents.Model.DocumentDefaultSettings.DEFAULT_CELL_PADDING.Top;
            this.RightPadding = Documents.Model.DocumentDefaultSettings.DEFAULT_CELL_PADDING.Right;
            this.BottomPadding = Documents.Model.DocumentDefaultSettings.DEFAULT_CELL_PADDING.Bottom;
        }

        public void UncheckAllTheSameCheckBox()
        {
            // Through the toggle handler, this restores the snapshot values unless UpdateFields
            // refreshed them, and re-enables the three editors.
            this.radCheckBoxSameForAllSides.IsChecked = false;
        }
    }
}
