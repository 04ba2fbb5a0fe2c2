/*
 * Shows a modal dialog with Table, Column and Cell pages that all edit one shared
 * TablePropertiesEditor. ShowDialog stores the editor, fills every page from it, ties the dialog
 * to the rich text box's form and shows it modally. OK saves the pages in a fixed order, stops at
 * the first page that fails and brings it to the front, and runs the editor's commands only after
 * all three succeed. Closing drops the owner, the editor and the pages' references.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties;
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public class TablePropertiesDialog: RadForm, ITablePropertiesDialog
    {
        /// <summary>
        /// Set on each ShowDialog call and nulled in ClearReferences, so SaveAllChanges works only
        /// while the dialog is open.
        /// </summary>
        TablePropertiesEditor tablePropertiesEditor;
        private System.ComponentModel.IContainer components;
        private RadPageView tabControlTableProperties;
        private RadPageViewPage radPageViewPageTable;
        private TableProperties.TableProperties tableProperties;
        private RadPageViewPage radPageViewPageColumn;
        private ColumnProperties columnProperties;
        private RadPageViewPage radPageViewPageCell;
        private CellProperties cellProperties;
        private RadButton radButtonResetAll;
        private RadButton radButtonOK;
        private RadButton radButtonCancel;
        public TablePropertiesDialog()
        {
            this.InitializeComponent();
            this.LocalizeStrings();
        }
        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_TablePropertiesDialog_Header");
            this.radPageViewPageTable.Text = LocalizationManager.GetString("Documents_TablePropertiesDialog_Table");
            this.radPageViewPageColumn.Text = LocalizationManager.GetString("Documents_TablePropertiesDialog_Column");
            this.radPageViewPageCell.Text = LocalizationManager.GetString("Documents_TablePropertiesDialog_Cell");
            this.radButtonResetAll.Text = LocalizationManager.GetString("ResetAll");
            this.radButtonOK.Text = LocalizationManager.GetString("Ok");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
        }
        public void ShowDialog(TablePropertiesEditor tablePropertiesEditor, RadRichTextBox owner)
        {
            this.ShowDialogInternal(tablePropertiesEditor, owner);
        }
        void ShowDialogInternal(TablePropertiesEditor tablePropertiesEditor, RadRichTextBox owner)
        {
            this.tablePropertiesEditor = tablePropertiesEditor;
            this.FillUI(tablePropertiesEditor);
            // The owner form comes from the rich text box's element tree control, which together
            // with CenterParent places the dialog over the editor; a null owner throws here.
            this.Owner = owner.ElementTree.Control.FindForm();
            this.ShowDialog();
        }
        internal void FillUI(TablePropertiesEditor tablePropertiesEditor)
        {
            // The column page receives this dialog's FillUI and SaveAllChanges as callbacks, so it
            // can refill or save all three pages, not only its own.
            this.columnProperties.FillUI(tablePropertiesEditor, this.FillUI, this.SaveAllChanges);
            this.cellProperties.FillUI(tablePropertiesEditor);
            this.tableProperties.FillUI(tablePropertiesEditor);
        }
        /// <summary>
        /// Pages are checked as table, then column, then cell; a false from any page stops the
        /// chain, selects that page and leaves later pages unsaved.
        /// </summary>
        internal bool SaveAllChanges()
        {
            if (!this.tableProperties.SaveChanges())
            {
                this.tabControlTableProperties.SelectedPage = this.radPageViewPageTable;
                return false;
            }

            if (!this.columnProperties.SaveChanges())
            {
                this.tabControlTableProperties.SelectedPage = this.radPageViewPageColumn;
                return false;
            }

            if (!this.cellProperties.SaveChanges())
            {
                this.tabControlTableProperties.SelectedPage = this.radPageViewPageCell;
                return false;
            }

            // Reached only when all three pages returned true, so the editor's commands never run
            // on a partial save.
            this.tablePropertiesEditor.ExecuteCommands();
            return true;
        }
        private void buttonOK_Click(object sender, EventArgs e)
        {
            // A failed save keeps the dialog open on the page that failed.
            if (this.SaveAllChanges())
            {
                this.Close();
            }
        }
        private void buttonCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        /// <summary>
        /// The base handling runs first, but Escape always closes the dialog and reports the key as
        /// handled, whatever the base returned.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            bool result = base.ProcessCmdKey(ref msg, keyData);
            if (keyData == Keys.Escape)
            {
                this.Close();
                return true;
            }
            return result;
        }
        /// <summary>
        /// Resets the values on all three pages without calling ExecuteCommands; the changes reach
        /// the document only when OK saves them.
        /// </summary>
        private void buttonResetAll_Click(object sender, EventArgs e)
        {
            this.tableProperties.SetAllValuesToDefault();
            this.cellProperties.SetAllValuesToDefault();
            this.columnProperties.SetAllValuesToDefault();
        }
        /// <summary>
        /// After closing, the owner and every editor reference held by the dialog and its pages are
        /// released.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);
            this.Owner = null;
            this.ClearReferences();
        }
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // Each page's Visible is flipped twice, so it ends at its starting value after passing
            // through one change.
            this.radPageViewPageCell.Visible = !this.radPageViewPageCell.Visible;
            this.radPageViewPageCell.Visible = !this.radPageViewPageCell.Visible;
            this.radPageViewPageColumn.Visible = !this.radPageViewPageColumn.Visible;
            this.radPageViewPageColumn.Visible = !this.radPageViewPageColumn.Visible;
            this.radPageViewPageTable.Visible = !this.radPageViewPageTable.Visible;
            this.radPageViewPageTable.Visible = !this.radPageViewPageTable.Visible;
        }
        void ClearReferences()
        {
            this.tablePropertiesEditor = null;

            this.tableProperties.ClearReferences();
            this.cellProperties.ClearReferences();
            this.columnProperties.ClearReferences();
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        #region Windows Form Designer generated code
        /// <summary>
        /// Cancel carries DialogResult.Cancel and is the CancelButton, while OK is the
        /// AcceptButton, so Enter runs buttonOK_Click and its save checks.
        /// </summary>
        private void InitializeComponent()
        {
            this.tabControlTableProperties = new Telerik.WinControls.UI.RadPageView();
            this.radPageViewPageTable = new Telerik.WinControls.UI.RadPageViewPage();
            this.tableProperties = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties.TableProperties();
            this.radPageViewPageColumn = new Telerik.WinControls.UI.RadPageViewPage();
            this.columnProperties = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties.ColumnProperties();
            this.radPageViewPageCell = new Telerik.WinControls.UI.RadPageViewPage();
            this.cellProperties = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties.CellProperties();
            this.radButtonResetAll = new Telerik.WinControls.UI.RadButton();
            this.radButtonOK = new Telerik.WinControls.UI.RadButton();
            this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
            ((System.ComponentModel.ISupportInitialize)(this.tabControlTableProperties)).BeginInit();
            this.tabControlTableProperties.SuspendLayout();
            this.radPageViewPageTable.SuspendLayout();
            this.radPageViewPageColumn.SuspendLayout();
            this.radPageViewPageCell.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonResetAll)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // tabControlTableProperties
            // 
            this.tabControlTableProperties.Controls.Add(this.radPageViewPageTable);
            this.tabControlTableProperties.Controls.Add(this.radPageViewPageColumn);
            this.tabControlTableProperties.Controls.Add(this.radPageViewPageCell);
            this.tabControlTableProperties.Location = new System.Drawing.Point(0, 0);
            this.tabControlTableProperties.Name = "tabControlTableProperties";
            this.tabControlTableProperties.SelectedPage = this.radPageViewPageCell;
            this.tabControlTableProperties.Size = new System.Drawing.Size(412, 485);
            this.tabControlTableProperties.TabIndex = 0;
            this.tabControlTableProperties.Text = "radPageView1";
            ((Telerik.WinControls.UI.RadPageViewStripElement)(this.tabControlTableProperties.GetChildAt(0))).StripButtons =
                StripViewButtons.None;
            // 
            // radPageViewPageTable
            // 
            this.radPageViewPageTable.Controls.Add(this.tableProperties);
            this.radPageViewPageTable.ItemSize = new System.Drawing.SizeF(43F, 28F);
            this.radPageViewPageTable.Location = new System.Drawing.Point(10, 37);
            this.radPageViewPageTable.Name = "radPageViewPageTable";
            this.radPageViewPageTable.Size = new System.Drawing.Size(402, 437);
            this.radPageViewPageTable.Text = "Table";
            // 
            // tableProperties
            // 
            this.tableProperties.Location = new System.Drawing.Point(-5, 0);
            this.tableProperties.Name = "tableProperties";
            this.tableProperties.Size = new System.Drawing.Size(410, 407);
            this.tableProperties.TabIndex = 0;
            // 
            // radPageViewPageColumn
            // 
            this.radPageViewPageColumn.Controls.Add(this.columnProperties);
            this.radPageViewPageColumn.ItemSize = new System.Drawing.SizeF(55F, 28F);
            this.radPageViewPageColumn.Location = new System.Drawing.Point(10, 37);
            this.radPageViewPageColumn.Name = "radPageViewPageColumn";
            this.radPageViewPageColumn.Size = new System.Drawing.Size(402, 437);
            this.radPageViewPageColumn.Text = "Column";
            // 
            // columnProperties
            // 
            this.columnProperties.Location = new System.Drawing.Point(0, 7);
            this.columnProperties.Name = "columnProperties";
            this.columnProperties.Size = new System.Drawing.Size(405, 204);
            this.columnProperties.TabIndex = 0;
            // 
            // radPageViewPageCell
            // 
            this.radPageViewPageCell.Controls.Add(this.cellProperties);
            this.radPageViewPageCell.ItemSize = new System.Drawing.SizeF(35F, 28F);
            this.radPageViewPageCell.Location = new System.Drawing.Point(10, 37);
            this.radPageViewPageCell.Name = "radPageViewPageCell";
            this.radPageViewPageCell.Size = new System.Drawing.Size(391, 437);
            this.radPageViewPageCell.Text = "Cell";
            // 
            // cellProperties
            // 
            this.cellProperties.Location = new System.Drawing.Point(0, 2);
            this.cellProperties.Name = "cellProperties";
            this.cellProperties.Size = new System.Drawing.Size(380, 400);
            this.cellProperties.TabIndex = 0;
            // 
            // radButtonResetAll
            // 
            this.radButtonResetAll.Location = new System.Drawing.Point(0, 487);
            this.radButtonResetAll.Name = "radButtonResetAll";
            this.radButtonResetAll.Size = new System.Drawing.Size(80, 24);
            this.radButtonResetAll.TabIndex = 1;
            this.radButtonResetAll.Text = "&Reset All";
            this.radButtonResetAll.Click += new System.EventHandler(this.buttonResetAll_Click);
            // 
            // radButtonOK
            // 
            this.radButtonOK.Location = new System.Drawing.Point(244, 487);
            this.radButtonOK.Name = "radButtonOK";
            this.radButtonOK.Size = new System.Drawing.Size(80, 24);
            this.radButtonOK.TabIndex = 1;
            this.radButtonOK.Text = "&OK";
            this.radButtonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // radButtonCancel
            // 
            this.radButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonCancel.Location = new System.Drawing.Point(330, 487);
            this.radButtonCancel.Name = "radButtonCancel";
            this.radButtonCancel.Size = new System.Drawing.Size(80, 24);
            this.radButtonCancel.TabIndex = 1;
            this.radButtonCancel.Text = "&Cancel";
            this.radButtonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // TablePropertiesDialog
            // 
            this.AcceptButton = this.radButtonOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.radButtonCancel;
            this.ClientSize = new System.Drawing.Size(412, 513);
            this.Controls.Add(this.radButtonCancel);
            this.Controls.Add(this.radButtonOK);
            this.Controls.Add(this.radButtonResetAll);
            this.Controls.Add(this.tabControlTableProperties);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "TablePropertiesDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Table Properties";
            ((System.ComponentModel.ISupportInitialize)(this.tabControlTableProperties)).EndInit();
            this.tabControlTableProperties.ResumeLayout(false);
            this.radPageViewPageTable.ResumeLayout(false);
            this.radPageViewPageColumn.ResumeLayout(false);
            this.radPageViewPageCell.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.radButtonResetAll)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
