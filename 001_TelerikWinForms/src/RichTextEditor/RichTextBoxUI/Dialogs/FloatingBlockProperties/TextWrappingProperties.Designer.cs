using Telerik.WinControls.UI;
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.FloatingBlockProperties
{
    public partial class TextWrappingProperties : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components;
        private RadLabel radLabelWrappingStyle;
        private RadLabel radLabelWrapText;
        private RadLabel radLabelDistanceFromText;
        private RadLabel radLabelTop;
        private RadLabel radLabelBottom;
        private RadLabel radLabelLeft;
        private RadLabel radLabelRight;
        private RadToggleButton wrappingStyleInLineWithTextButton;
        private RadToggleButton wrappingStyleSquareButton;
        private RadToggleButton wrappingStyleBehindTextButton;
        private RadToggleButton wrappingStyleInFrontOfTextButton;
        private RadToggleButton wrappingStyleTopAndBottomButton;
        private RadLabel radLabelInLineWithText;
        private RadLabel radLabelSquare;
        private RadLabel radLabelBehindText;
        private RadLabel radLabelInFrontOfText;
        private RadLabel radLabelTopAndBottom;
        private RadRadioButton radWrapTextBothSides;
        private RadRadioButton radWrapTextLeft;
        private RadRadioButton radWrapTextRight;
        private RadSpinEditor numTop;
        private RadSpinEditor numBottom;
        private RadSpinEditor numLeft;
        private RadSpinEditor numRight;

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

        #region Design implementation

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.radLabelWrappingStyle = new Telerik.WinControls.UI.RadLabel();
            this.radLabelWrapText = new Telerik.WinControls.UI.RadLabel();
            this.radLabelDistanceFromText = new Telerik.WinControls.UI.RadLabel();
            this.radLabelTop = new Telerik.WinControls.UI.RadLabel();
            this.radLabelBottom = new Telerik.WinControls.UI.RadLabel();
            this.radLabelLeft = new Telerik.WinControls.UI.RadLabel();
            this.radLabelRight = new Telerik.WinControls.UI.RadLabel();
            this.wrappingStyleInLineWithTextButton = new Telerik.WinControls.UI.RadToggleButton();
            this.wrappingStyleSquareButton = new Telerik.WinControls.UI.RadToggleButton();
            this.wrappingStyleBehindTextButton = new Telerik.WinControls.UI.RadToggleButton();
            this.wrappingStyleInFrontOfTextButton = new Telerik.WinControls.UI.RadToggleButton();
            this.wrappingStyleTopAndBottomButton = new Telerik.WinControls.UI.RadToggleButton();
            this.radLabelInLineWithText = new Telerik.WinControls.UI.RadLabel();
            this.radLabelSquare = new Telerik.WinControls.UI.RadLabel();
            this.radLabelBehindText = new Telerik.WinControls.UI.RadLabel();
            this.radLabelInFrontOfText = new Telerik.WinControls.UI.RadLabel();
            this.radLabelTopAndBottom = new Telerik.WinControls.UI.RadLabel();
            this.radWrapTextBothSides = new Telerik.WinControls.UI.RadRadioButton();
            this.radWrapTextLeft = new Telerik.WinControls.UI.RadRadioButton();
            this.radWrapTextRight = new Telerik.WinControls.UI.RadRadioButton();
            this.numTop = new Telerik.WinControls.UI.RadSpinEditor();
            this.numBottom = new Telerik.WinControls.UI.RadSpinEditor();
            this.numLeft = new Telerik.WinControls.UI.RadSpinEditor();
            this.numRight = new Telerik.WinControls.UI.RadSpinEditor();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelWrappingStyle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelWrapText)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelDistanceFromText)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelLeft)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.wrappingStyleInLineWithTextButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.wrappingStyleSquareButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.wrappingStyleBehindTextButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.wrappingStyleInFrontOfTextButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.wrappingStyleTopAndBottomButton)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelInLineWithText)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelSquare)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelBehindText)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelInFrontOfText)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelTopAndBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radWrapTextBothSides)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radWrapTextLeft)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radWrapTextRight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTop)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBottom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLeft)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRight)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabelWrappingStyle
            // 
            this.radLabelWrappingStyle.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabelWrappingStyle.Location = new System.Drawing.Point(3, 13);
            this.radLabelWrappingStyle.Name = "radLabelWrappingStyle";
            this.radLabelWrappingStyle.Size = new System.Drawing.Size(87, 18);
            this.radLabelWrappingStyle.TabIndex = 0;
            this.radLabelWrappingStyle.Text = "Wrapping style";
            // 
            // radLabelWrapText
            // 
            this.radLabelWrapText.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabelWrapText.Location = new System.Drawing.Point(3, 231);
            this.radLabelWrapText.Name = "radLabelWrapText";
            this.radLabelWrapText.Size = new System.Drawing.Size(60, 18);
            this.radLabelWrapText.TabIndex = 0;
            this.radLabelWrapText.Text = "Wrap text";
            // 
            // radLabelDistanceFromText
            // 
            this.radLabelDistanceFromText.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabelDistanceFromText.Location = new System.Drawing.Point(3, 289);
            this.radLabelDistanceFromText.Name = "radLabelDistanceFromText";
            this.radLabelDistanceFromText.Size = new System.Drawing.Size(105, 18);
            this.radLabelDistanceFromText.TabIndex = 0;
            this.radLabelDistanceFromText.Text = "Distance from text";
            // 
            // radLabelTop
            // 
            this.radLabelTop.Location = new System.Drawing.Point(32, 328);
            this.radLabelTop.Name = "radLabelTop";
            this.radLabelTop.Size = new System.Drawing.Size(25, 18);
            this.radLabelTop.TabIndex = 0;
            this.radLabelTop.Text = "Top";
            // 
            // radLabelBottom
            // 
            this.radLabelBottom.Location = new System.Drawing.Point(32, 359);
            this.radLabelBottom.Name = "radLabelBottom";
            this.radLabelBottom.Size = new System.Drawing.Size(43, 18);
            this.radLabelBottom.TabIndex = 0;
            this.radLabelBottom.Text = "Bottom";
            // 
            // radLabelLeft
            // 
            this.radLabelLeft.Location = new System.Drawing.Point(331, 328);
            this.radLabelLeft.Name = "radLabelLeft";
            this.radLabelLeft.Size = new System.Drawing.Size(25, 18);
            this.radLabelLeft.TabIndex = 0;
            this.radLabelLeft.Text = "Left";
            // 
            // radLabelRight
            // 
            this.radLabelRight.Location = new System.Drawing.Point(331, 359);
            this.radLabelRight.Name = "radLabelRight";
            this.radLabelRight.Size = new System.Drawing.Size(33, 18);
            this.radLabelRight.TabIndex = 0;
            this.radLabelRight.Text = "Right";
            // 
            // wrappingStyleInLineWithTextButton
            // 
            this.wrappingStyleInLineWithTextButton.Image = global::Telerik.WinControls.UI.Properties.Resources.WrappingTextInLineWithText54;
            this.wrappingStyleInLineWithTextButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.wrappingStyleInLineWithTextButton.Location = new System.Drawing.Point(32, 37);
            this.wrappingStyleInLineWithTextButton.Name = "wrappingStyleInLineWithTextButton";
            this.wrappingStyleInLineWithTextButton.Size = new System.Drawing.Size(60, 60);
            this.wrappingStyleInLineWithTextButton.TabIndex = 1;
            this.wrappingStyleInLineWithTextButton.ToggleStateChanged += new StateChangedEventHandler(this.WrappingStyleButtons_ToggleStateChanged);
            // 
            // wrappingStyleSquareButton
            // 
            this.wrappingStyleSquareButton.Image = global::Telerik.WinControls.UI.Properties.Resources.WrappingTextSquare54;
            this.wrappingStyleSquareButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.wrappingStyleSquareButton.Location = new System.Drawing.Point(157, 36);
            this.wrappingStyleSquareButton.Name = "wrappingStyleSquareButton";
            this.wrappingStyleSquareButton.Size = new System.Drawing.Size(60, 60);
            this.wrappingStyleSquareButton.TabIndex = 2;
            this.wrappingStyleSquareButton.ToggleStateChanged += new StateChangedEventHandler(this.WrappingStyleButtons_ToggleStateChanged);
            // 
            // wrappingStyleBehindTextButton
            // 
            this.wrappingStyleBehindTextButton.Image = global::Telerik.WinControls.UI.Properties.Resources.WrappingTextBehindText54;
            this.wrappingStyleBehindTextButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.wrappingStyleBehindTextButton.Location = new System.Drawing.Point(282, 35);
            this.wrappingStyleBehindTextButton.Name = "wrappingStyleBehindTextButton";
            this.wrappingStyleBehindTextButton.Size = new System.Drawing.Size(60, 60);
            this.wrappingStyleBehindTextButton.TabIndex = 3;
            this.wrappingStyleBehindTextButton.ToggleStateChanged += new StateChangedEventHandler(this.WrappingStyleButtons_ToggleStateChanged);
            // 
            // wrappingStyleInFrontOfTextButton
            // 
            this.wrappingStyleInFrontOfTextButton.Image = global::Telerik.WinControls.UI.Properties.Resources.WrappingTextInFrontOfText54;
            this.wrappingStyleInFrontOfTextButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.wrappingStyleInFrontOfTextButton.Location = new System.Drawing.Point(407, 35);
            this.wrappingStyleInFrontOfTextButton.Name = "wrappingStyleInFrontOfTextButton";
            this.wrappingStyleInFrontOfTextButton.Size = new System.Drawing.Size(60, 60);
            this.wrappingStyleInFrontOfTextButton.TabIndex = 4;
            this.wrappingStyleInFrontOfTextButton.ToggleStateChanged += new StateChangedEventHandler(this.WrappingStyleButtons_ToggleStateChanged);
            // 
            // wrappingStyleTopAndBottomButton
            // 
            this.wrappingStyleTopAndBottomButton.Image = global::Telerik.WinControls.UI.Properties.Resources.WrappingTextTopAndBottom54;
            this.wrappingStyleTopAndBottomButton.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.wrappingStyleTopAndBottomButton.Location = new System.Drawing.Point(32, 134);
            this.wrappingStyleTopAndBottomButton.Name = "wrappingStyleTopAndBottomButton";
            this.wrappingStyleTopAndBottomButton.Size = new System.Drawing.Size(60, 60);
            this.wrappingStyleTopAndBottomButton.TabIndex = 5;
            this.wrappingStyleTopAndBottomButton.ToggleStateChanged += new StateChangedEventHandler(this.WrappingStyleButtons_ToggleStateChanged);
            // 
            // radLabelInLineWithText
            // 
            this.radLabelInLineWithText.AutoSize = false;
            this.radLabelInLineWithText.Location = new System.Drawing.Point(0, 103);
            this.radLabelInLineWithText.Name = "radLabelInLineWithText";
            this.radLabelInLineWithText.Size = new System.Drawing.Size(125, 25);
            this.radLabelInLineWithText.TabIndex = 0;
            this.radLabelInLineWithText.Text = "In line with text";
            this.radLabelInLineWithText.TextAlignment = System.Drawing.ContentAlignment.TopCenter;
            this.radLabelInLineWithText.TextWrap = false;
            // 
            // radLabelSquare
            // 
            this.radLabelSquare.AutoSize = false;
            this.radLabelSquare.Location = new System.Drawing.Point(125, 103);
            this.radLabelSquare.Name = "radLabelSquare";
            this.radLabelSquare.Size = new System.Drawing.Size(125, 25);
            this.radLabelSquare.TabIndex = 0;
            this.radLabelSquare.Text = "Square";
            this.radLabelSquare.TextAlignment = System.Drawing.ContentAlignment.TopCenter;
            this.radLabelSquare.TextWrap = false;
            // 
            // radLabelBehindText
            // 
            this.radLabelBehindText.AutoSize = false;
            this.radLabelBehindText.Location = new System.Drawing.Point(250, 103);
            this.radLabelBehindText.Name = "radLabelBehindText";
            this.radLabelBehindText.Size = new System.Drawing.Size(125, 25);
            this.radLabelBehindText.TabIndex = 0;
            this.radLabelBehindText.Text = "Behind text";
            this.radLabelBehindText.TextAlignment = System.Drawing.ContentAlignment.TopCenter;
            this.radLabelBehindText.TextWrap = false;
            // 
            // radLabelInFrontOfText
            // 
            this.radLabelInFrontOfText.AutoSize = false;
            this.radLabelInFrontOfText.Location = new System.Drawing.Point(375, 103);
            this.radLabelInFrontOfText.Name = "radLabelInFrontOfText";
            this.radLabelInFrontOfText.Size = new System.Drawing.Size(125, 25);
            this.radLabelInFrontOfText.TabIndex = 0;
            this.radLabelInFrontOfText.Text = "In front of text";
            this.radLabelInFrontOfText.TextAlignment = System.Drawing.ContentAlignment.TopCenter;
            this.radLabelInFrontOfText.TextWrap = false;
            // 
            // radLabelTopAndBottom
            // 
            this.radLabelTopAndBottom.AutoSize = false;
            this.radLabelTopAndBottom.Location = new System.Drawing.Point(0, 200);
            this.radLabelTopAndBottom.Name = "radLabelTopAndBottom";
            this.radLabelTopAndBottom.Size = new System.Drawing.Size(125, 25);
            this.radLabelTopAndBottom.TabIndex = 0;
            this.radLabelTopAndBottom.Text = "Top and bottom";
            this.radLabelTopAndBottom.TextAlignment = System.Drawing.ContentAlignment.TopCenter;
            this.radLabelTopAndBottom.TextWrap = false;
            // 
            // radWrapTextBothSides
            // 
            this.radWrapTextBothSides.CheckState = System.Windows.Forms.CheckState.Checked;
            this.radWrapTextBothSides.Location = new System.Drawing.Point(32, 255);
            this.radWrapTextBothSides.Name = "radWrapTextBothSides";
            this.radWrapTextBothSides.Size = new System.Drawing.Size(72, 18);
            this.radWrapTextBothSides.TabIndex = 6;
            this.radWrapTextBothSides.TabStop = true;
            this.radWrapTextBothSides.Text = "Both sides";
            this.radWrapTextBothSides.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On;
            // 
            // radWrapTextLeft
            // 
            this.radWrapTextLeft.Location = new System.Drawing.Point(191, 254);
            this.radWrapTextLeft.Name = "radWrapTextLeft";
            this.radWrapTextLeft.Size = new System.Drawing.Size(63, 18);
            this.radWrapTextLeft.TabIndex = 7;
            this.radWrapTextLeft.Text = "Left only";
            // 
            // radWrapTextRight
            // 
            this.radWrapTextRight.Location = new System.Drawing.Point(341, 254);
            this.radWrapTextRight.Name = "radWrapTextRight";
            this.radWrapTextRight.Size = new System.Drawing.Size(71, 18);
            this.radWrapTextRight.TabIndex = 8;
            this.radWrapTextRight.Text = "Right only";
            // 
            // numTop
            // 
            this.numTop.Location = new System.Drawing.Point(98, 326);
            this.numTop.Name = "numTop";
            this.numTop.Size = new System.Drawing.Size(74, 20);
            this.numTop.TabIndex = 9;
            this.numTop.TabStop = false;
            // 
            // numBottom
            // 
            this.numBottom.Location = new System.Drawing.Point(98, 357);
            this.numBottom.Name = "numBottom";
            this.numBottom.Size = new System.Drawing.Size(74, 20);
            this.numBottom.TabIndex = 10;
            this.numBottom.TabStop = false;
            // 
            // numLeft
            // 
            this.numLeft.Location = new System.Drawing.Point(393, 326);
            this.numLeft.Name = "numLeft";
            this.numLeft.Size = new System.Drawing.Size(74, 20);
            this.numLeft.TabIndex = 11;
            this.numLeft.TabStop = false;
            // 
            // numRight
            // 
            this.numRight.Location = new System.Drawing.Point(392, 358);
            this.numRight.Name = "numRight";
            this.numRight.Size = new System.Drawing.Size(74, 20);
            this.numRight.TabIndex = 12;
            this.numRight.TabStop = false;
            // 
            // TextWrappingProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.numRight);
            this.Controls.Add(this.numLeft);
            this.Controls.Add(this.numBottom);
            this.Controls.Add(this.numTop);
            this.Controls.Add(this.radWrapTextRight);
            this.Controls.Add(this.radWrapTextLeft);
            this.Controls.Add(this.radWrapTextBothSides);
            this.Controls.Add(this.wrappingStyleTopAndBottomButton);
            this.Controls.Add(this.wrappingStyleInFrontOfTextButton);
            this.Controls.Add(this.wrappingStyleBehindTextButton);
            this.Controls.Add(this.wrappingStyleSquareButton);
            this.Controls.Add(this.wrappingStyleInLineWithTextButton);
            this.Controls.Add(this.radLabelRight);
            this.Controls.Add(this.radLabelLeft);
            this.Controls.Add(this.radLabelBottom);
            this.Controls.Add(this.radLabelTop);
            this.Controls.Add(this.radLabelDistanceFromText);
            this.Controls.Add(this.radLabelTopAndBottom);
            this.Controls.Add(this.radLabelInFrontOfText);
            this.Controls.Add(this.radLabelBehindText);
            this.Controls.Add(this.radLabelSquare);
            this.Controls.Add(this.radLabelInLineWithText);
            this.Controls.Add(this.radLabelWrapText);
            this.Controls.Add(this.radLabelWrappingStyle);
            this.Name = "TextWrappingProperties";
            this.Size = new System.Drawing.Size(500, 388);
            ((System.ComponentModel.ISupportInitialize)(this.radLabelWrappingStyle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelWrapText)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelDistanceFromText)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelLeft)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.wrappingStyleInLineWithTextButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.wrappingStyleSquareButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.wrappingStyleBehindTextButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.wrappingStyleInFrontOfTextButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.wrappingStyleTopAndBottomButton)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelInLineWithText)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelSquare)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelBehindText)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelInFrontOfText)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelTopAndBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radWrapTextBothSides)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radWrapTextLeft)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radWrapTextRight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTop)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numBottom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLeft)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRight)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
