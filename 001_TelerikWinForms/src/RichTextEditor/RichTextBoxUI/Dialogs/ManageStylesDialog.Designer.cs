namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    using Telerik.WinControls.UI;
    using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.Styles;

    public partial class ManageStylesDialog
    {
        /// <summary>
        /// Gets required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        private StyleListView radListViewStyleDefinitions;
        private RadButton radButtonNew;
        private RadCheckBox radCheckBoxShowPreview;
        private RadRichTextEditor snapshotRichTextBox;

        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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
            this.radListViewStyleDefinitions = new StyleListView();
            this.radButtonNew = new Telerik.WinControls.UI.RadButton();
            this.radCheckBoxShowPreview = new Telerik.WinControls.UI.RadCheckBox();
            this.snapshotRichTextBox = new Telerik.WinControls.UI.RadRichTextEditor();
            ((System.ComponentModel.ISupportInitialize)(this.radListViewStyleDefinitions)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonNew)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxShowPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.snapshotRichTextBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // radListViewStyleDefinitions
            // 
            this.radListViewStyleDefinitions.AllowEdit = false;
            this.radListViewStyleDefinitions.Location = new System.Drawing.Point(13, 13);
            this.radListViewStyleDefinitions.Name = "radListViewStyleDefinitions";
            this.radListViewStyleDefinitions.Size = new System.Drawing.Size(230, 490);
            this.radListViewStyleDefinitions.TabIndex = 0;
            this.radListViewStyleDefinitions.Text = "radListView1";
            // 
            // radButtonNew
            // 
            this.radButtonNew.Location = new System.Drawing.Point(163, 533);
            this.radButtonNew.Name = "radButtonNew";
            this.radButtonNew.Size = new System.Drawing.Size(80, 22);
            this.radButtonNew.TabIndex = 1;
            this.radButtonNew.Text = "New";
            this.radButtonNew.Click += new System.EventHandler(this.radButtonNew_Click);
            // 
            // radCheckBoxShowPreview
            // 
            this.radCheckBoxShowPreview.Location = new System.Drawing.Point(13, 509);
            this.radCheckBoxShowPreview.Name = "radCheckBoxShowPreview";
            this.radCheckBoxShowPreview.Size = new System.Drawing.Size(89, 18);
            this.radCheckBoxShowPreview.TabIndex = 2;
            this.radCheckBoxShowPreview.Text = "Show preview";
            this.radCheckBoxShowPreview.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radCheckBoxShowPreview_ToggleStateChanged);
            // 
            // snapshotRichTextBox
            // 
            this.snapshotRichTextBox.Location = new System.Drawing.Point(12, 12);
            this.snapshotRichTextBox.Name = "snapshotRichTextBox";
            this.snapshotRichTextBox.Size = new System.Drawing.Size(200, 200);
            this.snapshotRichTextBox.TabIndex = 3;
            this.snapshotRichTextBox.Text = "radRichTextEditor1";
            // 
            // ManageStylesDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(255, 567);
            this.Controls.Add(this.radListViewStyleDefinitions);
            this.Controls.Add(this.snapshotRichTextBox);
            this.Controls.Add(this.radCheckBoxShowPreview);
            this.Controls.Add(this.radButtonNew);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "ManageStylesDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Styles";
            ((System.ComponentModel.ISupportInitialize)(this.radListViewStyleDefinitions)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonNew)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxShowPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.snapshotRichTextBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
