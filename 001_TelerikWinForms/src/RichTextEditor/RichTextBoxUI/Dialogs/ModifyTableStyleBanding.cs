/*
 * Shows a modal form where the user picks how many rows make a row band and how many columns make
 * a column band, each from 0 to 3. A caller passes a context to ShowDialogInternal, which stores
 * the current sizes and the callback in fields, makes the editor's form the owner, preselects the
 * matching entries and blocks in ShowDialog. OK reads both selections, hands them to the callback
 * as column size then row size, and closes. Cancel closes without calling back.
 */
using System;
using System.Collections.Generic;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>
    /// This class defines the banding modification dialog box.
    /// </summary>
    public class ModifyTableStyleBanding : Telerik.WinControls.UI.RadForm
    {
        #region Fields

        /// <summary>
        /// Start with the sizes from the context and are overwritten in the OK handler only when
        /// the selected item is bound to a BandingInfo; otherwise the incoming value is passed back
        /// unchanged.
        /// </summary>
        private int columnBandingSize;
        private int rowBandingSize;
        /// <summary>
        /// Receives the column band size first and the row band size second.
        /// </summary>
        private Action<int, int> callback;
        private List<BandingInfo> bandingInfoCollection;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the ModifyTableStyleBanding class.
        /// </summary>
        public ModifyTableStyleBanding()
        {
            this.InitializeComponent();

            // One list of entries feeds both drop-downs, each bound to its own copy so their
            // selections stay independent. Entry 0 shows the localized "no banding"
            // text, and entries 1 to 3 show plain digits for that band size.
            this.bandingInfoCollection = new List<BandingInfo>();
            this.bandingInfoCollection.Add(new BandingInfo(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_NoBandingValue"), 0));
            this.bandingInfoCollection.Add(new BandingInfo("1", 1));
            this.bandingInfoCollection.Add(new BandingInfo("2", 2));
            this.bandingInfoCollection.Add(new BandingInfo("3", 3));

            this.radDropDownListRows.DisplayMember = "Description";
            this.radDropDownListRows.ValueMember = "Size";
            this.radDropDownListRows.DataSource = this.bandingInfoCollection;

            this.radDropDownListColumns.DisplayMember = "Description";
            this.radDropDownListColumns.ValueMember = "Size";
            this.radDropDownListColumns.DataSource = new List<BandingInfo>(this.bandingInfoCollection);

            // Runs after InitializeComponent so the localized texts replace the English texts the
            // designer code assigned.
            this.LocalizeStrings();
        }

        #endregion

        #region Methods

        private void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_Banding");
            radLabelRows.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_NumberOfRowsInRowBand");
            radLabelColumns.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_NumberOfColumnsInColumnBand");
            radButtonOK.Text = LocalizationManager.GetString("Ok");
            radButtonCancel.Text = LocalizationManager.GetString("Cancel");
        }
        internal void ShowDialogInternal(ModifyTableStyleBandingContext context)
        {
            this.columnBandingSize = context.ColumnBandSize;
            this.rowBandingSize = context.RowBandSize;
            this.callback = context.Callback;
            // Makes the form hosting the editor the owner, so the CenterParent start position
            // places the dialog over it.
            this.Owner = context.Owner.ElementTree.Control.FindForm();

            // Selects the first entry whose Size equals the incoming size; a size with no entry,
            // such as 5, matches nothing and leaves the selection as it was.
            foreach (Telerik.WinControls.UI.RadListDataItem item in this.radDropDownListColumns.Items)
            {
                if (((BandingInfo)item.DataBoundItem).Size == this.columnBandingSize)
                {
                    this.radDropDownListColumns.SelectedItem = item;
                    break;
                }
            }

            foreach (Telerik.WinControls.UI.RadListDataItem item in this.radDropDownListRows.Items)
            {
                if (((BandingInfo)item.DataBoundItem).Size == this.rowBandingSize)
                {
                    this.radDropDownListRows.SelectedItem = item;
                    break;
                }
            }

            // Blocks until one of the button handlers calls Close.
            this.ShowDialog();
        }
        #endregion

        #region Events' handlers

        private void radButtonOK_Click(object sender, EventArgs e)
        {
            // For example, "no banding" for columns and "2" for rows gives columnBandingSize 0 and
            // rowBandingSize 2, so the callback receives (0, 2).
            BandingInfo columnsBandingInfo = this.radDropDownListColumns.SelectedItem.DataBoundItem as BandingInfo;
            if (columnsBandingInfo != null)
            {
                this.columnBandingSize = columnsBandingInfo.Size;
            }

            BandingInfo rowBandingInfo = this.radDropDownListRows.SelectedItem.DataBoundItem as BandingInfo;
            if (rowBandingInfo != null)
            {
                this.rowBandingSize = rowBandingInfo.Size;
            }

            // The argument order, columns then rows, must match what the caller's callback
            // expects.
            this.callback(this.columnBandingSize, this.rowBandingSize);

            this.Close();
        }

        private void radButtonCancel_Click(object sender, EventArgs e)
        {
            // The callback is not invoked, so the caller receives no values from a cancelled
            // dialog.
            this.Close();
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private Telerik.WinControls.UI.RadLabel radLabelRows;
        private Telerik.WinControls.UI.RadLabel radLabelColumns;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListRows;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListColumns;
        private Telerik.WinControls.UI.RadButton radButtonCancel;
        private Telerik.WinControls.UI.RadButton radButtonOK;

        /// <summary>
        /// Dispose the object
        /// </summary>
        /// <param name="disposing">True to release managed resources as well.</param>
        protected override void Dispose(bool disposing)
        {
            // Designer-created components are released only on an explicit dispose, not from a
            // finalizer.
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.radLabelRows = new Telerik.WinControls.UI.RadLabel();
            this.radLabelColumns = new Telerik.WinControls.UI.RadLabel();
            this.radDropDownListRows = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListColumns = new Telerik.WinControls.UI.RadDropDownList();
            this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
            this.radButtonOK = new Telerik.WinControls.UI.RadButton();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelRows)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelColumns)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListRows)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListColumns)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabelRows
            // 
            this.radLabelRows.Location = new System.Drawing.Point(13, 12);
            this.radLabelRows.Name = "radLabelRows";
            this.radLabelRows.Size = new System.Drawing.Size(152, 18);
            this.radLabelRows.TabIndex = 0;
            this.radLabelRows.Text = "Number of rows in row band:";
            // 
            // radLabelColumns
            // 
            this.radLabelColumns.Location = new System.Drawing.Point(13, 37);
            this.radLabelColumns.Name = "radLabelColumns";
            this.radLabelColumns.Size = new System.Drawing.Size(189, 18);
            this.radLabelColumns.TabIndex = 0;
            this.radLabelColumns.Text = "Number of columns in column band:";
            // 
            // radDropDownListRows
            // 
            this.radDropDownListRows.Location = new System.Drawing.Point(207, 12);
            this.radDropDownListRows.Name = "radDropDownListRows";
            this.radDropDownListRows.Size = new System.Drawing.Size(125, 20);
            this.radDropDownListRows.TabIndex = 1;
            this.radDropDownListRows.Text = "radDropDownList1";
            // 
            // radDropDownListColumns
            // 
            this.radDropDownListColumns.Location = new System.Drawing.Point(207, 37);
            this.radDropDownListColumns.Name = "radDropDownListColumns";
            this.radDropDownListColumns.Size = new System.Drawing.Size(125, 20);
            this.radDropDownListColumns.TabIndex = 1;
            this.radDropDownListColumns.Text = "radDropDownList1";
            // 
            // radButtonCancel
            // 
            this.radButtonCancel.Location = new System.Drawing.Point(252, 75);
            this.radButtonCancel.Name = "radButtonCancel";
            this.radButtonCancel.Size = new System.Drawing.Size(80, 22);
            this.radButtonCancel.TabIndex = 2;
            this.radButtonCancel.Text = "Cancel";
            this.radButtonCancel.Click += new System.EventHandler(this.radButtonCancel_Click);
            // 
            // radButtonOK
            // 
            this.radButtonOK.Location = new System.Drawing.Point(166, 75);
            this.radButtonOK.Name = "radButtonOK";
            this.radButtonOK.Size = new System.Drawing.Size(80, 22);
            this.radButtonOK.TabIndex = 2;
            this.radButtonOK.Text = "OK";
            this.radButtonOK.Click += new System.EventHandler(this.radButtonOK_Click);
            // 
            // ModifyTableStyleBanding
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(344, 108);
            this.Controls.Add(this.radButtonOK);
            this.Controls.Add(this.radButtonCancel);
            this.Controls.Add(this.radDropDownListColumns);
            this.Controls.Add(this.radDropDownListRows);
            this.Controls.Add(this.radLabelColumns);
            this.Controls.Add(this.radLabelRows);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "ModifyTableStyleBanding";
            this.RootElement.ApplyShapeToControl = true;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Banding";
            ((System.ComponentModel.ISupportInitialize)(this.radLabelRows)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelColumns)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListRows)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListColumns)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
