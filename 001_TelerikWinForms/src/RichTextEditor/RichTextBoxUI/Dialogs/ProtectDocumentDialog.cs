/*
 * Modal password prompt that applies read-only protection to a rich text editor's document.
 * ShowDialog stores the editor and a caller's callback, parents the dialog to the editor's form
 * and blocks, and OnShown clears both password boxes. OK calls the callback with ReadOnly mode and
 * the password only when both entries match exactly, so Cancel leaves the document untouched.
 * OnClosed drops the stored references, so each showing must go through ShowDialog again.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Extensibility;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public class ProtectDocumentDialog : RadForm, IProtectDocumentDialog
    {

        /// <summary>
        /// Set by ShowDialog and cleared in OnClosed, so it only holds a value while the dialog is
        /// open.
        /// </summary>
        RadRichTextBox richTextBox;
        Action<DocumentProtectionMode, string> protectDocumentCallback;

		public ProtectDocumentDialog()
		{
			InitializeComponent();

			this.LocalizeStrings();
		}

        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_ProtectDocumentDialog_Header");
            this.radLabelPassword.Text = LocalizationManager.GetString("Documents_ProtectDocumentDialog_EnterPassword");
            this.radLabelConfirmPassword.Text = LocalizationManager.GetString("Documents_ProtectDocumentDialog_ReenterPassword");
            this.radButtonOK.Text = LocalizationManager.GetString("Ok");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
        }


        /// <summary>
        /// Use this overload instead of the parameterless ShowDialog, because the OK path invokes
        /// protectDocumentCallback and needs it stored.
        /// </summary>
        public void ShowDialog(Action<DocumentProtectionMode, string> protectDocumentCallback, RadRichTextBox owner)
        {
            this.richTextBox = owner;
            this.protectDocumentCallback = protectDocumentCallback;

            this.Owner = owner.ElementTree.Control.FindForm();

            this.ShowDialog();
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);

            // Clearing here means a reused dialog never shows the previous password.
            this.radTextBoxPassword.Text = string.Empty;
            this.radTextBoxConfirmPassword.Text = string.Empty;

            this.radTextBoxPassword.Focus();
        }

        private void radButtonOK_Click(object sender, EventArgs e)
        {
            this.OnOkClicked();
        }

        private void OnOkClicked()
        {
            // Two empty boxes count as a match, so protection can be applied with no password.
            if (this.Validate())
            {
                this.DialogResult = DialogResult.OK;
                // The callback must run before Close, because OnClosed nulls
                // protectDocumentCallback.
                this.protectDocumentCallback(DocumentProtectionMode.ReadOnly, this.radTextBoxPassword.Text);
                this.Close();
            }
        }

        private bool Validate()
        {
            if (this.radTextBoxPassword.Text != this.radTextBoxConfirmPassword.Text)
            {
                // The confirm box ends at x 341 of a 353-wide client area, which leaves too little
                // room for the icon, so negative padding pulls it back over the box.
                this.errorProvider.SetIconPadding(this.radTextBoxConfirmPassword, -20);
                this.errorProvider.SetError(this.radTextBoxConfirmPassword, "Passowrds entered do not match");
                return false;
            }

            // An empty message removes an icon left by an earlier mismatch.
            this.errorProvider.SetError(this.radTextBoxConfirmPassword, string.Empty);
            return true;
        }

        private void radButtonCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);

            this.richTextBox = null;
            this.protectDocumentCallback = null;

            this.Owner = null;
        }

        /// <summary>
        /// The error provider was created inside components, so disposing the container disposes it
        /// too.
        /// </summary>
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
        /// AcceptButton and CancelButton map Enter and Escape to the OK and Cancel handlers, so
        /// keyboard use passes through the same validation.
        /// </summary>
        private void InitializeComponent()
        {
			this.components = new System.ComponentModel.Container();
			this.radTextBoxPassword = new Telerik.WinControls.UI.RadTextBox();
			this.radTextBoxConfirmPassword = new Telerik.WinControls.UI.RadTextBox();
			this.radButtonOK = new Telerik.WinControls.UI.RadButton();
			this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
			this.radLabelPassword = new Telerik.WinControls.UI.RadLabel();
			this.radLabelConfirmPassword = new Telerik.WinControls.UI.RadLabel();
			this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxPassword)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxConfirmPassword)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabelPassword)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabelConfirmPassword)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// radTextBoxPassword
			// 
			this.radTextBoxPassword.Location = new System.Drawing.Point(186, 12);
			this.radTextBoxPassword.Name = "radTextBoxPassword";
			this.radTextBoxPassword.PasswordChar = '*';
			this.radTextBoxPassword.Size = new System.Drawing.Size(155, 20);
			this.radTextBoxPassword.TabIndex = 0;
			// 
			// radTextBoxConfirmPassword
			// 
			this.radTextBoxConfirmPassword.Location = new System.Drawing.Point(186, 38);
			this.radTextBoxConfirmPassword.Name = "radTextBoxConfirmPassword";
			this.radTextBoxConfirmPassword.PasswordChar = '*';
			this.radTextBoxConfirmPassword.Size = new System.Drawing.Size(155, 20);
			this.radTextBoxConfirmPassword.TabIndex = 1;
			// 
			// radButtonOK
			// 
			this.radButtonOK.Location = new System.Drawing.Point(175, 64);
			this.radButtonOK.Name = "radButtonOK";
			this.radButtonOK.Size = new System.Drawing.Size(80, 24);
			this.radButtonOK.TabIndex = 2;
			this.radButtonOK.Text = "&OK";
			this.radButtonOK.Click += new System.EventHandler(this.radButtonOK_Click);
			// 
			// radButtonCancel
			// 
			this.radButtonCancel.Location = new System.Drawing.Point(261, 64);
			this.radButtonCancel.Name = "radButtonCancel";
			this.radButtonCancel.Size = new System.Drawing.Size(80, 24);
			this.radButtonCancel.TabIndex = 0;
			this.radButtonCancel.Text = "&Cancel";
			this.radButtonCancel.Click += new System.EventHandler(this.radButtonCancel_Click);
			// 
			// radLabelPassword
			// 
			this.radLabelPassword.Location = new System.Drawing.Point(12, 14);
			this.radLabelPassword.Name = "radLabelPassword";
			this.radLabelPassword.Size = new System.Drawing.Size(160, 18);
			this.radLabelPassword.TabIndex = 3;
			this.radLabelPassword.Text = "Enter new password (optional):";
			// 
			// radLabelConfirmPassword
			// 
			this.radLabelConfirmPassword.Location = new System.Drawing.Point(12, 40);
			this.radLabelConfirmPassword.Name = "radLabelConfirmPassword";
			this.radLabelConfirmPassword.Size = new System.Drawing.Size(150, 18);
			this.radLabelConfirmPassword.TabIndex = 0;
			this.radLabelConfirmPassword.Text = "Reenter password to confirm";
			// 
			// errorProvider
			// 
			this.errorProvider.ContainerControl = this;
			// 
			// ProtectDocumentDialog
			// 
			this.AcceptButton = this.radButtonOK;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.radButtonCancel;
			this.ClientSize = new System.Drawing.Size(353, 94);
			this.ShowInTaskbar = false;
			this.Controls.Add(this.radLabelConfirmPassword);
			this.Controls.Add(this.radLabelPassword);
			this.Controls.Add(this.radButtonCancel);
			this.Controls.Add(this.radButtonOK);
			this.Controls.Add(this.radTextBoxConfirmPassword);
			this.Controls.Add(this.radTextBoxPassword);
			this.Name = "ProtectDocumentDialog";
			this.RootElement.ApplyShapeToControl = true;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Start Enforcing Protection";
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxPassword)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxConfirmPassword)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabelPassword)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabelConfirmPassword)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
        }
        #endregion

        private System.ComponentModel.IContainer components;
		private Telerik.WinControls.UI.RadTextBox radTextBoxPassword;
		private Telerik.WinControls.UI.RadTextBox radTextBoxConfirmPassword;
		private Telerik.WinControls.UI.RadButton radButtonOK;
		private Telerik.WinControls.UI.RadButton radButtonCancel;
		private Telerik.WinControls.UI.RadLabel radLabelPassword;
		private Telerik.WinControls.UI.RadLabel radLabelConfirmPassword;
		private System.Windows.Forms.ErrorProvider errorProvider;

	}
}
