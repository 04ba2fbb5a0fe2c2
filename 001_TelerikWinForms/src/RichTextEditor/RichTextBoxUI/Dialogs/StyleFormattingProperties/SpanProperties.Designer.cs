namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    partial class SpanProperties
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
            this.radDropDownListFontFamily = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListFontSize = new Telerik.WinControls.UI.RadDropDownList();
            this.radColorBoxForeColor = new Telerik.WinControls.UI.RadColorBox();
            this.radToggleButtonUnderline = new Telerik.WinControls.UI.RadToggleButton();
            this.radSeparator1 = new Telerik.WinControls.UI.RadSeparator();
            this.radSeparator2 = new Telerik.WinControls.UI.RadSeparator();
            this.radToggleButtonItalic = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonBold = new Telerik.WinControls.UI.RadToggleButton();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFontFamily)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFontSize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radColorBoxForeColor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonUnderline)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonItalic)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonBold)).BeginInit();
            this.SuspendLayout();
            // 
            // radDropDownListFontFamily
            // 
            this.radDropDownListFontFamily.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListFontFamily.Location = new System.Drawing.Point(2, 4);
            this.radDropDownListFontFamily.Name = "radDropDownListFontFamily";
            this.radDropDownListFontFamily.Size = new System.Drawing.Size(153, 20);
            this.radDropDownListFontFamily.TabIndex = 0;
            this.radDropDownListFontFamily.Text = "radDropDownList1";
            this.radDropDownListFontFamily.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListFontFamily_SelectedIndexChanged);
            // 
            // radDropDownListFontSize
            // 
            this.radDropDownListFontSize.Location = new System.Drawing.Point(158, 4);
            this.radDropDownListFontSize.Name = "radDropDownListFontSize";
            this.radDropDownListFontSize.Size = new System.Drawing.Size(59, 20);
            this.radDropDownListFontSize.TabIndex = 0;
            this.radDropDownListFontSize.Text = "radDropDownList1";
            this.radDropDownListFontSize.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListFontSize_SelectedIndexChanged);
            // 
            // radColorBoxForeColor
            // 
            this.radColorBoxForeColor.Location = new System.Drawing.Point(297, 4);
            this.radColorBoxForeColor.Name = "radColorBoxForeColor";
            this.radColorBoxForeColor.Size = new System.Drawing.Size(100, 20);
            this.radColorBoxForeColor.TabIndex = 2;
            this.radColorBoxForeColor.Text = "radColorBox1";
            this.radColorBoxForeColor.ValueChanged += new System.EventHandler(this.radColorBoxForeColor_ValueChanged);
            // 
            // radToggleButtonUnderline
            // 
            this.radToggleButtonUnderline.DisplayStyle = global::Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonUnderline.Image = global::Telerik.WinControls.UI.Properties.Resources.underline16;
            this.radToggleButtonUnderline.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonUnderline.Location = new System.Drawing.Point(268, 3);
            this.radToggleButtonUnderline.Name = "radToggleButtonUnderline";
            this.radToggleButtonUnderline.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonUnderline.TabIndex = 1;
            this.radToggleButtonUnderline.Text = "Underline";
            this.radToggleButtonUnderline.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonUnderline_ToggleStateChanged);
            // 
            // radSeparator1
            // 
            this.radSeparator1.Location = new System.Drawing.Point(291, 2);
            this.radSeparator1.Name = "radSeparator1";
            this.radSeparator1.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator1.ShowShadow = false;
            this.radSeparator1.Size = new System.Drawing.Size(5, 23);
            this.radSeparator1.TabIndex = 3;
            this.radSeparator1.Text = "radSeparator1";
            // 
            // radSeparator2
            // 
            this.radSeparator2.Location = new System.Drawing.Point(218, 2);
            this.radSeparator2.Name = "radSeparator2";
            this.radSeparator2.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator2.ShowShadow = false;
            this.radSeparator2.Size = new System.Drawing.Size(5, 23);
            this.radSeparator2.TabIndex = 3;
            this.radSeparator2.Text = "radSeparator1";
            // 
            // radToggleButtonItalic
            // 
            this.radToggleButtonItalic.DisplayStyle = global::Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonItalic.Image = global::Telerik.WinControls.UI.Properties.Resources.italic16;
            this.radToggleButtonItalic.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonItalic.Location = new System.Drawing.Point(246, 3);
            this.radToggleButtonItalic.Name = "radToggleButtonItalic";
            this.radToggleButtonItalic.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonItalic.TabIndex = 1;
            this.radToggleButtonItalic.Text = "Italic";
            this.radToggleButtonItalic.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonItalic_ToggleStateChanged);
            // 
            // radToggleButtonBold
            // 
            this.radToggleButtonBold.DisplayStyle = global::Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonBold.Image = global::Telerik.WinControls.UI.Properties.Resources.bold16;
            this.radToggleButtonBold.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonBold.Location = new System.Drawing.Point(224, 3);
            this.radToggleButtonBold.Name = "radToggleButtonBold";
            this.radToggleButtonBold.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonBold.TabIndex = 1;
            this.radToggleButtonBold.Text = "Bold";
            this.radToggleButtonBold.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonBold_ToggleStateChanged);
            // 
            // SpanProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.radSeparator2);
            this.Controls.Add(this.radSeparator1);
            this.Controls.Add(this.radColorBoxForeColor);
            this.Controls.Add(this.radToggleButtonUnderline);
            this.Controls.Add(this.radToggleButtonItalic);
            this.Controls.Add(this.radToggleButtonBold);
            this.Controls.Add(this.radDropDownListFontSize);
            this.Controls.Add(this.radDropDownListFontFamily);
            this.Name = "SpanProperties";
            this.Size = new System.Drawing.Size(399, 27);
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFontFamily)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFontSize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radColorBoxForeColor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonUnderline)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonItalic)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonBold)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private Telerik.WinControls.UI.RadDropDownList radDropDownListFontFamily;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListFontSize;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonBold;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonItalic;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonUnderline;
        private Telerik.WinControls.UI.RadColorBox radColorBoxForeColor;
        private Telerik.WinControls.UI.RadSeparator radSeparator1;
        private Telerik.WinControls.UI.RadSeparator radSeparator2;
    }
}
