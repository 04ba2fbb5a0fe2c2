/*
 * A modal password prompt that passes the typed password to a caller-supplied check and closes
 * with OK only when that check returns true. The caller opens it through ShowDialog(callback,
 * owner), which stores the callback and parents the dialog to the form hosting the editor.
 * OnClosed clears those references again. Enter and Escape map to the OK and Cancel buttons.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.UI.Extensibility;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>
    /// Represents a dialog used to provide a password to unprotect a document.
    /// </summary>
    public class UnprotectDocumentDialog : RadForm, IUnprotectDocumentDialog
    {
        #region Fields

        private Func<string, bool> unprotectDocumentCallback;
        private RadRichTextBox richTextBox;

        private IContainer components;
        private RadLabel radLabelPassword;
        private RadTextBox radTextBoxPassword;
        private RadButton radButtonOK;
        private RadButton radButtonCancel;

        #endregion Fields

        #region Constructors

        public UnprotectDocumentDialog()
        {
            this.InitializeComponent();

            this.LocalizeStrings();
        }

        #endregion Constructors

        #region Protected Methods

        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_UnprotectDocumentDialog_Header");
            this.radLabelPassword.Text = LocalizationManager.GetString("Documents_UnprotectDocumentDialog_EnterPassword");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
            this.radButtonOK.Text = LocalizationManager.GetString("Ok");
        }

        #endregion Protected Methods

        #region IUnprotectDocumentDialog Members

        /// <summary>
        /// The owner is the form containing the editor control, so with CenterParent the dialog
        /// opens centered over that form.
        /// </summary>
        public void ShowDialog(Func<string, bool> unprotectDocumentCallback, RadRichTextBox owner)
        {
            this.richTextBox = owner;
            this.unprotectDocumentCallback = unprotectDocumentCallback;
            this.Owner = owner.ElementTree.Control.FindForm();
            this.ShowDialog();
        }

        #endregion IUnprotectDocumentDialog Members

        #region Methods

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);

            // The password box is cleared each time the dialog is shown, so a reused dialog never
            // starts with the previous entry.
            this.radTextBoxPassword.Text = string.Empty;
            this.radTextBoxPassword.Focus();
        }

        private void radButtonOK_Click(object sender, EventArgs e)
        {
            this.OnOkClicked();
        }

        private void OnOkClicked()
        {
            // The callback decides whether the password is accepted, so OK depends on the callback
            // stored by the two-argument ShowDialog. A rejected password keeps the dialog open
            // with the typed text still in the box.
            if (this.unprotectDocumentCallback.Invoke(this.radTextBoxPassword.Text))
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
            else
            {
                // The message box takes on the dialog's theme before it is shown.
                RadMessageBox.ThemeName = this.ThemeName;
                RadMessageBox.Show("Incorrect Password");
            }
        }

        private void radButtonCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);

            // Clearing these after closing leaves the dialog with no reference to the editor,
            // callback or owner form between showings.
            this.richTextBox = null;
            this.unprotectDocumentCallback = null;
            this.Owner = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.radLabelPassword = new RadLabel();
            this.radTextBoxPassword = new RadTextBox();
            this.radButtonOK = new RadButton();
            this.radButtonCancel = new RadButton();
            ((ISupportInitialize)this.radLabelPassword).BeginInit();
            ((ISupportInitialize)this.radTextBoxPassword).BeginInit();
            ((ISupportInitialize)this.radButtonOK).BeginInit();
            ((ISupportInitialize)this.radButtonCancel).BeginInit();
            ((ISupportInitialize)this).BeginInit();
            this.SuspendLayout();

            this.radLabelPassword.Location = new Point(12, 12);
            this.radLabelPassword.Name = "radLabelPassword";
            this.radLabelPassword.Size = new Size(56, 18);
            this.radLabelPassword.TabIndex = 0;
            this.radLabelPassword.Text = "Password:";

            this.radTextBoxPassword.Location = new Point(12, 36);
            this.radTextBoxPassword.Name = "radTextBoxPassword";
            this.radTextBoxPassword.PasswordChar = '*';
            this.radTextBoxPassword.RootElement.MaxSize = new Size(0, 0);
            this.radTextBoxPassword.RootElement.MinSize = new Size(0, 0);
            this.radTextBoxPassword.Size = new Size(206, 20);
            this.radTextBoxPassword.TabIndex = 0;

            this.radButtonOK.Location = new Point(52, 62);
            this.radButtonOK.Name = "radButtonOK";
            this.radButtonOK.Size = new Size(80, 24);
            this.radButtonOK.TabIndex = 1;
            this.radButtonOK.Text = "&OK";
            this.radButtonOK.Click += new EventHandler(this.radButtonOK_Click);

            this.radButtonCancel.Location = new Point(138, 62);
            this.radButtonCancel.Name = "radButtonCancel";
            this.radButtonCancel.Size = new Size(80, 24);
            this.radButtonCancel.TabIndex = 2;
            this.radButtonCancel.Text = "&Cancel";
            this.radButtonCancel.Click += new EventHandler(this.radButtonCancel_Click);

            this.AcceptButton = this.radButtonOK;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelButton = this.radButtonCancel;
            this.ShowInTaskbar = false;
            this.ClientSize = new Size(230, 93);
            this.Controls.Add(this.radTextBoxPassword);
            this.Controls.Add(this.radButtonOK);
            this.Controls.Add(this.radButtonCancel);
            this.Controls.Add(this.radLabelPassword);
            this.Name = "UnprotectDocumentDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Unprotect Document";
            ((ISupportInitialize)this.radLabelPassword).EndInit();
            ((ISupportInitialize)this.radTextBoxPassword).EndInit();
            ((ISupportInitialize)this.radButtonOK).EndInit();
            ((ISupportInitialize)this.radButtonCancel).EndInit();
            ((ISupportInitialize)this).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion Methods
    }
}
