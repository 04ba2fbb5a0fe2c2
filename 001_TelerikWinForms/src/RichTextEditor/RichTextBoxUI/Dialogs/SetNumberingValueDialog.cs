/*
 * Modal dialog that restarts the numbering of the list item at the caret in a rich text editor, or
 * skips it ahead. Show stores the context and loads the caret paragraph's current number at its
 * own list level into the spin editor. It then takes the editor's form and theme and blocks. On
 * OK, the spin value must be a non-negative integer. The context then either starts a new list at
 * that number or advances to it once the number passes the list's lower bound. Any rejected value
 * shows a message and keeps the dialog open.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Extensibility;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public class SetNumberingValueDialog : RadForm, ISetNumberingValueDialog
	{
        /// <summary>
        /// Set by Show, and both the OK handler and GetNumberOfParagraph read the editor through
        /// it, so Show must run before either.
        /// </summary>
        private SetNumberingValueDialogContext context;

        /// <summary>
        /// The caret's number when the dialog opened, or -1 when the caret is not in a list item.
        /// </summary>
        private int prevParagraphNumber;
		private System.ComponentModel.IContainer components;
		private Telerik.WinControls.UI.RadRadioButton startNewListRadioButton;
		private Telerik.WinControls.UI.RadRadioButton advanceValueRadioButton;
		private Telerik.WinControls.UI.RadSpinEditor radSpinEditor;
		private Telerik.WinControls.UI.RadButton radButtonOK;
		private Telerik.WinControls.UI.RadButton radButtonCancel;

        public SetNumberingValueDialog()
        {
            this.InitializeComponent();

			this.LocalizeStrings();
        }

        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_SetNumberingValueDialog_Header");
            this.startNewListRadioButton.Text = LocalizationManager.GetString("Documents_SetNumberingValueDialog_StartNewList");
            this.advanceValueRadioButton.Text = LocalizationManager.GetString("Documents_SetNumberingValueDialog_AdvanceValue");
			this.radButtonOK.Text = LocalizationManager.GetString("Ok");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
        }


        private void OKButton_Click(object sender, EventArgs e)
        {
            decimal value = this.radSpinEditor.Value;
            int number;
            // A whole value such as 5 becomes "5" and parses. A fractional value such as 2.5
            // yields a string that int.TryParse rejects, and negative numbers are refused as well.
            if (!int.TryParse(value.ToString(), out number) || number < 0)
            {
                ShowAlert();
                return;
            }

            if (this.startNewListRadioButton.IsChecked)
            {
                this.context.StartNewList(number);
            }
            else
                if (this.advanceValueRadioButton.IsChecked)
                {
                    // Advancing needs the caret paragraph to belong to a list; a ListId that
                    // matches no list gets the same alert as a bad number.
                    Paragraph currentParagraph = context.RadRichTextBox.Document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;
                    DocumentList list = context.RadRichTextBox.Document.ListManager.GetDocumentListById(currentParagraph.ListId);
                    if (list == null)
                    {
                        ShowAlert();
                        return;
                    }
                    // Example: if the list returns 3 for this paragraph, minNumber is 4, so 3 or
                    // less is rejected and 7 calls AdvanceValue(4, 7).
                    int minNumber = list.GetMinimumPossibleNumberForParagraph(currentParagraph) + 1;

                    if (number < minNumber)
                    {
                        RadMessageBox.ThemeName = this.ThemeName;
                        RadMessageBox.Show(LocalizationManager.GetString("Documents_SetNumberingValueDialog_LessValue"), LocalizationManager.GetString("Documents_SetNumberingValueDialog_Header"));
                        return;
                    }

                    this.context.AdvanceValue(minNumber, number);
                }


            // Also reached when neither option is checked, so the dialog then closes with OK and
            // nothing changes.
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void ShowAlert()
        {
            // Both the parse failure and the missing-list case reuse the less-value text; the box
            // takes this dialog's theme and its title.
            string alertMessage = string.Format(LocalizationManager.GetString("Documents_SetNumberingValueDialog_LessValue"));
            RadMessageBox.ThemeName = this.ThemeName;
            RadMessageBox.Show(alertMessage, Text);
        }

        private void CancelButton_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        public void Show(SetNumberingValueDialogContext context)
        {
            this.context = context;

            this.prevParagraphNumber = GetNumberOfParagraph();
            this.radSpinEditor.Value = this.prevParagraphNumber;

            // With the editor's form as owner, CenterParent places the dialog over it, and the
            // copied theme matches the editor's look.
            this.Owner = context.RadRichTextBox.ElementTree.Control.FindForm();
            this.ThemeName = context.RadRichTextBox.ElementTree.ThemeName;
            this.ShowDialog();
        }

        private int GetNumberOfParagraph()
        {
            ParagraphLayoutBox currentParagraphBox = context.RadRichTextBox.Document.CaretPosition.GetCurrentParagraphBox();
            if (currentParagraphBox != null)
            {
                Paragraph currentParagraph = currentParagraphBox.AssociatedParagraph;
                DocumentList list = context.RadRichTextBox.Document.ListManager.GetDocumentListById(currentParagraph.ListId);

                if (list != null)
                {
                    // The array holds one index per level, and indexing by ListLevel picks the
                    // paragraph's own counter; for example, {2, 1} with ListLevel 1 gives 1.
                    int[] listIndexes = list.GetListItemIndexOnAllLevels(currentParagraph);
                    int paragraphNumber = listIndexes[currentParagraph.ListLevel];
                    return paragraphNumber;
                }
            }

            // -1 means the caret is in no paragraph box or its paragraph is in no list.
            return -1;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Neither radio button starts checked. The Cancel button carries DialogResult.Cancel and
        /// is the form's CancelButton, so Escape also closes the dialog as Cancel.
        /// </summary>
        private void InitializeComponent()
        {
			this.startNewListRadioButton = new Telerik.WinControls.UI.RadRadioButton();
			this.advanceValueRadioButton = new Telerik.WinControls.UI.RadRadioButton();
			this.radSpinEditor = new Telerik.WinControls.UI.RadSpinEditor();
			this.radButtonOK = new Telerik.WinControls.UI.RadButton();
			this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
			((System.ComponentModel.ISupportInitialize)(this.startNewListRadioButton)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.advanceValueRadioButton)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radSpinEditor)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// startNewListRadioButton
			// 
			this.startNewListRadioButton.Location = new System.Drawing.Point(1, 3);
			this.startNewListRadioButton.Name = "startNewListRadioButton";
			this.startNewListRadioButton.Size = new System.Drawing.Size(84, 18);
			this.startNewListRadioButton.TabIndex = 0;
			this.startNewListRadioButton.Text = "Start new list";
			// 
			// advanceValueRadioButton
			// 
			this.advanceValueRadioButton.Location = new System.Drawing.Point(1, 27);
			this.advanceValueRadioButton.Name = "advanceValueRadioButton";
			this.advanceValueRadioButton.Size = new System.Drawing.Size(169, 18);
			this.advanceValueRadioButton.TabIndex = 1;
			this.advanceValueRadioButton.Text = "Advance value (skip numbers)";
			// 
			// radSpinEditor
			// 
			this.radSpinEditor.Location = new System.Drawing.Point(1, 51);
			this.radSpinEditor.Name = "radSpinEditor";
			this.radSpinEditor.Size = new System.Drawing.Size(84, 20);
			this.radSpinEditor.TabIndex = 2;
			this.radSpinEditor.TabStop = false;
			// 
			// radButtonOK
			// 
			this.radButtonOK.Location = new System.Drawing.Point(1, 77);
			this.radButtonOK.Name = "radButtonOK";
			this.radButtonOK.Size = new System.Drawing.Size(80, 24);
			this.radButtonOK.TabIndex = 3;
			this.radButtonOK.Text = "&OK";
			this.radButtonOK.Click += new System.EventHandler(this.OKButton_Click);
			// 
			// radButtonCancel
			// 
			this.radButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.radButtonCancel.Location = new System.Drawing.Point(90, 77);
			this.radButtonCancel.Name = "radButtonCancel";
			this.radButtonCancel.Size = new System.Drawing.Size(80, 24);
			this.radButtonCancel.TabIndex = 4;
			this.radButtonCancel.Text = "&Cancel";
			this.radButtonCancel.Click += new System.EventHandler(this.CancelButton_Click);
			// 
			// SetNumberingValueDialog
			// 
			this.AcceptButton = this.radButtonOK;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.radButtonCancel;
			this.ClientSize = new System.Drawing.Size(172, 105);
			this.Controls.Add(this.radButtonCancel);
			this.Controls.Add(this.radButtonOK);
			this.Controls.Add(this.radSpinEditor);
			this.Controls.Add(this.advanceValueRadioButton);
			this.Controls.Add(this.startNewListRadioButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SetNumberingValueDialog";
			this.RootElement.ApplyShapeToControl = true;
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Set Numbering";
			((System.ComponentModel.ISupportInitialize)(this.startNewListRadioButton)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.advanceValueRadioButton)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radSpinEditor)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}

}
