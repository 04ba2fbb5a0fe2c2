namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    partial class WatermarkSettingsDialog
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private Telerik.WinControls.UI.RadRadioButton radRadioButtonNoWatermark;
        private Telerik.WinControls.UI.RadRadioButton radRadioButtonImageWatermark;
        private Telerik.WinControls.UI.RadRadioButton radRadioButtonTextWatermark;
        private Telerik.WinControls.UI.RadButton radButtonInsertImage;
        private Telerik.WinControls.UI.RadButton radButtonApply;
        private Telerik.WinControls.UI.RadButton radButtonCancel;
        private Telerik.WinControls.UI.RadButton radButtonOK;
        private Telerik.WinControls.UI.RadRadioButton radRadioButtonHorizontal;
        private Telerik.WinControls.UI.RadRadioButton radRadioButtonDiagonal;
        private Telerik.WinControls.UI.RadCheckBox radCheckBoxSemitransparent;
        private Telerik.WinControls.UI.RadLabel radLabelText;
        private Telerik.WinControls.UI.RadLabel radLabelColor;
        private Telerik.WinControls.UI.RadLabel radLabelFont;
        private Telerik.WinControls.UI.RadLabel radLabelSize;
        private Telerik.WinControls.UI.RadLabel radLabelTransparency;
        private Telerik.WinControls.UI.RadTextBox radTextBoxText;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListFonts;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListSize;
        private Telerik.WinControls.UI.RadColorBox radColorBoxColor;
        private Telerik.WinControls.UI.RadSeparator radSeparator1;
        private Telerik.WinControls.UI.RadGroupBox radGroupBoxLayout;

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

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.radRadioButtonNoWatermark = new Telerik.WinControls.UI.RadRadioButton();
            this.radRadioButtonImageWatermark = new Telerik.WinControls.UI.RadRadioButton();
            this.radRadioButtonTextWatermark = new Telerik.WinControls.UI.RadRadioButton();
            this.radButtonInsertImage = new Telerik.WinControls.UI.RadButton();
            this.radButtonApply = new Telerik.WinControls.UI.RadButton();
            this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
            this.radButtonOK = new Telerik.WinControls.UI.RadButton();
            this.radRadioButtonHorizontal = new Telerik.WinControls.UI.RadRadioButton();
            this.radRadioButtonDiagonal = new Telerik.WinControls.UI.RadRadioButton();
            this.radCheckBoxSemitransparent = new Telerik.WinControls.UI.RadCheckBox();
            this.radLabelText = new Telerik.WinControls.UI.RadLabel();
            this.radLabelColor = new Telerik.WinControls.UI.RadLabel();
            this.radLabelFont = new Telerik.WinControls.UI.RadLabel();
            this.radLabelSize = new Telerik.WinControls.UI.RadLabel();
            this.radLabelTransparency = new Telerik.WinControls.UI.RadLabel();
            this.radTextBoxText = new Telerik.WinControls.UI.RadTextBox();
            this.radDropDownListFonts = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListSize = new Telerik.WinControls.UI.RadDropDownList();
            this.radColorBoxColor = new Telerik.WinControls.UI.RadColorBox();
            this.radSeparator1 = new Telerik.WinControls.UI.RadSeparator();
            this.radGroupBoxLayout = new Telerik.WinControls.UI.RadGroupBox();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonNoWatermark)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonImageWatermark)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonTextWatermark)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonInsertImage)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonApply)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonHorizontal)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonDiagonal)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxSemitransparent)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelText)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelColor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelFont)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelSize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelTransparency)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxText)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFonts)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListSize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radColorBoxColor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radGroupBoxLayout)).BeginInit();
            this.radGroupBoxLayout.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // radRadioButtonNoWatermark
            // 
            this.radRadioButtonNoWatermark.Location = new System.Drawing.Point(12, 12);
            this.radRadioButtonNoWatermark.Name = "radRadioButtonNoWatermark";
            this.radRadioButtonNoWatermark.Size = new System.Drawing.Size(91, 18);
            this.radRadioButtonNoWatermark.TabIndex = 0;
            this.radRadioButtonNoWatermark.Text = "No watermark";
            this.radRadioButtonNoWatermark.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radRadioButtonNoWatermark_ToggleStateChanged);
            // 
            // radRadioButtonImageWatermark
            // 
            this.radRadioButtonImageWatermark.Location = new System.Drawing.Point(12, 36);
            this.radRadioButtonImageWatermark.Name = "radRadioButtonImageWatermark";
            this.radRadioButtonImageWatermark.Size = new System.Drawing.Size(107, 18);
            this.radRadioButtonImageWatermark.TabIndex = 0;
            this.radRadioButtonImageWatermark.Text = "Image watermark";
            this.radRadioButtonImageWatermark.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radRadioButtonImageWatermark_ToggleStateChanged);
            // 
            // radRadioButtonTextWatermark
            // 
            this.radRadioButtonTextWatermark.Location = new System.Drawing.Point(12, 90);
            this.radRadioButtonTextWatermark.Name = "radRadioButtonTextWatermark";
            this.radRadioButtonTextWatermark.Size = new System.Drawing.Size(97, 18);
            this.radRadioButtonTextWatermark.TabIndex = 0;
            this.radRadioButtonTextWatermark.Text = "Text watermark";
            this.radRadioButtonTextWatermark.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radRadioButtonTextWatermark_ToggleStateChanged);
            // 
            // radButtonInsertImage
            // 
            this.radButtonInsertImage.Location = new System.Drawing.Point(12, 60);
            this.radButtonInsertImage.Name = "radButtonInsertImage";
            this.radButtonInsertImage.Size = new System.Drawing.Size(110, 24);
            this.radButtonInsertImage.TabIndex = 1;
            this.radButtonInsertImage.Text = "Insert image...";
            this.radButtonInsertImage.Click += new System.EventHandler(this.radButtonInsertImage_Click);
            // 
            // radButtonApply
            // 
            this.radButtonApply.Location = new System.Drawing.Point(12, 302);
            this.radButtonApply.Name = "radButtonApply";
            this.radButtonApply.Size = new System.Drawing.Size(70, 24);
            this.radButtonApply.TabIndex = 1;
            this.radButtonApply.Text = "Apply";
            this.radButtonApply.Click += new System.EventHandler(this.radButtonApply_Click);
            // 
            // radButtonCancel
            // 
            this.radButtonCancel.Location = new System.Drawing.Point(324, 302);
            this.radButtonCancel.Name = "radButtonCancel";
            this.radButtonCancel.Size = new System.Drawing.Size(70, 24);
            this.radButtonCancel.TabIndex = 1;
            this.radButtonCancel.Text = "Cancel";
            this.radButtonCancel.Click += new System.EventHandler(this.radButtonCancel_Click);
            // 
            // radButtonOK
            // 
            this.radButtonOK.Location = new System.Drawing.Point(248, 302);
            this.radButtonOK.Name = "radButtonOK";
            this.radButtonOK.Size = new System.Drawing.Size(70, 24);
            this.radButtonOK.TabIndex = 1;
            this.radButtonOK.Text = "OK";
            this.radButtonOK.Click += new System.EventHandler(this.radButtonOK_Click);
            // 
            // radRadioButtonHorizontal
            // 
            this.radRadioButtonHorizontal.Location = new System.Drawing.Point(5, 21);
            this.radRadioButtonHorizontal.Name = "radRadioButtonHorizontal";
            this.radRadioButtonHorizontal.Size = new System.Drawing.Size(72, 18);
            this.radRadioButtonHorizontal.TabIndex = 0;
            this.radRadioButtonHorizontal.Text = "Horizontal";
            // 
            // radRadioButtonDiagonal
            // 
            this.radRadioButtonDiagonal.Location = new System.Drawing.Point(5, 45);
            this.radRadioButtonDiagonal.Name = "radRadioButtonDiagonal";
            this.radRadioButtonDiagonal.Size = new System.Drawing.Size(65, 18);
            this.radRadioButtonDiagonal.TabIndex = 0;
            this.radRadioButtonDiagonal.Text = "Diagonal";
            // 
            // radCheckBoxSemitransparent
            // 
            this.radCheckBoxSemitransparent.Location = new System.Drawing.Point(215, 238);
            this.radCheckBoxSemitransparent.Name = "radCheckBoxSemitransparent";
            this.radCheckBoxSemitransparent.Size = new System.Drawing.Size(102, 18);
            this.radCheckBoxSemitransparent.TabIndex = 2;
            this.radCheckBoxSemitransparent.Text = "Semitransparent";
            // 
            // radLabelText
            // 
            this.radLabelText.Location = new System.Drawing.Point(12, 114);
            this.radLabelText.Name = "radLabelText";
            this.radLabelText.Size = new System.Drawing.Size(30, 18);
            this.radLabelText.TabIndex = 3;
            this.radLabelText.Text = "Text:";
            // 
            // radLabelColor
            // 
            this.radLabelColor.Location = new System.Drawing.Point(215, 114);
            this.radLabelColor.Name = "radLabelColor";
            this.radLabelColor.Size = new System.Drawing.Size(36, 18);
            this.radLabelColor.TabIndex = 3;
            this.radLabelColor.Text = "Color:";
            // 
            // radLabelFont
            // 
            this.radLabelFont.Location = new System.Drawing.Point(12, 164);
            this.radLabelFont.Name = "radLabelFont";
            this.radLabelFont.Size = new System.Drawing.Size(31, 18);
            this.radLabelFont.TabIndex = 3;
            this.radLabelFont.Text = "Font:";
            // 
            // radLabelSize
            // 
            this.radLabelSize.Location = new System.Drawing.Point(215, 164);
            this.radLabelSize.Name = "radLabelSize";
            this.radLabelSize.Size = new System.Drawing.Size(28, 18);
            this.radLabelSize.TabIndex = 3;
            this.radLabelSize.Text = "Size:";
            // 
            // radLabelTransparency
            // 
            this.radLabelTransparency.Location = new System.Drawing.Point(215, 214);
            this.radLabelTransparency.Name = "radLabelTransparency";
            this.radLabelTransparency.Size = new System.Drawing.Size(75, 18);
            this.radLabelTransparency.TabIndex = 3;
            this.radLabelTransparency.Text = "Transparency:";
            // 
            // radTextBoxText
            // 
            this.radTextBoxText.Location = new System.Drawing.Point(12, 138);
            this.radTextBoxText.Name = "radTextBoxText";
            this.radTextBoxText.Size = new System.Drawing.Size(180, 20);
            this.radTextBoxText.TabIndex = 4;
            this.radTextBoxText.TextChanged += new System.EventHandler(this.radTextBoxText_TextChanged);
            // 
            // radDropDownListFonts
            // 
            this.radDropDownListFonts.AllowShowFocusCues = false;
            this.radDropDownListFonts.AutoCompleteDisplayMember = null;
            this.radDropDownListFonts.AutoCompleteValueMember = null;
            this.radDropDownListFonts.DescriptionTextMember = null;
            this.radDropDownListFonts.Location = new System.Drawing.Point(12, 188);
            this.radDropDownListFonts.Name = "radDropDownListFonts";
            this.radDropDownListFonts.Size = new System.Drawing.Size(180, 20);
            this.radDropDownListFonts.TabIndex = 5;
            // 
            // radDropDownListSize
            // 
            this.radDropDownListSize.AllowShowFocusCues = false;
            this.radDropDownListSize.AutoCompleteDisplayMember = null;
            this.radDropDownListSize.AutoCompleteValueMember = null;
            this.radDropDownListSize.DescriptionTextMember = null;
            this.radDropDownListSize.Location = new System.Drawing.Point(215, 188);
            this.radDropDownListSize.Name = "radDropDownListSize";
            this.radDropDownListSize.Size = new System.Drawing.Size(90, 20);
            this.radDropDownListSize.TabIndex = 5;
            // 
            // radColorBoxColor
            // 
            this.radColorBoxColor.Location = new System.Drawing.Point(215, 138);
            this.radColorBoxColor.Name = "radColorBoxColor";
            this.radColorBoxColor.Size = new System.Drawing.Size(180, 20);
            this.radColorBoxColor.TabIndex = 6;
            this.radColorBoxColor.Text = "radColorBox1";
            // 
            // radSeparator1
            // 
            this.radSeparator1.Location = new System.Drawing.Point(12, 286);
            this.radSeparator1.Name = "radSeparator1";
            this.radSeparator1.Size = new System.Drawing.Size(383, 10);
            this.radSeparator1.TabIndex = 7;
            this.radSeparator1.Text = "radSeparator1";
            // 
            // radGroupBoxLayout
            // 
            this.radGroupBoxLayout.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this.radGroupBoxLayout.Controls.Add(this.radRadioButtonHorizontal);
            this.radGroupBoxLayout.Controls.Add(this.radRadioButtonDiagonal);
            this.radGroupBoxLayout.HeaderText = "Layout";
            this.radGroupBoxLayout.Location = new System.Drawing.Point(12, 214);
            this.radGroupBoxLayout.Name = "radGroupBoxLayout";
            this.radGroupBoxLayout.Size = new System.Drawing.Size(180, 70);
            this.radGroupBoxLayout.TabIndex = 8;
            this.radGroupBoxLayout.Text = "Layout";
            // 
            // WatermarkSettingsDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(406, 338);
            this.ShowInTaskbar = false;
            this.Controls.Add(this.radGroupBoxLayout);
            this.Controls.Add(this.radSeparator1);
            this.Controls.Add(this.radColorBoxColor);
            this.Controls.Add(this.radDropDownListSize);
            this.Controls.Add(this.radDropDownListFonts);
            this.Controls.Add(this.radTextBoxText);
            this.Controls.Add(this.radLabelTransparency);
            this.Controls.Add(this.radLabelSize);
            this.Controls.Add(this.radLabelColor);
            this.Controls.Add(this.radLabelFont);
            this.Controls.Add(this.radLabelText);
            this.Controls.Add(this.radCheckBoxSemitransparent);
            this.Controls.Add(this.radButtonOK);
            this.Controls.Add(this.radButtonCancel);
            this.Controls.Add(this.radButtonApply);
            this.Controls.Add(this.radButtonInsertImage);
            this.Controls.Add(this.radRadioButtonTextWatermark);
            this.Controls.Add(this.radRadioButtonImageWatermark);
            this.Controls.Add(this.radRadioButtonNoWatermark);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "WatermarkSettingsDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.Text = "WatermarkDialog";
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonNoWatermark)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonImageWatermark)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonTextWatermark)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonInsertImage)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonApply)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonHorizontal)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonDiagonal)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxSemitransparent)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelText)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelColor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelFont)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelSize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelTransparency)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxText)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFonts)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListSize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radColorBoxColor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radGroupBoxLayout)).EndInit();
            this.radGroupBoxLayout.ResumeLayout(false);
            this.radGroupBoxLayout.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
