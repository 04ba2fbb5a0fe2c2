namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties
{
    partial class ColumnProperties
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private Telerik.WinControls.UI.RadLabel textBlockColumnIndex;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        private TableWidthControl tableWidthControl;
        private Telerik.WinControls.UI.RadButton radButtonPreviousColumn;
        private Telerik.WinControls.UI.RadButton radButtonNextColumn;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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
            this.textBlockColumnIndex = new Telerik.WinControls.UI.RadLabel();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.tableWidthControl = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties.TableWidthControl();
            this.radButtonPreviousColumn = new Telerik.WinControls.UI.RadButton();
            this.radButtonNextColumn = new Telerik.WinControls.UI.RadButton();
            ((System.ComponentModel.ISupportInitialize)(this.textBlockColumnIndex)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonPreviousColumn)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonNextColumn)).BeginInit();
            this.SuspendLayout();
            // 
            // textBlockColumnIndex
            // 
            this.textBlockColumnIndex.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.textBlockColumnIndex.Location = new System.Drawing.Point(3, 3);
            this.textBlockColumnIndex.Name = "textBlockColumnIndex";
            this.textBlockColumnIndex.Size = new System.Drawing.Size(101, 18);
            this.textBlockColumnIndex.TabIndex = 0;
            this.textBlockColumnIndex.Text = "Column index: {0}";
            // 
            // radLabel2
            // 
            this.radLabel2.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel2.Location = new System.Drawing.Point(16, 29);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(27, 18);
            this.radLabel2.TabIndex = 0;
            this.radLabel2.Text = "Size";
            // 
            // tableWidthControl
            // 
            this.tableWidthControl.Location = new System.Drawing.Point(0, 48);
            this.tableWidthControl.Name = "tableWidthControl";
            this.tableWidthControl.Size = new System.Drawing.Size(407, 32);
            this.tableWidthControl.TabIndex = 1;
            // 
            // radButtonPreviousColumn
            // 
            this.radButtonPreviousColumn.Location = new System.Drawing.Point(3, 86);
            this.radButtonPreviousColumn.Name = "radButtonPreviousColumn";
            this.radButtonPreviousColumn.Size = new System.Drawing.Size(100, 24);
            this.radButtonPreviousColumn.TabIndex = 2;
            this.radButtonPreviousColumn.Text = "Previous Column";
            this.radButtonPreviousColumn.Click += new System.EventHandler(this.buttonPreviousColumn_Click);
            // 
            // radButtonNextColumn
            // 
            this.radButtonNextColumn.Location = new System.Drawing.Point(109, 86);
            this.radButtonNextColumn.Name = "radButtonNextColumn";
            this.radButtonNextColumn.Size = new System.Drawing.Size(100, 24);
            this.radButtonNextColumn.TabIndex = 2;
            this.radButtonNextColumn.Text = "Next Column";
            this.radButtonNextColumn.Click += new System.EventHandler(this.buttonNextColumn_Click);
            // 
            // ColumnProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.radButtonNextColumn);
            this.Controls.Add(this.radButtonPreviousColumn);
            this.Controls.Add(this.tableWidthControl);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.textBlockColumnIndex);
            this.Name = "ColumnProperties";
            this.Size = new System.Drawing.Size(405, 204);
            ((System.ComponentModel.ISupportInitialize)(this.textBlockColumnIndex)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonPreviousColumn)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonNextColumn)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
