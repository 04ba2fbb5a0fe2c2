/*
 * Shows and edits the preferred width of one table grid column at a time, and lets the user step
 * backward or forward through the columns with wraparound. The public FillUI must be called first:
 * it stores the editor, the starting column index and two parent callbacks, then loads that
 * column's width and remembers it. SaveChanges writes the width back only when it differs from the
 * loaded value. Each navigation click saves through the parent callback, moves and selects the
 * column, reloads this control, and then refreshes the parent while suspendFillUI is set.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinControls;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties
{
    [ToolboxItem(false)]
    public partial class ColumnProperties : UserControl
    {
        /// <summary>
        /// Editor shared with the parent dialog; it is null after ClearReferences until FillUI is
        /// called again.
        /// </summary>
        TablePropertiesEditor tablePropertiesEditor;
        int currentColumnGridIndex;
        /// <summary>
        /// Width loaded for the current column, compared in SaveChanges so an unchanged width is
        /// not written back.
        /// </summary>
        TableWidthUnit initialColumnWidth;
        Action<TablePropertiesEditor> fillParentUI;
        Func<bool> saveAllCallback;
        /// <summary>
        /// Set while the parent refills its UI, so a call back into FillUI returns early instead of
        /// resetting the index to InitialGridColumnIndex.
        /// </summary>
        bool suspendFillUI;

        public ColumnProperties()
        {
            this.InitializeComponent();
            this.LocalizeStrings();
        }

        void LocalizeStrings()
        {
            this.radLabel2.Text = LocalizationManager.GetString("Documents_ColumnProperties_Size");
            this.radButtonNextColumn.Text = LocalizationManager.GetString("Documents_ColumnProperties_NextColumn");
            this.radButtonPreviousColumn.Text = LocalizationManager.GetString("Documents_ColumnProperties_PreviousColumn");
        }

        public void FillUI(TablePropertiesEditor tablePropertiesEditor, Action<TablePropertiesEditor> fillParentUI, Func<bool> saveAllCallback)
        {
            if (suspendFillUI)
            {
                return;
            }
            this.tablePropertiesEditor = tablePropertiesEditor;
            this.currentColumnGridIndex = tablePropertiesEditor.InitialGridColumnIndex;
            this.fillParentUI = fillParentUI;
            this.saveAllCallback = saveAllCallback;
            this.FillUI();
        }

        public bool SaveChanges()
        {
            TableWidthUnit width;
            // A value the width control cannot parse shows a message and returns false, which also
            // cancels column navigation.
            if (!this.tableWidthControl.TryGetValue(out width))
            {
                RadMessageBox.Show(
                    LocalizationManager.GetString("Documents_ColumnProperties_PreferredWidth_InvalidNumberMessage"),
                    LocalizationManager.GetString("Documents_ColumnProperties_PreferredWidth_InvalidNumberMessageHeader"));
                return false;
            }

            if (this.initialColumnWidth != width)
            {
                // When the control yields null, the column width is stored as Auto.
                if (width == null)
                {
                    width = new TableWidthUnit(TableWidthUnitType.Auto);
                }
                this.tablePropertiesEditor.SetGridColumnWidth(this.currentColumnGridIndex, width);
            }
            return true;
        }

        void FillUI()
        {
            // The grid index is 0-based but shown 1-based, so index 0 displays as 1.
            this.textBlockColumnIndex.Text = string.Format(LocalizationManager.GetString("Documents_ColumnProperties_ColumnIndex"), (this.currentColumnGridIndex + 1));
            TableWidthUnit width = this.tablePropertiesEditor.GetGridColumnWidth(this.currentColumnGridIndex);
            this.tableWidthControl.SetValue(width);
            this.initialColumnWidth = width;
        }

        void buttonPreviousColumn_Click(object sender, EventArgs e)
        {
            // If saving fails, the index and the display stay on the current column.
            if (!this.saveAllCallback())
            {
                return;
            }

            this.currentColumnGridIndex--;
            // Wraps backward: with 4 columns, index 0 becomes -1 and then 3.
            if (this.currentColumnGridIndex < 0)
            {
                this.currentColumnGridIndex = this.tablePropertiesEditor.GridColumnsCount - 1;
            }
            this.tablePropertiesEditor.SelectTableColumn(this.currentColumnGridIndex);
            this.FillUI();

            try
            {
                this.suspendFillUI = true;
                this.fillParentUI(this.tablePropertiesEditor);
            }
            finally
            {
                this.suspendFillUI = false;
            }
        }

        void buttonNextColumn_Click(object sender, EventArgs e)
        {
            if (!this.saveAllCallback())
            {
                return;
            }

            this.currentColumnGridIndex++;
            // Wraps forward: with 4 columns, index 3 becomes 4 and then 0.
            if (this.currentColumnGridIndex > this.tablePropertiesEditor.GridColumnsCount - 1)
            {
                this.currentColumnGridIndex = 0;
            }
            this.tablePropertiesEditor.SelectTableColumn(this.currentColumnGridIndex);
            this.FillUI();

            try
            {
                this.suspendFillUI = true;
                this.fillParentUI(this.tablePropertiesEditor);
            }
            finally
            {
                this.suspendFillUI = false;
            }
        }

        public void SetAllValuesToDefault()
        {
            // Clears the width control to null. A later SaveChanges stores Auto when the loaded
            // width was different.
            this.tableWidthControl.SetValue(null);
        }

        internal void ClearReferences()
        {
            // Drops the editor. FillUI must run again before SaveChanges or navigation is used.
            this.tablePropertiesEditor = null;
        }
    }
}
