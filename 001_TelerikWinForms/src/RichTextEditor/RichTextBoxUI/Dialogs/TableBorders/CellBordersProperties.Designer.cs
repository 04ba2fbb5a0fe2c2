using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinControls;
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders
{
    partial class CellBordersProperties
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
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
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
            this.radSeparator1 = new Telerik.WinControls.UI.RadSeparator();
            this.radSeparator2 = new Telerik.WinControls.UI.RadSeparator();
            this.radSeparator3 = new Telerik.WinControls.UI.RadSeparator();
            this.radSeparator4 = new Telerik.WinControls.UI.RadSeparator();
            this.radLabelNone = new Telerik.WinControls.UI.RadLabel();
            this.radLabelBox = new Telerik.WinControls.UI.RadLabel();
            this.radLabelCustom = new Telerik.WinControls.UI.RadLabel();
            this.btnRight = new Telerik.WinControls.UI.RadToggleButton();
            this.btnLeft = new Telerik.WinControls.UI.RadToggleButton();
            this.btnBottom = new Telerik.WinControls.UI.RadToggleButton();
            this.btnTop = new Telerik.WinControls.UI.RadToggleButton();
            this.btnCustomBorder = new Telerik.WinControls.UI.RadToggleButton();
            this.btnBoxBorder = new Telerik.WinControls.UI.RadToggleButton();
            this.btnNoneBorder = new Telerik.WinControls.UI.RadToggleButton();
            this.richTextPreview = new Telerik.WinControls.UI.RadRichTextEditor();
            this.borderSelector = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders.TableBorderSelector();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelNone)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelCustom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnLeft)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnCustomBorder)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnBoxBorder)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnNoneBorder)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.richTextPreview)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel1.Location = new System.Drawing.Point(3, 3);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(53, 18);
            this.radLabel1.TabIndex = 1;
            this.radLabel1.Text = "Settings:";
            // 
            // radLabel2
            // 
            this.radLabel2.AutoSize = false;
            this.radLabel2.Font = new System.Drawing.Font("Segoe UI", 7.75F);
            this.radLabel2.Location = new System.Drawing.Point(360, 19);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(150, 32);
            this.radLabel2.TabIndex = 4;
            this.radLabel2.Text = "Click on the image or use the buttons to apply borders";
            this.radLabel2.TextAlignment = System.Drawing.ContentAlignment.TopCenter;
            // 
            // radSeparator1
            // 
            this.radSeparator1.Location = new System.Drawing.Point(347, 57);
            this.radSeparator1.Name = "radSeparator1";
            this.radSeparator1.Size = new System.Drawing.Size(10, 24);
            this.radSeparator1.TabIndex = 5;
            this.radSeparator1.Text = "radSeparator1";
            // 
            // radSeparator2
            // 
            this.radSeparator2.Location = new System.Drawing.Point(347, 226);
            this.radSeparator2.Name = "radSeparator2";
            this.radSeparator2.Size = new System.Drawing.Size(10, 24);
            this.radSeparator2.TabIndex = 6;
            this.radSeparator2.Text = "radSeparator2";
            // 
            // radSeparator3
            // 
            this.radSeparator3.Location = new System.Drawing.Point(360, 253);
            this.radSeparator3.Name = "radSeparator3";
            this.radSeparator3.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator3.Size = new System.Drawing.Size(24, 10);
            this.radSeparator3.TabIndex = 7;
            this.radSeparator3.Text = "radSeparator3";
            // 
            // radSeparator4
            // 
            this.radSeparator4.Location = new System.Drawing.Point(486, 253);
            this.radSeparator4.Name = "radSeparator4";
            this.radSeparator4.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator4.Size = new System.Drawing.Size(24, 10);
            this.radSeparator4.TabIndex = 7;
            this.radSeparator4.Text = "radSeparator3";
            // 
            // radLabelNone
            // 
            this.radLabelNone.Location = new System.Drawing.Point(51, 41);
            this.radLabelNone.Name = "radLabelNone";
            this.radLabelNone.Size = new System.Drawing.Size(34, 18);
            this.radLabelNone.TabIndex = 8;
            this.radLabelNone.Text = "None";
            // 
            // radLabelBox
            // 
            this.radLabelBox.Location = new System.Drawing.Point(52, 90);
            this.radLabelBox.Name = "radLabelBox";
            this.radLabelBox.Size = new System.Drawing.Size(24, 18);
            this.radLabelBox.TabIndex = 8;
            this.radLabelBox.Text = "Box";
            // 
            // radLabelCustom
            // 
            this.radLabelCustom.Location = new System.Drawing.Point(52, 139);
            this.radLabelCustom.Name = "radLabelCustom";
            this.radLabelCustom.Size = new System.Drawing.Size(45, 18);
            this.radLabelCustom.TabIndex = 8;
            this.radLabelCustom.Text = "Custom";
            // 
            // btnRight
            // 
            this.btnRight.Image = global::Telerik.WinControls.UI.Properties.Resources.rightBorder16;
            this.btnRight.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnRight.Location = new System.Drawing.Point(486, 267);
            this.btnRight.Name = "btnRight";
            this.btnRight.ReadOnly = true;
            this.btnRight.Size = new System.Drawing.Size(24, 24);
            this.btnRight.TabIndex = 2;
            this.btnRight.Click += new System.EventHandler(this.btnRight_Click);
            // 
            // btnLeft
            // 
            this.btnLeft.Image = global::Telerik.WinControls.UI.Properties.Resources.leftBorder16;
            this.btnLeft.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnLeft.Location = new System.Drawing.Point(360, 267);
            this.btnLeft.Name = "btnLeft";
            this.btnLeft.ReadOnly = true;
            this.btnLeft.Size = new System.Drawing.Size(24, 24);
            this.btnLeft.TabIndex = 2;
            this.btnLeft.Click += new System.EventHandler(this.btnLeft_Click);
            // 
            // btnBottom
            // 
            this.btnBottom.Image = global::Telerik.WinControls.UI.Properties.Resources.bottomBorder16;
            this.btnBottom.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnBottom.Location = new System.Drawing.Point(319, 226);
            this.btnBottom.Name = "btnBottom";
            this.btnBottom.ReadOnly = true;
            this.btnBottom.Size = new System.Drawing.Size(24, 24);
            this.btnBottom.TabIndex = 2;
            this.btnBottom.Click += new System.EventHandler(this.btnBottom_Click);
            // 
            // btnTop
            // 
            this.btnTop.Image = global::Telerik.WinControls.UI.Properties.Resources.topBorder16;
            this.btnTop.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnTop.Location = new System.Drawing.Point(319, 57);
            this.btnTop.Name = "btnTop";
            this.btnTop.ReadOnly = true;
            this.btnTop.Size = new System.Drawing.Size(24, 24);
            this.btnTop.TabIndex = 2;
            this.btnTop.Click += new System.EventHandler(this.btnTop_Click);
            // 
            // btnCustomBorder
            // 
            this.btnCustomBorder.Image = global::Telerik.WinControls.UI.Properties.Resources.CellCustomBorder32;
            this.btnCustomBorder.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnCustomBorder.Location = new System.Drawing.Point(7, 129);
            this.btnCustomBorder.Name = "btnCustomBorder";
            this.btnCustomBorder.Size = new System.Drawing.Size(38, 38);
            this.btnCustomBorder.TabIndex = 2;
            this.btnCustomBorder.ToggleStateChanging += btnNoneBorder_ToggleStateChanging;
            this.btnCustomBorder.ToggleStateChanged += btnsBorder_ToggleStateChanged;
            // 
            // btnBoxBorder
            // 
            this.btnBoxBorder.Image = global::Telerik.WinControls.UI.Properties.Resources.CellBoxBorder32;
            this.btnBoxBorder.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnBoxBorder.Location = new System.Drawing.Point(7, 80);
            this.btnBoxBorder.Name = "btnBoxBorder";
            this.btnBoxBorder.Size = new System.Drawing.Size(38, 38);
            this.btnBoxBorder.TabIndex = 2;
            this.btnBoxBorder.ToggleStateChanging += btnNoneBorder_ToggleStateChanging;
            this.btnBoxBorder.ToggleStateChanged += btnsBorder_ToggleStateChanged;
            // 
            // btnNoneBorder
            // 
            this.btnNoneBorder.Image = global::Telerik.WinControls.UI.Properties.Resources.CellNoneBorder32;
            this.btnNoneBorder.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.btnNoneBorder.Location = new System.Drawing.Point(7, 31);
            this.btnNoneBorder.Name = "btnNoneBorder";
            this.btnNoneBorder.Size = new System.Drawing.Size(38, 38);
            this.btnNoneBorder.TabIndex = 2;
            this.btnNoneBorder.ToggleStateChanging += btnNoneBorder_ToggleStateChanging;
            this.btnNoneBorder.ToggleStateChanged += btnsBorder_ToggleStateChanged;
            // 
            // richTextPreview
            // 
            this.richTextPreview.Location = new System.Drawing.Point(360, 57);
            this.richTextPreview.Name = "richTextPreview";
            this.richTextPreview.Size = new System.Drawing.Size(150, 193);
            this.richTextPreview.TabIndex = 3;
            this.richTextPreview.Text = "radRichTextEditor1";
            // 
            // borderSelector
            // 
            this.borderSelector.Location = new System.Drawing.Point(126, 3);
            this.borderSelector.Name = "borderSelector";
            this.borderSelector.Size = new System.Drawing.Size(168, 313);
            this.borderSelector.TabIndex = 0;
            this.borderSelector.SelectedBorderChanged += new System.EventHandler(this.borderSelector_SelectedBorderChanged);
            // 
            // CellBordersProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.radLabelCustom);
            this.Controls.Add(this.radLabelBox);
            this.Controls.Add(this.radLabelNone);
            this.Controls.Add(this.radSeparator4);
            this.Controls.Add(this.radSeparator3);
            this.Controls.Add(this.radSeparator2);
            this.Controls.Add(this.radSeparator1);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.richTextPreview);
            this.Controls.Add(this.btnRight);
            this.Controls.Add(this.btnLeft);
            this.Controls.Add(this.btnBottom);
            this.Controls.Add(this.btnTop);
            this.Controls.Add(this.btnCustomBorder);
            this.Controls.Add(this.btnBoxBorder);
            this.Controls.Add(this.btnNoneBorder);
            this.Controls.Add(this.radLabel1);
            this.Controls.Add(this.borderSelector);
            this.Name = "CellBordersProperties";
            this.Size = new System.Drawing.Size(528, 316);
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelNone)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelCustom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnLeft)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnCustomBorder)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnBoxBorder)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.btnNoneBorder)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.richTextPreview)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
        private TableBorderSelector borderSelector;
        private Telerik.WinControls.UI.RadLabel radLabel1;
        private Telerik.WinControls.UI.RadToggleButton btnNoneBorder;
        private Telerik.WinControls.UI.RadToggleButton btnBoxBorder;
        private Telerik.WinControls.UI.RadToggleButton btnCustomBorder;
        private Telerik.WinControls.UI.RadToggleButton btnTop;
        private Telerik.WinControls.UI.RadToggleButton btnBottom;
        private Telerik.WinControls.UI.RadToggleButton btnLeft;
        private Telerik.WinControls.UI.RadToggleButton btnRight;
        private Telerik.WinControls.UI.RadRichTextEditor richTextPreview;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        private Telerik.WinControls.UI.RadSeparator radSeparator1;
        private Telerik.WinControls.UI.RadSeparator radSeparator2;
        private Telerik.WinControls.UI.RadSeparator radSeparator3;
        private Telerik.WinControls.UI.RadSeparator radSeparator4;
        private Telerik.WinControls.UI.RadLabel radLabelNone;
        private Telerik.WinControls.UI.RadLabel radLabelBox;
        private Telerik.WinControls.UI.RadLabel radLabelCustom;
    }
}
