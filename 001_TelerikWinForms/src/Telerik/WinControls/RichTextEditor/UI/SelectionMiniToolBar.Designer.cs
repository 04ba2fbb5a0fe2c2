namespace Telerik.WinControls.RichTextEditor.UI
{
    partial class SelectionMiniToolBar
    {
        /// <summary>
        /// Required designer variable.</summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.</summary>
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
        /// the contents of this method with the code editor.</summary>
        private void InitializeComponent()
        {
            this.radDropDownListFontFamily = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListFontSize = new Telerik.WinControls.UI.RadDropDownList();
            this.radButtonIncreaseFontSize = new Telerik.WinControls.UI.RadButton();
            this.radButtonDecreaseFontSize = new Telerik.WinControls.UI.RadButton();
            this.radButtonOutdent = new Telerik.WinControls.UI.RadButton();
            this.radButtonIndent = new Telerik.WinControls.UI.RadButton();
            this.radToggleButtonBold = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonItalic = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonUnderline = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonCenterTextAlign = new Telerik.WinControls.UI.RadToggleButton();
            this.radButtonHighlightColor = new Telerik.WinControls.UI.RadButton();
            this.radButtonForeColor = new Telerik.WinControls.UI.RadButton();
            this.radToggleButtonBulletedList = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonNumberedList = new Telerik.WinControls.UI.RadToggleButton();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFontFamily)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFontSize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonIncreaseFontSize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDecreaseFontSize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOutdent)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonIndent)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonBold)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonItalic)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonUnderline)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonCenterTextAlign)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonHighlightColor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonForeColor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonBulletedList)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonNumberedList)).BeginInit();
            this.SuspendLayout();
            // 
            // radDropDownListFontFamily
            // 
            this.radDropDownListFontFamily.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListFontFamily.Location = new System.Drawing.Point(4, 4);
            this.radDropDownListFontFamily.Name = "radDropDownListFontFamily";
            this.radDropDownListFontFamily.Size = new System.Drawing.Size(104, 20);
            this.radDropDownListFontFamily.TabIndex = 0;
            this.radDropDownListFontFamily.Text = "radDropDownList1";
            // 
            // radDropDownListFontSize
            // 
            this.radDropDownListFontSize.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListFontSize.Location = new System.Drawing.Point(114, 4);
            this.radDropDownListFontSize.Name = "radDropDownListFontSize";
            this.radDropDownListFontSize.Size = new System.Drawing.Size(46, 20);
            this.radDropDownListFontSize.TabIndex = 1;
            this.radDropDownListFontSize.Text = "radDropDownList2";
            // 
            // radButtonIncreaseFontSize
            // 
            this.radButtonIncreaseFontSize.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonIncreaseFontSize.Image = global::Telerik.WinControls.UI.Properties.Resources.font_increasesize16;
            this.radButtonIncreaseFontSize.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonIncreaseFontSize.Location = new System.Drawing.Point(166, 3);
            this.radButtonIncreaseFontSize.Name = "radButtonIncreaseFontSize";
            this.radButtonIncreaseFontSize.Size = new System.Drawing.Size(22, 22);
            this.radButtonIncreaseFontSize.TabIndex = 2;
            this.radButtonIncreaseFontSize.Text = "radButton1";
            // 
            // radButtonDecreaseFontSize
            // 
            this.radButtonDecreaseFontSize.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonDecreaseFontSize.Image = global::Telerik.WinControls.UI.Properties.Resources.font_decreasesize16;
            this.radButtonDecreaseFontSize.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonDecreaseFontSize.Location = new System.Drawing.Point(193, 3);
            this.radButtonDecreaseFontSize.Name = "radButtonDecreaseFontSize";
            this.radButtonDecreaseFontSize.Size = new System.Drawing.Size(22, 22);
            this.radButtonDecreaseFontSize.TabIndex = 2;
            this.radButtonDecreaseFontSize.Text = "radButton1";
            // 
            // radButtonOutdent
            // 
            this.radButtonOutdent.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonOutdent.Image = global::Telerik.WinControls.UI.Properties.Resources.outdent16;
            this.radButtonOutdent.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonOutdent.Location = new System.Drawing.Point(220, 3);
            this.radButtonOutdent.Name = "radButtonOutdent";
            this.radButtonOutdent.Size = new System.Drawing.Size(22, 22);
            this.radButtonOutdent.TabIndex = 2;
            this.radButtonOutdent.Text = "radButton1";
            // 
            // radButtonIndent
            // 
            this.radButtonIndent.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonIndent.Image = global::Telerik.WinControls.UI.Properties.Resources.indent16;
            this.radButtonIndent.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonIndent.Location = new System.Drawing.Point(247, 3);
            this.radButtonIndent.Name = "radButtonIndent";
            this.radButtonIndent.Size = new System.Drawing.Size(22, 22);
            this.radButtonIndent.TabIndex = 2;
            this.radButtonIndent.Text = "radButton1";
            // 
            // radToggleButtonBold
            // 
            this.radToggleButtonBold.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonBold.Image = global::Telerik.WinControls.UI.Properties.Resources.bold16;
            this.radToggleButtonBold.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonBold.Location = new System.Drawing.Point(4, 31);
            this.radToggleButtonBold.Name = "radToggleButtonBold";
            this.radToggleButtonBold.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonBold.TabIndex = 3;
            this.radToggleButtonBold.Text = "radToggleButton1";
            // 
            // radToggleButtonItalic
            // 
            this.radToggleButtonItalic.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonItalic.Image = global::Telerik.WinControls.UI.Properties.Resources.italic16;
            this.radToggleButtonItalic.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonItalic.Location = new System.Drawing.Point(32, 31);
            this.radToggleButtonItalic.Name = "radToggleButtonItalic";
            this.radToggleButtonItalic.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonItalic.TabIndex = 3;
            this.radToggleButtonItalic.Text = "radToggleButton1";
            // 
            // radToggleButtonUnderline
            // 
            this.radToggleButtonUnderline.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonUnderline.Image = global::Telerik.WinControls.UI.Properties.Resources.underline16;
            this.radToggleButtonUnderline.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonUnderline.Location = new System.Drawing.Point(60, 31);
            this.radToggleButtonUnderline.Name = "radToggleButtonUnderline";
            this.radToggleButtonUnderline.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonUnderline.TabIndex = 3;
            this.radToggleButtonUnderline.Text = "radToggleButton1";
            // 
            // radToggleButtonCenterTextAlign
            // 
            this.radToggleButtonCenterTextAlign.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonCenterTextAlign.Image = global::Telerik.WinControls.UI.Properties.Resources.aligncenter16;
            this.radToggleButtonCenterTextAlign.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonCenterTextAlign.Location = new System.Drawing.Point(94, 31);
            this.radToggleButtonCenterTextAlign.Name = "radToggleButtonCenterTextAlign";
            this.radToggleButtonCenterTextAlign.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonCenterTextAlign.TabIndex = 3;
            this.radToggleButtonCenterTextAlign.Text = "radToggleButton1";
            // 
            // radButtonHighlightColor
            // 
            this.radButtonHighlightColor.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonHighlightColor.Image = global::Telerik.WinControls.UI.Properties.Resources.highlight16;
            this.radButtonHighlightColor.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonHighlightColor.Location = new System.Drawing.Point(128, 31);
            this.radButtonHighlightColor.Name = "radButtonHighlightColor";
            this.radButtonHighlightColor.Size = new System.Drawing.Size(22, 22);
            this.radButtonHighlightColor.TabIndex = 2;
            this.radButtonHighlightColor.Text = "radButton1";
            // 
            // radButtonForeColor
            // 
            this.radButtonForeColor.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radButtonForeColor.Image = global::Telerik.WinControls.UI.Properties.Resources.fontcolor16;
            this.radButtonForeColor.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radButtonForeColor.Location = new System.Drawing.Point(155, 31);
            this.radButtonForeColor.Name = "radButtonForeColor";
            this.radButtonForeColor.Size = new System.Drawing.Size(22, 22);
            this.radButtonForeColor.TabIndex = 2;
            this.radButtonForeColor.Text = "radButton1";
            // 
            // radToggleButtonBulletedList
            // 
            this.radToggleButtonBulletedList.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonBulletedList.Image = global::Telerik.WinControls.UI.Properties.Resources.list_bullets16;
            this.radToggleButtonBulletedList.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonBulletedList.Location = new System.Drawing.Point(188, 31);
            this.radToggleButtonBulletedList.Name = "radToggleButtonBulletedList";
            this.radToggleButtonBulletedList.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonBulletedList.TabIndex = 3;
            this.radToggleButtonBulletedList.Text = "radToggleButton1";
            // 
            // radToggleButtonNumberedList
            // 
            this.radToggleButtonNumberedList.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonNumberedList.Image = global::Telerik.WinControls.UI.Properties.Resources.list_numbered16;
            this.radToggleButtonNumberedList.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonNumberedList.Location = new System.Drawing.Point(216, 31);
            this.radToggleButtonNumberedList.Name = "radToggleButtonNumberedList";
            this.radToggleButtonNumberedList.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonNumberedList.TabIndex = 3;
            this.radToggleButtonNumberedList.Text = "radToggleButton1";
            // 
            // SelectionMiniToolBar
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BorderColor = System.Drawing.Color.Transparent;
            this.ClientSize = new System.Drawing.Size(281, 57);
            this.Controls.Add(this.radToggleButtonCenterTextAlign);
            this.Controls.Add(this.radToggleButtonUnderline);
            this.Controls.Add(this.radToggleButtonNumberedList);
            this.Controls.Add(this.radToggleButtonItalic);
            this.Controls.Add(this.radToggleButtonBulletedList);
            this.Controls.Add(this.radToggleButtonBold);
            this.Controls.Add(this.radButtonIndent);
            this.Controls.Add(this.radButtonOutdent);
            this.Controls.Add(this.radButtonForeColor);
            this.Controls.Add(this.radButtonHighlightColor);
            this.Controls.Add(this.radButtonDecreaseFontSize);
            this.Controls.Add(this.radButtonIncreaseFontSize);
            this.Controls.Add(this.radDropDownListFontSize);
            this.Controls.Add(this.radDropDownListFontFamily);
            this.Name = "SelectionMiniToolBar";
            this.Text = "SelectionMiniToolBar";
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFontFamily)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFontSize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonIncreaseFontSize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDecreaseFontSize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOutdent)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonIndent)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonBold)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonItalic)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonUnderline)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonCenterTextAlign)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonHighlightColor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonForeColor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonBulletedList)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonNumberedList)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private Telerik.WinControls.UI.RadDropDownList radDropDownListFontFamily;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListFontSize;
        private Telerik.WinControls.UI.RadButton radButtonIncreaseFontSize;
        private Telerik.WinControls.UI.RadButton radButtonDecreaseFontSize;
        private Telerik.WinControls.UI.RadButton radButtonOutdent;
        private Telerik.WinControls.UI.RadButton radButtonIndent;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonBold;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonItalic;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonUnderline;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonCenterTextAlign;
        private Telerik.WinControls.UI.RadButton radButtonHighlightColor;
        private Telerik.WinControls.UI.RadButton radButtonForeColor;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonBulletedList;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonNumberedList;
    }
}
