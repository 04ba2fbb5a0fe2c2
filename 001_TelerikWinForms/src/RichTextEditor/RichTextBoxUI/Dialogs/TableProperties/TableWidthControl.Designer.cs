namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties
{
    partial class TableWidthControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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
            this.checkBoxPreferredWidth = new Telerik.WinControls.UI.RadCheckBox();
            this.numericUpDownWidth = new Telerik.WinControls.UI.RadSpinEditor();
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.comboBoxMeasureIn = new Telerik.WinControls.UI.RadDropDownList();
            ((System.ComponentModel.ISupportInitialize)(this.checkBoxPreferredWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.comboBoxMeasureIn)).BeginInit();
            this.SuspendLayout();
            // 
            // checkBoxPreferredWidth
            // 
            this.checkBoxPreferredWidth.Location = new System.Drawing.Point(15, 6);
            this.checkBoxPreferredWidth.Name = "checkBoxPreferredWidth";
            this.checkBoxPreferredWidth.Size = new System.Drawing.Size(96, 18);
            this.checkBoxPreferredWidth.TabIndex = 0;
            this.checkBoxPreferredWidth.Text = "Prefered width:";
            this.checkBoxPreferredWidth.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.checkBoxPreferredWidth_ToggleStateChanged);
            // 
            // numericUpDownWidth
            // 
            this.numericUpDownWidth.Enabled = false;
            this.numericUpDownWidth.Location = new System.Drawing.Point(126, 6);
            this.numericUpDownWidth.Name = "numericUpDownWidth";
            this.numericUpDownWidth.Size = new System.Drawing.Size(76, 20);
            this.numericUpDownWidth.TabIndex = 1;
            this.numericUpDownWidth.TabStop = false;
            this.numericUpDownWidth.TextAlignment = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // radLabel1
            // 
            this.radLabel1.Location = new System.Drawing.Point(227, 6);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(64, 18);
            this.radLabel1.TabIndex = 2;
            this.radLabel1.Text = "Measure in:";
            // 
            // comboBoxMeasureIn
            // 
            this.comboBoxMeasureIn.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.comboBoxMeasureIn.Enabled = false;
            this.comboBoxMeasureIn.Location = new System.Drawing.Point(307, 6);
            this.comboBoxMeasureIn.Name = "comboBoxMeasureIn";
            this.comboBoxMeasureIn.Size = new System.Drawing.Size(90, 20);
            this.comboBoxMeasureIn.TabIndex = 3;
            this.comboBoxMeasureIn.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.comboBoxMeasureIn_SelectionChanged);
            // 
            // TableWidthControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.comboBoxMeasureIn);
            this.Controls.Add(this.radLabel1);
            this.Controls.Add(this.numericUpDownWidth);
            this.Controls.Add(this.checkBoxPreferredWidth);
            this.Name = "TableWidthControl";
            this.Size = new System.Drawing.Size(407, 32);
            ((System.ComponentModel.ISupportInitialize)(this.checkBoxPreferredWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.comboBoxMeasureIn)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private Telerik.WinControls.UI.RadCheckBox checkBoxPreferredWidth;
        private Telerik.WinControls.UI.RadSpinEditor numericUpDownWidth;
        private Telerik.WinControls.UI.RadLabel radLabel1;
        private Telerik.WinControls.UI.RadDropDownList comboBoxMeasureIn;
    }
}
