/*
 * Provides a modal dialog for viewing and editing a custom spell-check word dictionary. ShowDialog
 * stores the dictionary, adopts the owner's form and theme, fills a sorted list of its words and
 * sets the button states before showing the form. Add, delete and delete-all each change the
 * dictionary, rebuild the list from it and then refresh the enabled state of the buttons. The list
 * is therefore always derived from the dictionary and never edited directly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public class EditCustomDictionaryDialog : Telerik.WinControls.UI.RadForm, Telerik.WinForms.Documents.UI.Extensibility.IEditCustomDictionaryDialog
    {
        #region Initializations

        /// <summary>
        /// Assigned only in ShowDialogInternal, and every word operation uses it, so no other
        /// method may run before ShowDialog has supplied a dictionary.
        /// </summary>
        private Telerik.WinForms.Documents.Proofing.ICustomWordDictionary customWordDictionary; 

        #endregion

        #region Constructors

        public EditCustomDictionaryDialog()
        {
            this.InitializeComponent();

            this.LocalizeStrings();
        } 
        #endregion

        #region Methods

        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_EditCustomDictionaryDialog_Header");
            this.radLabel1.Text = LocalizationManager.GetString("Documents_EditCustomDictionaryDialog_Word");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_EditCustomDictionaryDialog_Dictionary");
            this.radButtonAdd.Text = LocalizationManager.GetString("Documents_EditCustomDictionaryDialog_Add");
            this.radButtonDelete.Text = LocalizationManager.GetString("Documents_EditCustomDictionaryDialog_Delete");
            this.radButtonDeleteAll.Text = LocalizationManager.GetString("Documents_EditCustomDictionaryDialog_DeleteAll");
            this.radButtonClose.Text = LocalizationManager.GetString("Close");
        }

        public void ShowDialog(Telerik.WinForms.Documents.Proofing.ICustomWordDictionary customWordDictionary, RadRichTextBox owner)
        {
            this.ShowDialogInternal(customWordDictionary, owner);
        }

        private void ShowDialogInternal(Telerik.WinForms.Documents.Proofing.ICustomWordDictionary customWordDictionary, RadRichTextBox owner)
        {
            this.customWordDictionary = customWordDictionary;
            // The owner becomes the form hosting the rich text box's control, and the theme is
            // copied so the dialog matches it.
            this.Owner = owner.ElementTree.Control.FindForm();
            this.ThemeName = owner.ElementTree.ThemeName;
            // The list must be loaded before the button states are computed, because those states
            // read the selection and the dictionary contents.
            LoadWordsInListBox();
            this.EnableAddButton();
            EnableDeleteButton();
            EnableDeleteAllButton();
            this.ShowDialog();
        }
        #region Event Handlers

        private void buttonDelete_Click(object sender, EventArgs e)
        {
            this.DeleteWord();
        }

        private void radListControlWords_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyData == Keys.Delete)
            {
                this.DeleteWord();
            }
        }

        private void buttonDeleteAll_Click(object sender, EventArgs e)
        {
            // RadMessageBox.ThemeName is static, so it is set just before showing the message box
            // so the confirmation matches this dialog.
            Telerik.WinControls.RadMessageBox.ThemeName = this.ThemeName;
            if (Telerik.WinControls.RadMessageBox.Show(LocalizationManager.GetString("Documents_EditCustomDictionaryDialog_DeleteAllMessage"), LocalizationManager.GetString("Documents_EditCustomDictionaryDialog_DeleteAllMessageHeader"), MessageBoxButtons.YesNo, Telerik.WinControls.RadMessageIcon.Question) == DialogResult.Yes)
            {
                this.DeleteAllWords();
            }
        }

        private void radButtonAdd_Click(object sender, EventArgs e)
        {
            this.AddWord();
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void radTextBoxNewWord_TextChanged(object sender, EventArgs e)
        {
            this.EnableAddButton();
        }

        /// <summary>
        /// The base handler runs first, but Enter always attempts an add and is reported as handled
        /// even when nothing was added, so Enter never reaches other controls.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            bool processed = base.ProcessCmdKey(ref msg, keyData);

            if (keyData == Keys.Enter)
            {
                AddWord();
                return true;
            }
            return processed;
        }

        private void radListControlWords_SelectionChanged(object sender, Telerik.WinControls.UI.Data.PositionChangedEventArgs e)
        {
            this.EnableDeleteButton();
        }

        #endregion

        #region Public and Internal Interface

        private void AddWord()
        {
            string word = this.radTextBoxNewWord.Text;
            // This check also guards the Enter path, which bypasses the Add button's enabled
            // state: blank text and words already in the dictionary are ignored.
            if (!this.CanAddWord(word))
            {
                return;
            }
            this.customWordDictionary.AddWord(word);
            this.LoadWordsInListBox();
            // The new word is selected by reading the text box before the next line clears it, so
            // these two lines must stay in this order.
            this.radListControlWords.SelectedValue = radTextBoxNewWord.Text;
            // Clearing the text raises TextChanged, which disables the Add button because the text
            // is now blank.
            this.radTextBoxNewWord.Text = string.Empty;

            this.EnableDeleteButton();
            this.EnableDeleteAllButton();
        }

        private void DeleteWord()
        {
            // With no selection the value is null and the method returns without changes.
            string word = (string)radListControlWords.SelectedValue;
            if (string.IsNullOrEmpty(word))
            {
                return;
            }
            // The index is computed from the count before removal. For example, with 3 items and
            // index 2 (the last) selected, the result is 1. With index 0 selected, the result
            // stays 0, so the next word moves into that slot.
            int indexToSelect = GetIndexToSelectAfterDeletion(radListControlWords.SelectedIndex, radListControlWords.Items.Count);

            this.customWordDictionary.RemoveWord(word);
            this.LoadWordsInListBox();
            // This is applied after the list is rebound, so it indexes the shortened list.
            this.radListControlWords.SelectedIndex = indexToSelect;

            this.EnableDeleteButton();
            this.EnableDeleteAllButton();
        }

        private void DeleteAllWords()
        {
            this.customWordDictionary.ClearWords();
            this.LoadWordsInListBox();

            this.EnableDeleteButton();
            this.EnableDeleteAllButton();
        }

        private void LoadWordsInListBox()
        {
            // Words are sorted with the default string comparer, and the list is rebound to a new
            // sequence on each call, so callers set the selection afterward.
            this.radListControlWords.DataSource = this.customWordDictionary.Words.OrderBy(s => s);
        }

        private void EnableAddButton()
        {
            this.radButtonAdd.Enabled = this.CanAddWord(this.radTextBoxNewWord.Text);
        }

        private bool CanAddWord(string word)
        {
            if (Telerik.WinForms.Documents.TelerikHelper.IsNullOrWhiteSpace(word))
            {
                return false;
            }
            return !this.customWordDictionary.ContainsWord(word);
        }

        private void EnableDeleteButton()
        {
            // An index of -1 means nothing is selected.
            this.radButtonDelete.Enabled = this.radListControlWords.SelectedIndex != -1;
        }

        private void EnableDeleteAllButton()
        {
            // Count() enumerates the dictionary's words, so Delete All is enabled only while at
            // least one word exists.
            this.radButtonDeleteAll.Enabled = this.customWordDictionary.Words.Count() > 0;
        }

        /// <summary>
        /// Keeps the same position unless the last item is being removed, in which case the
        /// previous item is selected. When the only item (index 0 of 1) is removed, the result is
        /// -1, which leaves no selection.
        /// </summary>
        private static int GetIndexToSelectAfterDeletion(int currentlySelectedIndex, int itemsCount)
        {
            int indexToSelect;
            if (currentlySelectedIndex == itemsCount - 1)
            {
                if (currentlySelectedIndex == 0)
                {
                    indexToSelect = -1;
                }
                else
                {
                    indexToSelect = Math.Max(0, currentlySelectedIndex - 1);
                }
            }
            else
            {
                indexToSelect = currentlySelectedIndex;
            }
            return indexToSelect;
        }

        #endregion
        #endregion
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the fixed layout and wires the text box, list and button events to the handlers
        /// above. CancelButton is the Close button, so Escape also closes the dialog.
        /// </summary>
        private void InitializeComponent()
        {
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.radTextBoxNewWord = new Telerik.WinControls.UI.RadTextBox();
            this.radListControlWords = new Telerik.WinControls.UI.RadListControl();
            this.radButtonAdd = new Telerik.WinControls.UI.RadButton();
            this.radButtonDelete = new Telerik.WinControls.UI.RadButton();
            this.radButtonDeleteAll = new Telerik.WinControls.UI.RadButton();
            this.radButtonClose = new Telerik.WinControls.UI.RadButton();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxNewWord)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radListControlWords)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonAdd)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDelete)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDeleteAll)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonClose)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Bold);
            this.radLabel1.Location = new System.Drawing.Point(3, 5);
            this.radLabel1.Name = "radLabel1";
            // 
            // 
            // 
            this.radLabel1.RootElement.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Bold);
            this.radLabel1.Size = new System.Drawing.Size(39, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Word:";
            // 
            // radLabel2
            // 
            this.radLabel2.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Bold);
            this.radLabel2.Location = new System.Drawing.Point(3, 55);
            this.radLabel2.Name = "radLabel2";
            // 
            // 
            // 
            this.radLabel2.RootElement.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Bold);
            this.radLabel2.Size = new System.Drawing.Size(64, 18);
            this.radLabel2.TabIndex = 1;
            this.radLabel2.Text = "Dictionary:";
            // 
            // radTextBoxNewWord
            // 
            this.radTextBoxNewWord.Location = new System.Drawing.Point(3, 29);
            this.radTextBoxNewWord.Name = "radTextBoxNewWord";
            this.radTextBoxNewWord.Size = new System.Drawing.Size(325, 20);
            this.radTextBoxNewWord.TabIndex = 2;
            this.radTextBoxNewWord.TextChanged += new System.EventHandler(this.radTextBoxNewWord_TextChanged);
            // 
            // radListControlWords
            // 
            this.radListControlWords.Location = new System.Drawing.Point(3, 79);
            this.radListControlWords.Name = "radListControlWords";
            this.radListControlWords.Size = new System.Drawing.Size(325, 130);
            this.radListControlWords.TabIndex = 3;
            this.radListControlWords.Text = "radListControl1";
            this.radListControlWords.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radListControlWords_SelectionChanged);
            this.radListControlWords.KeyDown += new KeyEventHandler(this.radListControlWords_KeyDown);
            // 
            // radButtonAdd
            // 
            this.radButtonAdd.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonAdd.Location = new System.Drawing.Point(76, 215);
            this.radButtonAdd.Name = "radButtonAdd";
            this.radButtonAdd.Size = new System.Drawing.Size(80, 24);
            this.radButtonAdd.TabIndex = 4;
            this.radButtonAdd.Text = "&Add";
            this.radButtonAdd.Click += new System.EventHandler(this.radButtonAdd_Click);
            // 
            // radButtonDelete
            // 
            this.radButtonDelete.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonDelete.Location = new System.Drawing.Point(162, 215);
            this.radButtonDelete.Name = "radButtonDelete";
            this.radButtonDelete.Size = new System.Drawing.Size(80, 24);
            this.radButtonDelete.TabIndex = 5;
            this.radButtonDelete.Text = "&Delete";
            this.radButtonDelete.Click += new System.EventHandler(this.buttonDelete_Click);
            // 
            // radButtonDeleteAll
            // 
            this.radButtonDeleteAll.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonDeleteAll.Location = new System.Drawing.Point(248, 215);
            this.radButtonDeleteAll.Name = "radButtonDeleteAll";
            this.radButtonDeleteAll.Size = new System.Drawing.Size(80, 24);
            this.radButtonDeleteAll.TabIndex = 6;
            this.radButtonDeleteAll.Text = "D&elete All";
            this.radButtonDeleteAll.Click += new System.EventHandler(this.buttonDeleteAll_Click);
            // 
            // radButtonClose
            // 
            this.radButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonClose.Location = new System.Drawing.Point(248, 245);
            this.radButtonClose.Name = "radButtonClose";
            this.radButtonClose.Size = new System.Drawing.Size(80, 24);
            this.radButtonClose.TabIndex = 7;
            this.radButtonClose.Text = "&Close";
            this.radButtonClose.Click += new System.EventHandler(this.buttonClose_Click);
            // 
            // EditCustomDictionaryDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.radButtonClose;
            this.ClientSize = new System.Drawing.Size(331, 272);
            this.Controls.Add(this.radButtonClose);
            this.Controls.Add(this.radButtonDeleteAll);
            this.Controls.Add(this.radButtonDelete);
            this.Controls.Add(this.radButtonAdd);
            this.Controls.Add(this.radListControlWords);
            this.Controls.Add(this.radTextBoxNewWord);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.radLabel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "EditCustomDictionaryDialog";
            // 
            // 
            // 
            this.RootElement.ApplyShapeToControl = true;
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Edit Custom Dictionary";
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxNewWord)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radListControlWords)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonAdd)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDelete)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDeleteAll)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonClose)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #region IEditCustomDictionaryDialog

        /// <summary>
        /// The explicit interface member simply closes the form.
        /// </summary>
        void Telerik.WinForms.Documents.UI.Extensibility.IEditCustomDictionaryDialog.Close()
        {
            this.Close();
        }

        #endregion
        #region Fields

        private System.ComponentModel.IContainer components;
        private Telerik.WinControls.UI.RadLabel radLabel1;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        private Telerik.WinControls.UI.RadTextBox radTextBoxNewWord;
        private Telerik.WinControls.UI.RadListControl radListControlWords;
        private Telerik.WinControls.UI.RadButton radButtonAdd;
        private Telerik.WinControls.UI.RadButton radButtonDelete;
        private Telerik.WinControls.UI.RadButton radButtonDeleteAll;
        private Telerik.WinControls.UI.RadButton radButtonClose;
        #endregion
    }
}
