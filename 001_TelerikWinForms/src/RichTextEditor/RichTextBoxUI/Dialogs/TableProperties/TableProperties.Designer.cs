namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties
{
    partial class TableProperties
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
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel3 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel4 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel5 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel6 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel7 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel9 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel10 = new Telerik.WinControls.UI.RadLabel();
            this.tableWidthControl = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties.TableWidthControl();
            this.alignLeftButton = new Telerik.WinControls.UI.RadToggleButton();
            this.alignCenterButton = new Telerik.WinControls.UI.RadToggleButton();
            this.alignRightButton = new Telerik.WinControls.UI.RadToggleButton();
            this.tableIndent = new Telerik.WinControls.UI.RadSpinEditor();
            this.tableCellDefaultPaddingPicker = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties.TableAndCellSizePicker();
            this.numCellSpacing = new Telerik.WinControls.UI.RadSpinEditor();
            this.radioButtonLeftToRight = new Telerik.WinControls.UI.RadRadioButton();
            this.radioButtonRightToLeft = new Telerik.WinControls.UI.RadRadioButton();
            this.radLabel8 = new Telerik.WinControls.UI.RadLabel();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel7)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel9)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel10)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.alignLeftButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.alignCenterButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.alignRightButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.tableIndent)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCellSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radioButtonLeftToRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radioButtonRightToLeft)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel8)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel1.Location = new System.Drawing.Point(7, 10);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(27, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Size";
            // 
            // radLabel2
            // 
            this.radLabel2.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel2.Location = new System.Drawing.Point(7, 76);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(62, 18);
            this.radLabel2.TabIndex = 0;
            this.radLabel2.Text = "Alignment";
            // 
            // radLabel3
            // 
            this.radLabel3.AutoSize = false;
            this.radLabel3.Location = new System.Drawing.Point(20, 169);
            this.radLabel3.Name = "radLabel3";
            this.radLabel3.Size = new System.Drawing.Size(60, 25);
            this.radLabel3.TabIndex = 0;
            this.radLabel3.Text = "Left";
            this.radLabel3.TextAlignment = System.Drawing.ContentAlignment.TopCenter;
            this.radLabel3.TextWrap = false;
            // 
            // radLabel4
            // 
            this.radLabel4.AutoSize = false;
            this.radLabel4.Location = new System.Drawing.Point(96, 169);
            this.radLabel4.Name = "radLabel4";
            this.radLabel4.Size = new System.Drawing.Size(60, 25);
            this.radLabel4.TabIndex = 0;
            this.radLabel4.Text = "Center";
            this.radLabel4.TextAlignment = System.Drawing.ContentAlignment.TopCenter;
            this.radLabel4.TextWrap = false;
            // 
            // radLabel5
            // 
            this.radLabel5.AutoSize = false;
            this.radLabel5.Location = new System.Drawing.Point(171, 169);
            this.radLabel5.Name = "radLabel5";
            this.radLabel5.Size = new System.Drawing.Size(60, 25);
            this.radLabel5.TabIndex = 0;
            this.radLabel5.Text = "Right";
            this.radLabel5.TextAlignment = System.Drawing.ContentAlignment.TopCenter;
            this.radLabel5.TextWrap = false;
            // 
            // radLabel6
            // 
            this.radLabel6.Location = new System.Drawing.Point(251, 110);
            this.radLabel6.Name = "radLabel6";
            this.radLabel6.Size = new System.Drawing.Size(41, 18);
            this.radLabel6.TabIndex = 0;
            this.radLabel6.Text = "Indent:";
            // 
            // radLabel7
            // 
            this.radLabel7.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel7.Location = new System.Drawing.Point(7, 200);
            this.radLabel7.Name = "radLabel7";
            this.radLabel7.Size = new System.Drawing.Size(119, 18);
            this.radLabel7.TabIndex = 0;
            this.radLabel7.Text = "Default cell paddings";
            // 
            // radLabel9
            // 
            this.radLabel9.Location = new System.Drawing.Point(20, 316);
            this.radLabel9.Name = "radLabel9";
            this.radLabel9.Size = new System.Drawing.Size(119, 18);
            this.radLabel9.TabIndex = 0;
            this.radLabel9.Text = "Spacing between cells:";
            // 
            // radLabel10
            // 
            this.radLabel10.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel10.Location = new System.Drawing.Point(7, 355);
            this.radLabel10.Name = "radLabel10";
            this.radLabel10.Size = new System.Drawing.Size(86, 18);
            this.radLabel10.TabIndex = 0;
            this.radLabel10.Text = "Table direction";
            // 
            // tableWidthControl
            // 
            this.tableWidthControl.Location = new System.Drawing.Point(3, 34);
            this.tableWidthControl.Name = "tableWidthControl";
            this.tableWidthControl.Size = new System.Drawing.Size(407, 32);
            this.tableWidthControl.TabIndex = 1;
            // 
            // alignLeftButton
            // 
            this.alignLeftButton.Image = global::Telerik.WinControls.UI.Properties.Resources.LeftTableAlignment54;
            this.alignLeftButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.alignLeftButton.Location = new System.Drawing.Point(20, 103);
            this.alignLeftButton.Name = "alignLeftButton";
            this.alignLeftButton.Size = new System.Drawing.Size(60, 60);
            this.alignLeftButton.TabIndex = 2;
            this.alignLeftButton.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.alignmentButton_ToggleStateChanged);
            this.alignLeftButton.Click += new System.EventHandler(this.AlignmentRadToggleButton_PreviewClick);
            // 
            // alignCenterButton
            // 
            this.alignCenterButton.Image = global::Telerik.WinControls.UI.Properties.Resources.CenterTableAlignment54;
            this.alignCenterButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.alignCenterButton.Location = new System.Drawing.Point(96, 103);
            this.alignCenterButton.Name = "alignCenterButton";
            this.alignCenterButton.Size = new System.Drawing.Size(60, 60);
            this.alignCenterButton.TabIndex = 2;
            this.alignCenterButton.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.alignmentButton_ToggleStateChanged);
            this.alignCenterButton.Click += new System.EventHandler(this.AlignmentRadToggleButton_PreviewClick);
            // 
            // alignRightButton
            // 
            this.alignRightButton.Image = global::Telerik.WinControls.UI.Properties.Resources.RightTableAlignment54;
            this.alignRightButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.alignRightButton.Location = new System.Drawing.Point(171, 103);
            this.alignRightButton.Name = "alignRightButton";
            this.alignRightButton.Size = new System.Drawing.Size(60, 60);
            this.alignRightButton.TabIndex = 2;
            this.alignRightButton.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.alignmentButton_ToggleStateChanged);
            this.alignRightButton.Click += new System.EventHandler(this.AlignmentRadToggleButton_PreviewClick);
            // 
            // tableIndent
            // 
            this.tableIndent.Location = new System.Drawing.Point(253, 127);
            this.tableIndent.Name = "tableIndent";
            this.tableIndent.Size = new System.Drawing.Size(64, 20);
            this.tableIndent.TabIndex = 0;
            this.tableIndent.TabStop = false;
            this.tableIndent.TextAlignment = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // tableCellDefaultPaddingPicker
            // 
            this.tableCellDefaultPaddingPicker.BottomPadding = 0;
            this.tableCellDefaultPaddingPicker.LeftPadding = 0;
            this.tableCellDefaultPaddingPicker.Location = new System.Drawing.Point(14, 224);
            this.tableCellDefaultPaddingPicker.Name = "tableCellDefaultPaddingPicker";
            this.tableCellDefaultPaddingPicker.RightPadding = 0;
            this.tableCellDefaultPaddingPicker.Size = new System.Drawing.Size(380, 49);
            this.tableCellDefaultPaddingPicker.TabIndex = 3;
            this.tableCellDefaultPaddingPicker.TopPadding = 0;
            // 
            // numCellSpacing
            // 
            this.numCellSpacing.Location = new System.Drawing.Point(148, 316);
            this.numCellSpacing.Name = "numCellSpacing";
            this.numCellSpacing.Size = new System.Drawing.Size(66, 20);
            this.numCellSpacing.TabIndex = 0;
            this.numCellSpacing.TabStop = false;
            this.numCellSpacing.TextAlignment = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // radioButtonLeftToRight
            // 
            this.radioButtonLeftToRight.Location = new System.Drawing.Point(20, 379);
            this.radioButtonLeftToRight.Name = "radioButtonLeftToRight";
            this.radioButtonLeftToRight.Size = new System.Drawing.Size(82, 18);
            this.radioButtonLeftToRight.TabIndex = 4;
            this.radioButtonLeftToRight.Text = "Left-to-right";
            this.radioButtonLeftToRight.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radioButton_ToggleStateChanged);
            // 
            // radioButtonRightToLeft
            // 
            this.radioButtonRightToLeft.Location = new System.Drawing.Point(132, 379);
            this.radioButtonRightToLeft.Name = "radioButtonRightToLeft";
            this.radioButtonRightToLeft.Size = new System.Drawing.Size(82, 18);
            this.radioButtonRightToLeft.TabIndex = 4;
            this.radioButtonRightToLeft.Text = "Right-to-left";
            this.radioButtonRightToLeft.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radioButton_ToggleStateChanged);
            // 
            // radLabel8
            // 
            this.radLabel8.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel8.Location = new System.Drawing.Point(7, 289);
            this.radLabel8.Name = "radLabel8";
            this.radLabel8.Size = new System.Drawing.Size(110, 18);
            this.radLabel8.TabIndex = 0;
            this.radLabel8.Text = "Default cell spacing";
            // 
            // TableProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.radioButtonRightToLeft);
            this.Controls.Add(this.radioButtonLeftToRight);
            this.Controls.Add(this.tableCellDefaultPaddingPicker);
            this.Controls.Add(this.numCellSpacing);
            this.Controls.Add(this.tableIndent);
            this.Controls.Add(this.alignRightButton);
            this.Controls.Add(this.alignCenterButton);
            this.Controls.Add(this.alignLeftButton);
            this.Controls.Add(this.tableWidthControl);
            this.Controls.Add(this.radLabel10);
            this.Controls.Add(this.radLabel8);
            this.Controls.Add(this.radLabel9);
            this.Controls.Add(this.radLabel7);
            this.Controls.Add(this.radLabel6);
            this.Controls.Add(this.radLabel5);
            this.Controls.Add(this.radLabel4);
            this.Controls.Add(this.radLabel3);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.radLabel1);
            this.Name = "TableProperties";
            this.Size = new System.Drawing.Size(410, 407);
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel7)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel9)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel10)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.alignLeftButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.alignCenterButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.alignRightButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.tableIndent)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCellSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radioButtonLeftToRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radioButtonRightToLeft)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel8)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private Telerik.WinControls.UI.RadLabel radLabel1;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        private Telerik.WinControls.UI.RadLabel radLabel3;
        private Telerik.WinControls.UI.RadLabel radLabel4;
        private Telerik.WinControls.UI.RadLabel radLabel5;
        private Telerik.WinControls.UI.RadLabel radLabel6;
        private Telerik.WinControls.UI.RadLabel radLabel7;
        private Telerik.WinControls.UI.RadLabel radLabel9;
        private Telerik.WinControls.UI.RadLabel radLabel10;
        private TableWidthControl tableWidthControl;
        private Telerik.WinControls.UI.RadToggleButton alignLeftButton;
        private Telerik.WinControls.UI.RadToggleButton alignCenterButton;
        private Telerik.WinControls.UI.RadToggleButton alignRightButton;
        private Telerik.WinControls.UI.RadSpinEditor tableIndent;
        private TableAndCellSizePicker tableCellDefaultPaddingPicker;
        private Telerik.WinControls.UI.RadSpinEditor numCellSpacing;
        private Telerik.WinControls.UI.RadRadioButton radioButtonLeftToRight;
        private Telerik.WinControls.UI.RadRadioButton radioButtonRightToLeft;
        private Telerik.WinControls.UI.RadLabel radLabel8;
    }
}
