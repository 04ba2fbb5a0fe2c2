namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties
{
    partial class TableAndCellSizePicker
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private Telerik.WinControls.UI.RadLabel radLabel1;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        private Telerik.WinControls.UI.RadLabel radLabel3;
        private Telerik.WinControls.UI.RadLabel radLabel4;
        private Telerik.WinControls.UI.RadSpinEditor topPaddingSelector;
        private Telerik.WinControls.UI.RadSpinEditor bottomPaddingSelector;
        private Telerik.WinControls.UI.RadSpinEditor leftPaddingSelector;
        private Telerik.WinControls.UI.RadSpinEditor rightPaddingSelector;
        private Telerik.WinControls.UI.RadCheckBox radCheckBoxSameForAllSides;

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
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel3 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel4 = new Telerik.WinControls.UI.RadLabel();
            this.topPaddingSelector = new Telerik.WinControls.UI.RadSpinEditor();
            this.bottomPaddingSelector = new Telerik.WinControls.UI.RadSpinEditor();
            this.leftPaddingSelector = new Telerik.WinControls.UI.RadSpinEditor();
            this.rightPaddingSelector = new Telerik.WinControls.UI.RadSpinEditor();
            this.radCheckBoxSameForAllSides = new Telerik.WinControls.UI.RadCheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.topPaddingSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bottomPaddingSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.leftPaddingSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.rightPaddingSelector)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxSameForAllSides)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Location = new System.Drawing.Point(3, 3);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(28, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Top:";
            // 
            // radLabel2
            // 
            this.radLabel2.Location = new System.Drawing.Point(3, 27);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(46, 18);
            this.radLabel2.TabIndex = 0;
            this.radLabel2.Text = "Bottom:";
            // 
            // radLabel3
            // 
            this.radLabel3.Location = new System.Drawing.Point(144, 3);
            this.radLabel3.Name = "radLabel3";
            this.radLabel3.Size = new System.Drawing.Size(27, 18);
            this.radLabel3.TabIndex = 0;
            this.radLabel3.Text = "Left:";
            // 
            // radLabel4
            // 
            this.radLabel4.Location = new System.Drawing.Point(144, 26);
            this.radLabel4.Name = "radLabel4";
            this.radLabel4.Size = new System.Drawing.Size(35, 18);
            this.radLabel4.TabIndex = 0;
            this.radLabel4.Text = "Right:";
            // 
            // topPaddingSelector
            // 
            this.topPaddingSelector.Location = new System.Drawing.Point(62, 1);
            this.topPaddingSelector.Name = "topPaddingSelector";
            this.topPaddingSelector.Size = new System.Drawing.Size(66, 20);
            this.topPaddingSelector.TabIndex = 0;
            this.topPaddingSelector.TabStop = false;
            this.topPaddingSelector.TextAlignment = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // bottomPaddingSelector
            // 
            this.bottomPaddingSelector.Location = new System.Drawing.Point(62, 25);
            this.bottomPaddingSelector.Name = "bottomPaddingSelector";
            this.bottomPaddingSelector.Size = new System.Drawing.Size(66, 20);
            this.bottomPaddingSelector.TabIndex = 0;
            this.bottomPaddingSelector.TabStop = false;
            this.bottomPaddingSelector.TextAlignment = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // leftPaddingSelector
            // 
            this.leftPaddingSelector.Location = new System.Drawing.Point(191, 1);
            this.leftPaddingSelector.Name = "leftPaddingSelector";
            this.leftPaddingSelector.Size = new System.Drawing.Size(66, 20);
            this.leftPaddingSelector.TabIndex = 0;
            this.leftPaddingSelector.TabStop = false;
            this.leftPaddingSelector.TextAlignment = System.Windows.Forms.HorizontalAlignment.Right;
            this.leftPaddingSelector.ValueChanged += new System.EventHandler(this.leftPaddingSelector_ValueChanged);
            // 
            // rightPaddingSelector
            // 
            this.rightPaddingSelector.Location = new System.Drawing.Point(191, 25);
            this.rightPaddingSelector.Name = "rightPaddingSelector";
            this.rightPaddingSelector.Size = new System.Drawing.Size(66, 20);
            this.rightPaddingSelector.TabIndex = 0;
            this.rightPaddingSelector.TabStop = false;
            this.rightPaddingSelector.TextAlignment = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // radCheckBoxSameForAllSides
            // 
            this.radCheckBoxSameForAllSides.Location = new System.Drawing.Point(264, 3);
            this.radCheckBoxSameForAllSides.Name = "radCheckBoxSameForAllSides";
            this.radCheckBoxSameForAllSides.Size = new System.Drawing.Size(107, 18);
            this.radCheckBoxSameForAllSides.TabIndex = 1;
            this.radCheckBoxSameForAllSides.Text = "Same for all sides";
            this.radCheckBoxSameForAllSides.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radCheckBoxSameForAllSides_ToggleStateChanged);
            // 
            // TableAndCellSizePicker
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.radCheckBoxSameForAllSides);
            this.Controls.Add(this.topPaddingSelector);
            this.Controls.Add(this.rightPaddingSelector);
            this.Controls.Add(this.leftPaddingSelector);
            this.Controls.Add(this.bottomPaddingSelector);
            this.Controls.Add(this.radLabel4);
            this.Controls.Add(this.radLabel3);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.radLabel1);
            this.Name = "TableAndCellSizePicker";
            this.Size = new System.Drawing.Size(380, 49);
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.topPaddingSelector)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bottomPaddingSelector)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.leftPaddingSelector)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.rightPaddingSelector)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxSameForAllSides)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
