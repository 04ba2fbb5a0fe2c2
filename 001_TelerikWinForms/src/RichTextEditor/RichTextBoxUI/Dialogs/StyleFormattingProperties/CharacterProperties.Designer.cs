namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    partial class CharacterProperties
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
            this.spanProperties1 = new SpanProperties();
            this.radSeparator1 = new Telerik.WinControls.UI.RadSeparator();
            this.radToggleButtonLeftAlign = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonCenterAlign = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonRightAlign = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonJustify = new Telerik.WinControls.UI.RadToggleButton();
            this.radSeparator2 = new Telerik.WinControls.UI.RadSeparator();
            this.radToggleButtonSingleLineSpacing = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonHalfLineSpacing = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonDoubleLineSpacing = new Telerik.WinControls.UI.RadToggleButton();
            this.radSeparator3 = new Telerik.WinControls.UI.RadSeparator();
            this.radToggleButtonIncreaseLineSpacing = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonDecreaseLineSpacing = new Telerik.WinControls.UI.RadToggleButton();
            this.radSeparator4 = new Telerik.WinControls.UI.RadSeparator();
            this.radToggleButtonOutdent = new Telerik.WinControls.UI.RadToggleButton();
            this.radToggleButtonIndent = new Telerik.WinControls.UI.RadToggleButton();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonLeftAlign)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonCenterAlign)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonRightAlign)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonJustify)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonSingleLineSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonHalfLineSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonDoubleLineSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonIncreaseLineSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonDecreaseLineSpacing)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonOutdent)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonIndent)).BeginInit();
            this.SuspendLayout();
            // 
            // spanProperties1
            // 
            this.spanProperties1.Location = new System.Drawing.Point(1, 2);
            this.spanProperties1.Name = "spanProperties1";
            this.spanProperties1.Size = new System.Drawing.Size(399, 27);
            this.spanProperties1.StyleDefinition = null;
            this.spanProperties1.TabIndex = 0;
            // 
            // radSeparator1
            // 
            this.radSeparator1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)); this.radSeparator1.Location = new System.Drawing.Point(3, 29);
            this.radSeparator1.Name = "radSeparator1";
            this.radSeparator1.Size = new System.Drawing.Size(396, 4);
            this.radSeparator1.TabIndex = 1;
            this.radSeparator1.Text = "radSeparator1";
            // 
            // radToggleButtonLeftAlign
            // 
            this.radToggleButtonLeftAlign.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonLeftAlign.Enabled = false;
            this.radToggleButtonLeftAlign.Image = global::Telerik.WinControls.UI.Properties.Resources.alignleft16;
            this.radToggleButtonLeftAlign.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonLeftAlign.Location = new System.Drawing.Point(3, 36);
            this.radToggleButtonLeftAlign.Name = "radToggleButtonLeftAlign";
            this.radToggleButtonLeftAlign.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonLeftAlign.TabIndex = 2;
            this.radToggleButtonLeftAlign.Text = "Left align";
            // 
            // radToggleButtonCenterAlign
            // 
            this.radToggleButtonCenterAlign.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonCenterAlign.Enabled = false;
            this.radToggleButtonCenterAlign.Image = global::Telerik.WinControls.UI.Properties.Resources.aligncenter16;
            this.radToggleButtonCenterAlign.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonCenterAlign.Location = new System.Drawing.Point(31, 36);
            this.radToggleButtonCenterAlign.Name = "radToggleButtonCenterAlign";
            this.radToggleButtonCenterAlign.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonCenterAlign.TabIndex = 2;
            this.radToggleButtonCenterAlign.Text = "Center align";
            // 
            // radToggleButtonRightAlign
            // 
            this.radToggleButtonRightAlign.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonRightAlign.Enabled = false;
            this.radToggleButtonRightAlign.Image = global::Telerik.WinControls.UI.Properties.Resources.alignright16;
            this.radToggleButtonRightAlign.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonRightAlign.Location = new System.Drawing.Point(59, 36);
            this.radToggleButtonRightAlign.Name = "radToggleButtonRightAlign";
            this.radToggleButtonRightAlign.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonRightAlign.TabIndex = 2;
            this.radToggleButtonRightAlign.Text = "Right align";
            // 
            // radToggleButtonJustify
            // 
            this.radToggleButtonJustify.DisplayStyle = Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonJustify.Enabled = false;
            this.radToggleButtonJustify.Image = global::Telerik.WinControls.UI.Properties.Resources.alignjustify16;
            this.radToggleButtonJustify.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonJustify.Location = new System.Drawing.Point(87, 36);
            this.radToggleButtonJustify.Name = "radToggleButtonJustify";
            this.radToggleButtonJustify.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonJustify.TabIndex = 2;
            this.radToggleButtonJustify.Text = "Justify";
            // 
            // radSeparator2
            // 
            this.radSeparator2.Enabled = false;
            this.radSeparator2.Location = new System.Drawing.Point(113, 36);
            this.radSeparator2.Name = "radSeparator2";
            this.radSeparator2.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator2.ShowShadow = false;
            this.radSeparator2.Size = new System.Drawing.Size(5, 22);
            this.radSeparator2.TabIndex = 3;
            this.radSeparator2.Text = "radSeparator2";
            // 
            // radToggleButtonSingleLineSpacing
            // 
            this.radToggleButtonSingleLineSpacing.DisplayStyle =Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonSingleLineSpacing.Enabled = false;
            this.radToggleButtonSingleLineSpacing.Image = global::Telerik.WinControls.UI.Properties.Resources.lineSpacing_single16;
            this.radToggleButtonSingleLineSpacing.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonSingleLineSpacing.Location = new System.Drawing.Point(122, 36);
            this.radToggleButtonSingleLineSpacing.Name = "radToggleButtonSingleLineSpacing";
            this.radToggleButtonSingleLineSpacing.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonSingleLineSpacing.TabIndex = 2;
            this.radToggleButtonSingleLineSpacing.Text = "Single line spacing";
            // 
            // radToggleButtonHalfLineSpacing
            // 
            this.radToggleButtonHalfLineSpacing.DisplayStyle =Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonHalfLineSpacing.Enabled = false;
            this.radToggleButtonHalfLineSpacing.Image = global::Telerik.WinControls.UI.Properties.Resources.lineSpacing_half16;
            this.radToggleButtonHalfLineSpacing.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonHalfLineSpacing.Location = new System.Drawing.Point(150, 36);
            this.radToggleButtonHalfLineSpacing.Name = "radToggleButtonHalfLineSpacing";
            this.radToggleButtonHalfLineSpacing.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonHalfLineSpacing.TabIndex = 2;
            this.radToggleButtonHalfLineSpacing.Text = "Half line spacing";
            // 
            // radToggleButtonDoubleLineSpacing
            // 
            this.radToggleButtonDoubleLineSpacing.DisplayStyle =Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonDoubleLineSpacing.Enabled = false;
            this.radToggleButtonDoubleLineSpacing.Image = global::Telerik.WinControls.UI.Properties.Resources.lineSpacing_double16;
            this.radToggleButtonDoubleLineSpacing.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonDoubleLineSpacing.Location = new System.Drawing.Point(178, 36);
            this.radToggleButtonDoubleLineSpacing.Name = "radToggleButtonDoubleLineSpacing";
            this.radToggleButtonDoubleLineSpacing.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonDoubleLineSpacing.TabIndex = 2;
            this.radToggleButtonDoubleLineSpacing.Text = "Double line spacing";
            // 
            // radSeparator3
            // 
            this.radSeparator3.Enabled = false;
            this.radSeparator3.Location = new System.Drawing.Point(204, 36);
            this.radSeparator3.Name = "radSeparator3";
            this.radSeparator3.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator3.ShowShadow = false;
            this.radSeparator3.Size = new System.Drawing.Size(5, 22);
            this.radSeparator3.TabIndex = 3;
            this.radSeparator3.Text = "radSeparator2";
            // 
            // radToggleButtonIncreaseLineSpacing
            // 
            this.radToggleButtonIncreaseLineSpacing.DisplayStyle =Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonIncreaseLineSpacing.Enabled = false;
            this.radToggleButtonIncreaseLineSpacing.Image = global::Telerik.WinControls.UI.Properties.Resources.lineSpacing_more16;
            this.radToggleButtonIncreaseLineSpacing.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonIncreaseLineSpacing.Location = new System.Drawing.Point(213, 36);
            this.radToggleButtonIncreaseLineSpacing.Name = "radToggleButtonIncreaseLineSpacing";
            this.radToggleButtonIncreaseLineSpacing.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonIncreaseLineSpacing.TabIndex = 2;
            this.radToggleButtonIncreaseLineSpacing.Text = "Increase line spacing";
            // 
            // radToggleButtonDecreaseLineSpacing
            // 
            this.radToggleButtonDecreaseLineSpacing.DisplayStyle =Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonDecreaseLineSpacing.Enabled = false;
            this.radToggleButtonDecreaseLineSpacing.Image = global::Telerik.WinControls.UI.Properties.Resources.lineSpacing_less16;
            this.radToggleButtonDecreaseLineSpacing.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonDecreaseLineSpacing.Location = new System.Drawing.Point(241, 36);
            this.radToggleButtonDecreaseLineSpacing.Name = "radToggleButtonDecreaseLineSpacing";
            this.radToggleButtonDecreaseLineSpacing.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonDecreaseLineSpacing.TabIndex = 2;
            this.radToggleButtonDecreaseLineSpacing.Text = "Decrease line spacing";
            // 
            // radSeparator4
            // 
            this.radSeparator4.Enabled = false;
            this.radSeparator4.Location = new System.Drawing.Point(267, 36);
            this.radSeparator4.Name = "radSeparator4";
            this.radSeparator4.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.radSeparator4.ShowShadow = false;
            this.radSeparator4.Size = new System.Drawing.Size(5, 22);
            this.radSeparator4.TabIndex = 3;
            this.radSeparator4.Text = "radSeparator2";
            // 
            // radToggleButtonOutdent
            // 
            this.radToggleButtonOutdent.DisplayStyle =Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonOutdent.Enabled = false;
            this.radToggleButtonOutdent.Image = global::Telerik.WinControls.UI.Properties.Resources.outdent16;
            this.radToggleButtonOutdent.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonOutdent.Location = new System.Drawing.Point(276, 36);
            this.radToggleButtonOutdent.Name = "radToggleButtonOutdent";
            this.radToggleButtonOutdent.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonOutdent.TabIndex = 2;
            this.radToggleButtonOutdent.Text = "Decrease indent";
            // 
            // radToggleButtonIndent
            // 
            this.radToggleButtonIndent.DisplayStyle =Telerik.WinControls.DisplayStyle.Image;
            this.radToggleButtonIndent.Enabled = false;
            this.radToggleButtonIndent.Image = global::Telerik.WinControls.UI.Properties.Resources.indent16;
            this.radToggleButtonIndent.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.radToggleButtonIndent.Location = new System.Drawing.Point(304, 36);
            this.radToggleButtonIndent.Name = "radToggleButtonIndent";
            this.radToggleButtonIndent.Size = new System.Drawing.Size(22, 22);
            this.radToggleButtonIndent.TabIndex = 2;
            this.radToggleButtonIndent.Text = "Increase indent";
            // 
            // CharacterProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.radSeparator4);
            this.Controls.Add(this.radSeparator3);
            this.Controls.Add(this.radSeparator2);
            this.Controls.Add(this.radToggleButtonDecreaseLineSpacing);
            this.Controls.Add(this.radToggleButtonDoubleLineSpacing);
            this.Controls.Add(this.radToggleButtonJustify);
            this.Controls.Add(this.radToggleButtonIncreaseLineSpacing);
            this.Controls.Add(this.radToggleButtonIndent);
            this.Controls.Add(this.radToggleButtonHalfLineSpacing);
            this.Controls.Add(this.radToggleButtonRightAlign);
            this.Controls.Add(this.radToggleButtonOutdent);
            this.Controls.Add(this.radToggleButtonSingleLineSpacing);
            this.Controls.Add(this.radToggleButtonCenterAlign);
            this.Controls.Add(this.radToggleButtonLeftAlign);
            this.Controls.Add(this.radSeparator1);
            this.Controls.Add(this.spanProperties1);
            this.Name = "CharacterProperties";
            this.Size = new System.Drawing.Size(400, 60);
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonLeftAlign)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonCenterAlign)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonRightAlign)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonJustify)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonSingleLineSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonHalfLineSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonDoubleLineSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonIncreaseLineSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonDecreaseLineSpacing)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSeparator4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonOutdent)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radToggleButtonIndent)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private SpanProperties spanProperties1;
        private Telerik.WinControls.UI.RadSeparator radSeparator1;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonLeftAlign;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonCenterAlign;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonRightAlign;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonJustify;
        private Telerik.WinControls.UI.RadSeparator radSeparator2;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonSingleLineSpacing;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonHalfLineSpacing;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonDoubleLineSpacing;
        private Telerik.WinControls.UI.RadSeparator radSeparator3;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonIncreaseLineSpacing;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonDecreaseLineSpacing;
        private Telerik.WinControls.UI.RadSeparator radSeparator4;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonOutdent;
        private Telerik.WinControls.UI.RadToggleButton radToggleButtonIndent;
    }
}
