namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    partial class PrintPreview
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radRichTextEditorPrintPreview = new Telerik.WinControls.UI.RadRichTextEditor();
            this.radCheckBoxShowPageNumbers = new Telerik.WinControls.UI.RadCheckBox();
            this.radCheckBoxRightAlign = new Telerik.WinControls.UI.RadCheckBox();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.radDropDownListTabLeader = new Telerik.WinControls.UI.RadDropDownList();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRichTextEditorPrintPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxShowPageNumbers)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxRightAlign)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListTabLeader)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel1.Location = new System.Drawing.Point(3, 3);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(77, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Print Preview";
            // 
            // radRichTextEditorPrintPreview
            // 
            this.radRichTextEditorPrintPreview.Location = new System.Drawing.Point(3, 27);
            this.radRichTextEditorPrintPreview.Name = "radRichTextEditorPrintPreview";
            this.radRichTextEditorPrintPreview.Size = new System.Drawing.Size(250, 120);
            this.radRichTextEditorPrintPreview.TabIndex = 1;
            this.radRichTextEditorPrintPreview.Text = "radRichTextEditor1";
            // 
            // radCheckBoxShowPageNumbers
            // 
            this.radCheckBoxShowPageNumbers.Location = new System.Drawing.Point(3, 153);
            this.radCheckBoxShowPageNumbers.Name = "radCheckBoxShowPageNumbers";
            this.radCheckBoxShowPageNumbers.Size = new System.Drawing.Size(123, 18);
            this.radCheckBoxShowPageNumbers.TabIndex = 2;
            this.radCheckBoxShowPageNumbers.Text = "Show page numbers";
            this.radCheckBoxShowPageNumbers.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radCheckBoxShowPageNumbers_ToggleStateChanged);
            // 
            // radCheckBoxRightAlign
            // 
            this.radCheckBoxRightAlign.Enabled = false;
            this.radCheckBoxRightAlign.Location = new System.Drawing.Point(3, 177);
            this.radCheckBoxRightAlign.Name = "radCheckBoxRightAlign";
            this.radCheckBoxRightAlign.Size = new System.Drawing.Size(149, 18);
            this.radCheckBoxRightAlign.TabIndex = 2;
            this.radCheckBoxRightAlign.Text = "Right align page numbers";
            this.radCheckBoxRightAlign.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radCheckBoxRightAlign_ToggleStateChanged);
            // 
            // radLabel2
            // 
            this.radLabel2.Location = new System.Drawing.Point(3, 201);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(64, 18);
            this.radLabel2.TabIndex = 3;
            this.radLabel2.Text = "Tab Leader:";
            // 
            // radDropDownListTabLeader
            // 
            this.radDropDownListTabLeader.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListTabLeader.Location = new System.Drawing.Point(73, 201);
            this.radDropDownListTabLeader.Name = "radDropDownListTabLeader";
            this.radDropDownListTabLeader.Size = new System.Drawing.Size(180, 20);
            this.radDropDownListTabLeader.TabIndex = 4;
            this.radDropDownListTabLeader.SelectedValueChanged += new System.EventHandler(this.radDropDownListTabLeader_SelectedValueChanged);
            // 
            // PrintPreview
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.radDropDownListTabLeader);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.radCheckBoxRightAlign);
            this.Controls.Add(this.radCheckBoxShowPageNumbers);
            this.Controls.Add(this.radRichTextEditorPrintPreview);
            this.Controls.Add(this.radLabel1);
            this.Name = "PrintPreview";
            this.Size = new System.Drawing.Size(256, 226);
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRichTextEditorPrintPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxShowPageNumbers)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxRightAlign)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListTabLeader)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private Telerik.WinControls.UI.RadLabel radLabel1;
        private Telerik.WinControls.UI.RadRichTextEditor radRichTextEditorPrintPreview;
        private Telerik.WinControls.UI.RadCheckBox radCheckBoxShowPageNumbers;
        private Telerik.WinControls.UI.RadCheckBox radCheckBoxRightAlign;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListTabLeader;
    }
}
