/*
 * Modal dialog for editing table and cell borders on two tabs, each hosting a properties control
 * filled from the same TablePropertiesEditor. ShowDialog stores the editor, takes the owner form
 * and theme from the RadRichTextBox, fills both controls and opens on the table tab. OK saves the
 * selected tab and closes, Reset All resets both controls, and closing drops the editor, owner and
 * the controls' references.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.UI;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public class TableBordersDialog : RadForm, ITableBordersDialog
    {
        #region Fields

        TablePropertiesEditor tablePropertiesEditor;

        #endregion

        #region Initialization
        public TableBordersDialog()
        {
            this.InitializeComponent();
            this.LocalizeStrings();
        }

        /// <summary>
        /// Runs after InitializeComponent, so these texts replace the designer's literal captions;
        /// a subclass can override it.
        /// </summary>
        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_TableBordersDialog_Header");
            this.tableBordersTab.Text = LocalizationManager.GetString("Documents_TableBordersDialog_TableBorders");
            this.cellBordersTab.Text = LocalizationManager.GetString("Documents_TableBordersDialog_CellBorders");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
            this.radButtonOK.Text = LocalizationManager.GetString("Ok");
            this.radButtonResetAll.Text = LocalizationManager.GetString("ResetAll");
        }

        #endregion

        #region Implementation methods
        public void ShowDialog(TablePropertiesEditor tablePropertiesEditor, RadRichTextBox owner)
        {
            this.ShowDialogInternal(tablePropertiesEditor, owner);
        }

        void ShowDialogInternal(TablePropertiesEditor tablePropertiesEditor, RadRichTextBox owner)
        {
            this.tablePropertiesEditor = tablePropertiesEditor;

            // Taking the owner form lets StartPosition CenterParent center the dialog on the
            // editor's window.
            this.Owner = owner.ElementTree.Control.FindForm();
            this.ThemeName = owner.ElementTree.ThemeName;

            this.cellBordersControl.FillUI(this.tablePropertiesEditor);
            this.tableBordersControl.FillUI(this.tablePropertiesEditor);

            // The designer leaves the cell tab selected, so the table tab is chosen here on every
            // show.
            this.tabControl.SelectedPage = this.tableBordersTab;
            this.ShowDialog();
        }

        /// <summary>
        /// Only the control on the selected tab is saved; edits on the other tab are not applied by
        /// OK.
        /// </summary>
        void SaveChanges()
        {
            if (this.tabControl.SelectedPage == this.cellBordersTab)
            {
                this.cellBordersControl.SaveChanges();
            }
            if (this.tabControl.SelectedPage == this.tableBordersTab)
            {
                this.tableBordersControl.SaveChanges();
            }
        }

        void ResetAllValues()
        {
            this.cellBordersControl.SetAllValuesToDefault();
            this.tableBordersControl.SetAllValuesToDefault();
        }

        /// <summary>
        /// Releases the editor, owner and the controls' references after each close so nothing from
        /// the document is held between uses.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);
            this.tablePropertiesEditor = null;
            this.Owner = null;
            this.ClearReferences();
        }

        void ClearReferences()
        {
            this.cellBordersControl.ClearReferences();
            this.tableBordersControl.ClearReferences();
        }
        #endregion

        #region Events

        private void buttonOK_Click(object sender, EventArgs e)
        {
            this.SaveChanges();
            this.Close();
        }

        /// <summary>
        /// Closes without saving; this button is also the form's CancelButton with DialogResult
        /// Cancel, so Escape does the same.
        /// </summary>
        private void buttonCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void buttonResetAll_Click(object sender, EventArgs e)
        {
            this.ResetAllValues();
        }
        #endregion

        #region Designer
        private System.ComponentModel.IContainer components = null;
        private RadPageView tabControl;
        private RadPageViewPage tableBordersTab;
        private TableBordersProperties tableBordersControl;
        private RadPageViewPage cellBordersTab;
        private CellBordersProperties cellBordersControl;
        private RadButton radButtonResetAll;
        private RadButton radButtonOK;
        private RadButton radButtonCancel;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            Telerik.WinForms.Documents.Model.Border border1 = new Telerik.WinForms.Documents.Model.Border();
            Telerik.WinForms.Documents.Model.Border border2 = new Telerik.WinForms.Documents.Model.Border();
            Telerik.WinForms.Documents.Model.Border border3 = new Telerik.WinForms.Documents.Model.Border();
            Telerik.WinForms.Documents.Model.Border border4 = new Telerik.WinForms.Documents.Model.Border();
            Telerik.WinForms.Documents.Model.Border border5 = new Telerik.WinForms.Documents.Model.Border();
            Telerik.WinForms.Documents.Model.Border border6 = new Telerik.WinForms.Documents.Model.Border();
            Telerik.WinForms.Documents.Model.Border border7 = new Telerik.WinForms.Documents.Model.Border();
            Telerik.WinForms.Documents.Model.Border border8 = new Telerik.WinForms.Documents.Model.Border();
            Telerik.WinForms.Documents.Model.Border border9 = new Telerik.WinForms.Documents.Model.Border();
            Telerik.WinForms.Documents.Model.Border border10 = new Telerik.WinForms.Documents.Model.Border();
            this.tabControl = new Telerik.WinControls.UI.RadPageView();
            this.tableBordersTab = new Telerik.WinControls.UI.RadPageViewPage();
            this.tableBordersControl = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders.TableBordersProperties();
            this.cellBordersTab = new Telerik.WinControls.UI.RadPageViewPage();
            this.cellBordersControl = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders.CellBordersProperties();
            this.radButtonResetAll = new Telerik.WinControls.UI.RadButton();
            this.radButtonOK = new Telerik.WinControls.UI.RadButton();
            this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).BeginInit();
            this.tabControl.SuspendLayout();
            this.tableBordersTab.SuspendLayout();
            this.cellBordersTab.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonResetAll)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // tabControl
            // 
            this.tabControl.Controls.Add(this.tableBordersTab);
            this.tabControl.Controls.Add(this.cellBordersTab);
            this.tabControl.Location = new System.Drawing.Point(1, 2);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedPage = this.cellBordersTab;
            this.tabControl.Size = new System.Drawing.Size(563, 359);
            this.tabControl.TabIndex = 0;
            this.tabControl.Text = "Table Borders";
            ((Telerik.WinControls.UI.RadPageViewStripElement)(this.tabControl.GetChildAt(0))).StripButtons = Telerik.WinControls.UI.StripViewButtons.None;
            // 
            // tableBordersTab
            // 
            this.tableBordersTab.Controls.Add(this.tableBordersControl);
            this.tableBordersTab.ItemSize = new System.Drawing.SizeF(85F, 28F);
            this.tableBordersTab.Location = new System.Drawing.Point(10, 37);
            this.tableBordersTab.Name = "tableBordersTab";
            this.tableBordersTab.Size = new System.Drawing.Size(546, 311);
            this.tableBordersTab.Text = "Table Borders";
            // 
            // tableBordersControl
            // 
            this.tableBordersControl.BottomBorder = border1;
            this.tableBordersControl.InsideHorizontal = border2;
            this.tableBordersControl.InsideVertical = border3;
            this.tableBordersControl.LeftBorder = border4;
            this.tableBordersControl.Location = new System.Drawing.Point(0, 0);
            this.tableBordersControl.Name = "tableBordersControl";
            this.tableBordersControl.RightBorder = border5;
            this.tableBordersControl.Size = new System.Drawing.Size(548, 325);
            this.tableBordersControl.TabIndex = 0;
            this.tableBordersControl.TopBorder = border6;
            // 
            // cellBordersTab
            // 
            this.cellBordersTab.Controls.Add(this.cellBordersControl);
            this.cellBordersTab.ItemSize = new System.Drawing.SizeF(76F, 28F);
            this.cellBordersTab.Location = new System.Drawing.Point(10, 37);
            this.cellBordersTab.Name = "cellBordersTab";
            this.cellBordersTab.Size = new System.Drawing.Size(542, 311);
            this.cellBordersTab.Text = "Cell Borders";
            // 
            // cellBordersControl
            // 
            this.cellBordersControl.BottomBorder = border7;
            this.cellBordersControl.LeftBorder = border8;
            this.cellBordersControl.Location = new System.Drawing.Point(0, 0);
            this.cellBordersControl.Name = "cellBordersControl";
            this.cellBordersControl.RightBorder = border9;
            this.cellBordersControl.Size = new System.Drawing.Size(556, 316);
            this.cellBordersControl.TabIndex = 0;
            this.cellBordersControl.TopBorder = border10;
            // 
            // radButtonResetAll
            // 
            this.radButtonResetAll.Location = new System.Drawing.Point(4, 366);
            this.radButtonResetAll.Name = "radButtonResetAll";
            this.radButtonResetAll.Size = new System.Drawing.Size(80, 24);
            this.radButtonResetAll.TabIndex = 1;
            this.radButtonResetAll.Text = "&Reset All";
            this.radButtonResetAll.Click += new System.EventHandler(this.buttonResetAll_Click);
            // 
            // radButtonOK
            // 
            this.radButtonOK.Location = new System.Drawing.Point(396, 366);
            this.radButtonOK.Name = "radButtonOK";
            this.radButtonOK.Size = new System.Drawing.Size(80, 24);
            this.radButtonOK.TabIndex = 2;
            this.radButtonOK.Text = "&OK";
            this.radButtonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // radButtonCancel
            // 
            this.radButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonCancel.Location = new System.Drawing.Point(482, 366);
            this.radButtonCancel.Name = "radButtonCancel";
            this.radButtonCancel.Size = new System.Drawing.Size(80, 24);
            this.radButtonCancel.TabIndex = 3;
            this.radButtonCancel.Text = "&Cancel";
            this.radButtonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // TableBordersDialog
            // 
            this.AcceptButton = this.radButtonOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.radButtonCancel;
            this.ClientSize = new System.Drawing.Size(565, 393);
            this.Controls.Add(this.radButtonCancel);
            this.Controls.Add(this.radButtonOK);
            this.Controls.Add(this.radButtonResetAll);
            this.Controls.Add(this.tabControl);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "TableBordersDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Table Borders";
            ((System.ComponentModel.ISupportInitialize)(this.tabControl)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.tableBordersTab.ResumeLayout(false);
            this.cellBordersTab.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.radButtonResetAll)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
