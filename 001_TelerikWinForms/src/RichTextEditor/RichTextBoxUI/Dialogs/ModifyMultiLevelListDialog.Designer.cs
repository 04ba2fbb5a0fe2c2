namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs 
{
    using Telerik.WinControls.UI;

    partial class ModifyMultiLevelListDialog
    {
	private Telerik.WinControls.UI.RadLabel radLabel1;
        private Telerik.WinControls.UI.RadLabel radLabel10;
        private Telerik.WinControls.UI.RadLabel radLabel11;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListLevelNumberFrom;
        private Telerik.WinControls.UI.RadSpinEditor radSpinEditorStartingIndex;
        private Telerik.WinControls.UI.RadTextBoxControl radTextBoxControlLevel1;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        private Telerik.WinControls.UI.RadTextBoxControl radTextBoxControlLevel2;
        private Telerik.WinControls.UI.RadLabel radLabel3;
        private Telerik.WinControls.UI.RadTextBoxControl radTextBoxControlLevel3;
        private Telerik.WinControls.UI.RadLabel radLabel4;
        private Telerik.WinControls.UI.RadTextBoxControl radTextBoxControlLevel4;
        private Telerik.WinControls.UI.RadLabel radLabel5;
        private Telerik.WinControls.UI.RadTextBoxControl radTextBoxControlLevel5;
        private Telerik.WinControls.UI.RadLabel radLabel6;
        private Telerik.WinControls.UI.RadTextBoxControl radTextBoxControlLevel6;
        private Telerik.WinControls.UI.RadLabel radLabel7;
        private Telerik.WinControls.UI.RadTextBoxControl radTextBoxControlLevel7;
        private Telerik.WinControls.UI.RadLabel radLabel8;
        private Telerik.WinControls.UI.RadTextBoxControl radTextBoxControlLevel8;
        private Telerik.WinControls.UI.RadLabel radLabel9;
        private Telerik.WinControls.UI.RadTextBoxControl radTextBoxControlLevel9;
        private Telerik.WinControls.UI.RadButton radButtonCancel;
        private Telerik.WinControls.UI.RadButton radButtonOK;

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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
			this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
			this.radLabel10 = new Telerik.WinControls.UI.RadLabel();
			this.radLabel11 = new Telerik.WinControls.UI.RadLabel();
			this.radDropDownListLevelNumberFrom = new Telerik.WinControls.UI.RadDropDownList();
			this.radSpinEditorStartingIndex = new Telerik.WinControls.UI.RadSpinEditor();
			this.radTextBoxControlLevel1 = new Telerik.WinControls.UI.RadTextBoxControl();
			this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
			this.radTextBoxControlLevel2 = new Telerik.WinControls.UI.RadTextBoxControl();
			this.radLabel3 = new Telerik.WinControls.UI.RadLabel();
			this.radTextBoxControlLevel3 = new Telerik.WinControls.UI.RadTextBoxControl();
			this.radLabel4 = new Telerik.WinControls.UI.RadLabel();
			this.radTextBoxControlLevel4 = new Telerik.WinControls.UI.RadTextBoxControl();
			this.radLabel5 = new Telerik.WinControls.UI.RadLabel();
			this.radTextBoxControlLevel5 = new Telerik.WinControls.UI.RadTextBoxControl();
			this.radLabel6 = new Telerik.WinControls.UI.RadLabel();
			this.radTextBoxControlLevel6 = new Telerik.WinControls.UI.RadTextBoxControl();
			this.radLabel7 = new Telerik.WinControls.UI.RadLabel();
			this.radTextBoxControlLevel7 = new Telerik.WinControls.UI.RadTextBoxControl();
			this.radLabel8 = new Telerik.WinControls.UI.RadLabel();
			this.radTextBoxControlLevel8 = new Telerik.WinControls.UI.RadTextBoxControl();
			this.radLabel9 = new Telerik.WinControls.UI.RadLabel();
			this.radTextBoxControlLevel9 = new Telerik.WinControls.UI.RadTextBoxControl();
			this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
			this.radButtonOK = new Telerik.WinControls.UI.RadButton();
			((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel10)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel11)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radDropDownListLevelNumberFrom)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radSpinEditorStartingIndex)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel3)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel3)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel4)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel4)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel5)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel5)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel6)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel6)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel7)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel7)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel8)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel8)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel9)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel9)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// radLabel1
			// 
			this.radLabel1.Location = new System.Drawing.Point(13, 13);
			this.radLabel1.Name = "radLabel1";
			this.radLabel1.Size = new System.Drawing.Size(41, 18);
			this.radLabel1.TabIndex = 0;
			this.radLabel1.Text = "Level 1";
			// 
			// radLabel10
			// 
			this.radLabel10.Location = new System.Drawing.Point(245, 13);
			this.radLabel10.Name = "radLabel10";
			this.radLabel10.Size = new System.Drawing.Size(140, 18);
			this.radLabel10.TabIndex = 0;
			this.radLabel10.Text = "Include level number from:";
			// 
			// radLabel11
			// 
			this.radLabel11.Location = new System.Drawing.Point(245, 65);
			this.radLabel11.Name = "radLabel11";
			this.radLabel11.Size = new System.Drawing.Size(78, 18);
			this.radLabel11.TabIndex = 0;
			this.radLabel11.Text = "Starting index:";
			// 
			// radDropDownListLevelNumberFrom
			// 
			this.radDropDownListLevelNumberFrom.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
			this.radDropDownListLevelNumberFrom.Location = new System.Drawing.Point(245, 36);
			this.radDropDownListLevelNumberFrom.Name = "radDropDownListLevelNumberFrom";
			this.radDropDownListLevelNumberFrom.Size = new System.Drawing.Size(165, 20);
			this.radDropDownListLevelNumberFrom.TabIndex = 1;
			this.radDropDownListLevelNumberFrom.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListLevelNumberFrom_SelectedIndexChanged);
			// 
			// radSpinEditorStartingIndex
			// 
			this.radSpinEditorStartingIndex.Location = new System.Drawing.Point(342, 62);
			this.radSpinEditorStartingIndex.Maximum = new decimal(new int[] {
										 10000,
										 0,
										 0,
										 0});
			this.radSpinEditorStartingIndex.Minimum = new decimal(new int[] {
										 1,
										 0,
										 0,
										 0});
			this.radSpinEditorStartingIndex.Name = "radSpinEditorStartingIndex";
			this.radSpinEditorStartingIndex.Size = new System.Drawing.Size(68, 20);
			this.radSpinEditorStartingIndex.TabIndex = 2;
			this.radSpinEditorStartingIndex.TabStop = false;
			this.radSpinEditorStartingIndex.Value = new decimal(new int[] {
										 1,
										 0,
										 0,
										 0});
			this.radSpinEditorStartingIndex.ValueChanged += new System.EventHandler(this.radSpinEditorStartingIndex_ValueChanged);
			// 
			// radTextBoxControlLevel1
			// 
			this.radTextBoxControlLevel1.Location = new System.Drawing.Point(64, 10);
			this.radTextBoxControlLevel1.Name = "radTextBoxControlLevel1";
			this.radTextBoxControlLevel1.Size = new System.Drawing.Size(164, 20);
			this.radTextBoxControlLevel1.TabIndex = 3;
			this.radTextBoxControlLevel1.Tag = "1";
			this.radTextBoxControlLevel1.TextChanged += new System.EventHandler(this.radTextBoxControlLevel_TextChanged);
			this.radTextBoxControlLevel1.Enter += new System.EventHandler(this.radTextBoxControlLevel_Enter);
			// 
			// radLabel2
			// 
			this.radLabel2.Location = new System.Drawing.Point(13, 39);
			this.radLabel2.Name = "radLabel2";
			this.radLabel2.Size = new System.Drawing.Size(41, 18);
			this.radLabel2.TabIndex = 0;
			this.radLabel2.Text = "Level 2";
			// 
			// radTextBoxControlLevel2
			// 
			this.radTextBoxControlLevel2.Location = new System.Drawing.Point(64, 36);
			this.radTextBoxControlLevel2.Name = "radTextBoxControlLevel2";
			this.radTextBoxControlLevel2.Size = new System.Drawing.Size(164, 20);
			this.radTextBoxControlLevel2.TabIndex = 3;
			this.radTextBoxControlLevel2.Tag = "2";
			this.radTextBoxControlLevel2.TextChanged += new System.EventHandler(this.radTextBoxControlLevel_TextChanged);
			this.radTextBoxControlLevel2.Enter += new System.EventHandler(this.radTextBoxControlLevel_Enter);
			// 
			// radLabel3
			// 
			this.radLabel3.Location = new System.Drawing.Point(13, 65);
			this.radLabel3.Name = "radLabel3";
			this.radLabel3.Size = new System.Drawing.Size(41, 18);
			this.radLabel3.TabIndex = 0;
			this.radLabel3.Text = "Level 3";
			// 
			// radTextBoxControlLevel3
			// 
			this.radTextBoxControlLevel3.Location = new System.Drawing.Point(64, 62);
			this.radTextBoxControlLevel3.Name = "radTextBoxControlLevel3";
			this.radTextBoxControlLevel3.Size = new System.Drawing.Size(164, 20);
			this.radTextBoxControlLevel3.TabIndex = 3;
			this.radTextBoxControlLevel3.Tag = "3";
			this.radTextBoxControlLevel3.TextChanged += new System.EventHandler(this.radTextBoxControlLevel_TextChanged);
			this.radTextBoxControlLevel3.Enter += new System.EventHandler(this.radTextBoxControlLevel_Enter);
			// 
			// radLabel4
			// 
			this.radLabel4.Location = new System.Drawing.Point(13, 91);
			this.radLabel4.Name = "radLabel4";
			this.radLabel4.Size = new System.Drawing.Size(41, 18);
			this.radLabel4.TabIndex = 0;
			this.radLabel4.Text = "Level 4";
			// 
			// radTextBoxControlLevel4
			// 
			this.radTextBoxControlLevel4.Location = new System.Drawing.Point(64, 88);
			this.radTextBoxControlLevel4.Name = "radTextBoxControlLevel4";
			this.radTextBoxControlLevel4.Size = new System.Drawing.Size(164, 20);
			this.radTextBoxControlLevel4.TabIndex = 3;
			this.radTextBoxControlLevel4.Tag = "4";
			this.radTextBoxControlLevel4.TextChanged += new System.EventHandler(this.radTextBoxControlLevel_TextChanged);
			this.radTextBoxControlLevel4.Enter += new System.EventHandler(this.radTextBoxControlLevel_Enter);
			// 
			// radLabel5
			// 
			this.radLabel5.Location = new System.Drawing.Point(13, 117);
			this.radLabel5.Name = "radLabel5";
			this.radLabel5.Size = new System.Drawing.Size(41, 18);
			this.radLabel5.TabIndex = 0;
			this.radLabel5.Text = "Level 5";
			// 
			// radTextBoxControlLevel5
			// 
			this.radTextBoxControlLevel5.Location = new System.Drawing.Point(64, 114);
			this.radTextBoxControlLevel5.Name = "radTextBoxControlLevel5";
			this.radTextBoxControlLevel5.Size = new System.Drawing.Size(164, 20);
			this.radTextBoxControlLevel5.TabIndex = 3;
			this.radTextBoxControlLevel5.Tag = "5";
			this.radTextBoxControlLevel5.TextChanged += new System.EventHandler(this.radTextBoxControlLevel_TextChanged);
			this.radTextBoxControlLevel5.Enter += new System.EventHandler(this.radTextBoxControlLevel_Enter);
			// 
			// radLabel6
			// 
			this.radLabel6.Location = new System.Drawing.Point(13, 143);
			this.radLabel6.Name = "radLabel6";
			this.radLabel6.Size = new System.Drawing.Size(41, 18);
			this.radLabel6.TabIndex = 0;
			this.radLabel6.Text = "Level 6";
			// 
			// radTextBoxControlLevel6
			// 
			this.radTextBoxControlLevel6.Location = new System.Drawing.Point(64, 140);
			this.radTextBoxControlLevel6.Name = "radTextBoxControlLevel6";
			this.radTextBoxControlLevel6.Size = new System.Drawing.Size(164, 20);
			this.radTextBoxControlLevel6.TabIndex = 3;
			this.radTextBoxControlLevel6.Tag = "6";
			this.radTextBoxControlLevel6.TextChanged += new System.EventHandler(this.radTextBoxControlLevel_TextChanged);
			this.radTextBoxControlLevel6.Enter += new System.EventHandler(this.radTextBoxControlLevel_Enter);
			// 
			// radLabel7
			// 
			this.radLabel7.Location = new System.Drawing.Point(13, 169);
			this.radLabel7.Name = "radLabel7";
			this.radLabel7.Size = new System.Drawing.Size(41, 18);
			this.radLabel7.TabIndex = 0;
			this.radLabel7.Text = "Level 7";
			// 
			// radTextBoxControlLevel7
			// 
			this.radTextBoxControlLevel7.Location = new System.Drawing.Point(64, 166);
			this.radTextBoxControlLevel7.Name = "radTextBoxControlLevel7";
			this.radTextBoxControlLevel7.Size = new System.Drawing.Size(164, 20);
			this.radTextBoxControlLevel7.TabIndex = 3;
			this.radTextBoxControlLevel7.Tag = "7";
			this.radTextBoxControlLevel7.TextChanged += new System.EventHandler(this.radTextBoxControlLevel_TextChanged);
			this.radTextBoxControlLevel7.Enter += new System.EventHandler(this.radTextBoxControlLevel_Enter);
			// 
			// radLabel8
			// 
			this.radLabel8.Location = new System.Drawing.Point(13, 195);
			this.radLabel8.Name = "radLabel8";
			this.radLabel8.Size = new System.Drawing.Size(41, 18);
			this.radLabel8.TabIndex = 0;
			this.radLabel8.Text = "Level 8";
			// 
			// radTextBoxControlLevel8
			// 
			this.radTextBoxControlLevel8.Location = new System.Drawing.Point(64, 192);
			this.radTextBoxControlLevel8.Name = "radTextBoxControlLevel8";
			this.radTextBoxControlLevel8.Size = new System.Drawing.Size(164, 20);
			this.radTextBoxControlLevel8.TabIndex = 3;
			this.radTextBoxControlLevel8.Tag = "8";
			this.radTextBoxControlLevel8.TextChanged += new System.EventHandler(this.radTextBoxControlLevel_TextChanged);
			this.radTextBoxControlLevel8.Enter += new System.EventHandler(this.radTextBoxControlLevel_Enter);
			// 
			// radLabel9
			// 
			this.radLabel9.Location = new System.Drawing.Point(13, 221);
			this.radLabel9.Name = "radLabel9";
			this.radLabel9.Size = new System.Drawing.Size(41, 18);
			this.radLabel9.TabIndex = 0;
			this.radLabel9.Text = "Level 9";
			// 
			// radTextBoxControlLevel9
			// 
			this.radTextBoxControlLevel9.Location = new System.Drawing.Point(64, 218);
			this.radTextBoxControlLevel9.Name = "radTextBoxControlLevel9";
			this.radTextBoxControlLevel9.Size = new System.Drawing.Size(164, 20);
			this.radTextBoxControlLevel9.TabIndex = 3;
			this.radTextBoxControlLevel9.Tag = "9";
			this.radTextBoxControlLevel9.TextChanged += new System.EventHandler(this.radTextBoxControlLevel_TextChanged);
			this.radTextBoxControlLevel9.Enter += new System.EventHandler(this.radTextBoxControlLevel_Enter);
			// 
			// radButtonCancel
			// 
			this.radButtonCancel.Location = new System.Drawing.Point(330, 252);
			this.radButtonCancel.Name = "radButtonCancel";
			this.radButtonCancel.Size = new System.Drawing.Size(80, 22);
			this.radButtonCancel.TabIndex = 4;
			this.radButtonCancel.Text = "Cancel";
			this.radButtonCancel.Click += new System.EventHandler(this.radButtonCancel_Click);
			// 
			// radButtonOK
			// 
			this.radButtonOK.Location = new System.Drawing.Point(244, 252);
			this.radButtonOK.Name = "radButtonOK";
			this.radButtonOK.Size = new System.Drawing.Size(80, 22);
			this.radButtonOK.TabIndex = 4;
			this.radButtonOK.Text = "OK";
			this.radButtonOK.Click += new System.EventHandler(this.radButtonOK_Click);
			// 
			// ModifyMultiLevelListDialog
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(418, 284);
			this.Controls.Add(this.radButtonOK);
			this.Controls.Add(this.radButtonCancel);
			this.Controls.Add(this.radTextBoxControlLevel9);
			this.Controls.Add(this.radTextBoxControlLevel8);
			this.Controls.Add(this.radTextBoxControlLevel7);
			this.Controls.Add(this.radTextBoxControlLevel6);
			this.Controls.Add(this.radTextBoxControlLevel5);
			this.Controls.Add(this.radLabel9);
			this.Controls.Add(this.radTextBoxControlLevel4);
			this.Controls.Add(this.radLabel8);
			this.Controls.Add(this.radTextBoxControlLevel3);
			this.Controls.Add(this.radLabel7);
			this.Controls.Add(this.radTextBoxControlLevel2);
			this.Controls.Add(this.radLabel6);
			this.Controls.Add(this.radTextBoxControlLevel1);
			this.Controls.Add(this.radLabel5);
			this.Controls.Add(this.radSpinEditorStartingIndex);
			this.Controls.Add(this.radLabel4);
			this.Controls.Add(this.radDropDownListLevelNumberFrom);
			this.Controls.Add(this.radLabel3);
			this.Controls.Add(this.radLabel11);
			this.Controls.Add(this.radLabel2);
			this.Controls.Add(this.radLabel10);
			this.Controls.Add(this.radLabel1);
			this.Name = "ModifyMultiLevelListDialog";
			this.RootElement.ApplyShapeToControl = true;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Modify Multilevel List";
			((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel10)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel11)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radDropDownListLevelNumberFrom)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radSpinEditorStartingIndex)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel3)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel3)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel4)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel4)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel5)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel5)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel6)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel6)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel7)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel7)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel8)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel8)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel9)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlLevel9)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

        #endregion
    }
}
