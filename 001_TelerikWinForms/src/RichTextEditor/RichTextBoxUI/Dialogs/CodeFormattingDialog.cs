/*
 * A modal dialog where the user pastes source code, picks a language and the line-numbering and
 * alternating-line options, previews the formatted result, and on OK inserts it as a code block
 * into the editor that opened it. ShowDialog(context) must be the entry point. It stores the
 * context and the owner document's CodeFormatter, fills the inputs from the context, then blocks
 * until the form closes. The preview and OK handlers rely on those fields. Tab characters become
 * CodeTextBoxTabWidth spaces both while typing and when the input is read. OnClosed clears the
 * context, owner, input text and preview document so the same instance can be shown again.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Model.Code;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public class CodeFormattingDialog : RadForm, ICodeFormattingDialog
    {
        /// <summary>
        /// Number of spaces each tab character is expanded to unless CodeTextBoxTabWidth is
        /// changed.
        /// </summary>
        private const int DefaultCodeTextBoxTabWidth = 4;

        /// <summary>
        /// Set by ShowDialog(context) and cleared in OnClosed; OKButton_Click dereferences it, so
        /// it is only valid while the dialog is open.
        /// </summary>
        private CodeFormattingDialogContext context;
        /// <summary>
        /// Supplies both the language list and the preview fragments, so it must be assigned before
        /// FillLanguagesComboBox runs.
        /// </summary>
        private CodeFormatter codeFormatter;

        private System.ComponentModel.IContainer components;
        private RadLabel radLabel1;
        private RadLabel radLabel2;
        private RadLabel radLabel3;
        private RadLabel radLabel4;
        private RadTextBox radTextBoxInput;
        private RadDropDownList radDropDownListLanguage;
        private RadCheckBox radCheckBoxLineNumbers;
        private RadCheckBox radCheckBoxAlternatingLines;
        private RadRichTextEditor radRichTextEditorPreview;
        private RadButton radButtonOK;
        private RadButton radButtonCancel;
        private RadButton radButtonPreview;

        public CodeFormattingDialog()
        {
            this.InitializeComponent();
            // The preview only displays formatter output, so editing, the context menu, the mini
            // toolbar and spell checking are all turned off.
            this.radRichTextEditorPreview.RichTextBoxElement.IsReadOnly = true;
            this.radRichTextEditorPreview.RichTextBoxElement.IsContextMenuEnabled = false;
            this.radRichTextEditorPreview.RichTextBoxElement.IsSelectionMiniToolBarEnabled = false;
            this.radRichTextEditorPreview.RichTextBoxElement.IsSpellCheckingEnabled = false;
            this.CodeTextBoxTabWidth = DefaultCodeTextBoxTabWidth;
            this.LocalizeStrings();
        }

        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_CodeFormattingDialog_Header");
            this.radLabel1.Text = LocalizationManager.GetString("Documents_CodeFormattingDialog_PasteSourceCodeLabel");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_CodeFormattingDialog_OptionsLabel");
            this.radLabel3.Text = LocalizationManager.GetString("Documents_CodeFormattingDialog_SelectLanguage");
            this.radLabel4.Text = LocalizationManager.GetString("Documents_CodeFormattingDialog_PreviewLabel");
            this.radCheckBoxAlternatingLines.Text = LocalizationManager.GetString("Documents_CodeFormattingDialog_AlternatingLines");
            this.radCheckBoxLineNumbers.Text = LocalizationManager.GetString("Documents_CodeFormattingDialog_DisplayLineNumbers");
            this.radButtonPreview.Text = LocalizationManager.GetString("Documents_CodeFormattingDialog_PreviewButton");
            this.radButtonOK.Text = LocalizationManager.GetString("Ok");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
        }

        /// <summary>
        /// Used with new string(' ', width), so 0 deletes tabs and a negative value makes the
        /// string constructor throw.
        /// </summary>
        public int CodeTextBoxTabWidth
        {
            get;
            set;
        }

        public void ShowDialog(CodeFormattingDialogContext context)
        {
            this.context = context;
            // Assigned first because FillLanguagesComboBox reads it; the combo must then be filled
            // before SetSelectedLanguageItem can match an item.
            this.codeFormatter = this.context.Owner.Document.CodeFormatter;

            // A null Code becomes empty text. Setting Text raises TextChanged, so any tabs in the
            // supplied code are expanded at once.
            this.radTextBoxInput.Text = this.context.Code ?? string.Empty;
            // Makes the editor's form the owner, which StartPosition.CenterParent uses to center
            // the dialog.
            this.Owner = this.context.Owner.ElementTree.Control.FindForm();

            this.FillLanguagesComboBox();
            this.SetSelectedLanguageItem(this.context.Language);

            this.radCheckBoxLineNumbers.IsChecked = this.context.IsLineNumberingEnabled;
            this.radCheckBoxAlternatingLines.IsChecked = this.context.IsAlternatingLinesEnabled;

            this.ShowDialog();
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            // Moves focus to the input box so code can be pasted straight away.
            this.radTextBoxInput.Focus();
        }

        private void FillLanguagesComboBox()
        {
            this.radDropDownListLanguage.DisplayMember = "Name";

            this.radDropDownListLanguage.DataSource = this.codeFormatter.GetCodeLanguages();
        }

        /// <summary>
        /// Matches on the exact CodeLanguage Name; a null or unknown language selects the first
        /// list item instead.
        /// </summary>
        private void SetSelectedLanguageItem(string language)
        {
            RadListDataItem item = this.radDropDownListLanguage.Items
                .Where(
                    x => ((x.DataBoundItem as CodeLanguage) != null) && ((CodeLanguage)x.DataBoundItem).Name == language)
                .FirstOrDefault();

            if (item != null)
            {
                this.radDropDownListLanguage.SelectedItem = item;
            }
            else
            {
                this.radDropDownListLanguage.SelectedIndex = 0;
            }
        }

        private void CancelButton_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Settings and text are read before Close, because OnClosed clears the context and the
        /// input box.
        /// </summary>
        private void OKButton_Click(object sender, EventArgs e)
        {
            CodeFormattingSettings settings = this.GetInsertCodeBlockSettings();
            string inputCode = this.GetInputString();
            this.context.Owner.InsertCodeBlock(inputCode, settings);
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void PreviewButton_Click(object sender, EventArgs e)
        {
            CodeFormattingSettings settings = this.GetInsertCodeBlockSettings();
            // A fresh document on each press drops the previous preview, and disabled history
            // keeps the insertion out of undo.
            this.radRichTextEditorPreview.Document = new RadDocument();
            this.radRichTextEditorPreview.Document.History.IsEnabled = false;

            string inputCode = this.GetInputString();
            DocumentFragment formattedFragment = this.codeFormatter.GetFormattedFragmentForPreview(inputCode, settings);
            this.radRichTextEditorPreview.RichTextBoxElement.InsertFragment(formattedFragment);
            // Returns the caret to the start of the previewed fragment.
            this.radRichTextEditorPreview.Document.CaretPosition.Reset();
        }

        protected override void OnClosed(EventArgs e)
        {
            this.Owner = null;
            this.context = null;
            this.radTextBoxInput.Text = string.Empty;
            this.radRichTextEditorPreview.Document = new RadDocument();
        }

        /// <summary>
        /// Keeps the caret the same distance from the end of the text. For "ab\tc" with the caret
        /// at 3, characterIndex is 1; the text becomes "ab    c" (length 7) and the caret goes to
        /// 6, still just before "c". Setting Text here raises TextChanged again, but no tabs are
        /// left, so the text is unchanged.
        /// </summary>
        private void inputTextBox_TextChanged(object sender, EventArgs e)
        {
            int characterIndex = this.radTextBoxInput.Text.Length - this.radTextBoxInput.SelectionStart;
            this.radTextBoxInput.Text = this.ReplaceTabSymbolsWithSpaces(this.radTextBoxInput.Text);
            this.radTextBoxInput.SelectionStart = this.radTextBoxInput.Text.Length - characterIndex;
        }

        private string GetInputString()
        {
            // The replacement is applied again so the result never holds a tab, even if the text
            // was set without passing through TextChanged.
            string result = this.ReplaceTabSymbolsWithSpaces(this.radTextBoxInput.Text);
            return result;
        }

        private string ReplaceTabSymbolsWithSpaces(string input)
        {
            // Each tab becomes exactly CodeTextBoxTabWidth spaces, whatever its column; with width
            // 4, "a\tb" becomes "a    b".
            return input.Replace("\t", new string(' ', this.CodeTextBoxTabWidth));
        }

        private CodeFormattingSettings GetInsertCodeBlockSettings()
        {
            // Gives null when nothing is selected or the bound item is not a CodeLanguage; that
            // null is passed on to the settings constructor.
            CodeLanguage language = this.radDropDownListLanguage.SelectedItem == null ? null : this.radDropDownListLanguage.SelectedItem.DataBoundItem as CodeLanguage;
            CodeFormattingSettings settings = new CodeFormattingSettings(language);
            settings.IsLineNumberingEnabled = this.radCheckBoxLineNumbers.IsChecked;
            settings.IsAlternatingLinesEnabled = this.radCheckBoxAlternatingLines.IsChecked;
            return settings;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The hard-coded texts set here are overwritten by LocalizeStrings, which the constructor
        /// calls afterwards.
        /// </summary>
        private void InitializeComponent()
        {
            this.radLabel1 = new RadLabel();
            this.radLabel2 = new RadLabel();
            this.radLabel3 = new RadLabel();
            this.radLabel4 = new RadLabel();
            this.radTextBoxInput = new RadTextBox();
            this.radDropDownListLanguage = new RadDropDownList();
            this.radCheckBoxLineNumbers = new RadCheckBox();
            this.radCheckBoxAlternatingLines = new RadCheckBox();
            this.radRichTextEditorPreview = new RadRichTextEditor();
            this.radButtonOK = new RadButton();
            this.radButtonCancel = new RadButton();
            this.radButtonPreview = new RadButton();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxInput)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListLanguage)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxLineNumbers)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxAlternatingLines)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRichTextEditorPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Location = new System.Drawing.Point(2, 5);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(130, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Paste source code below";
            // 
            // radLabel2
            // 
            this.radLabel2.Location = new System.Drawing.Point(2, 229);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(46, 18);
            this.radLabel2.TabIndex = 1;
            this.radLabel2.Text = "Options";
            // 
            // radLabel3
            // 
            this.radLabel3.Location = new System.Drawing.Point(2, 253);
            this.radLabel3.Name = "radLabel3";
            this.radLabel3.Size = new System.Drawing.Size(85, 18);
            this.radLabel3.TabIndex = 2;
            this.radLabel3.Text = "Select language";
            // 
            // radLabel4
            // 
            this.radLabel4.Location = new System.Drawing.Point(2, 306);
            this.radLabel4.Name = "radLabel4";
            this.radLabel4.Size = new System.Drawing.Size(45, 18);
            this.radLabel4.TabIndex = 3;
            this.radLabel4.Text = "Preview";
            // 
            // radTextBoxInput
            // 
            this.radTextBoxInput.AcceptsReturn = true;
            this.radTextBoxInput.AcceptsTab = true;
            this.radTextBoxInput.AutoSize = false;
            this.radTextBoxInput.Location = new System.Drawing.Point(2, 29);
            this.radTextBoxInput.Multiline = true;
            this.radTextBoxInput.Name = "radTextBoxInput";
            this.radTextBoxInput.Size = new System.Drawing.Size(702, 194);
            this.radTextBoxInput.TabIndex = 4;
            this.radTextBoxInput.TextChanged += new EventHandler(this.inputTextBox_TextChanged);
            // 
            // radDropDownListLanguage
            // 
            this.radDropDownListLanguage.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListLanguage.Location = new System.Drawing.Point(93, 253);
            this.radDropDownListLanguage.Name = "radDropDownListLanguage";
            this.radDropDownListLanguage.Size = new System.Drawing.Size(125, 20);
            this.radDropDownListLanguage.TabIndex = 5;
            this.radDropDownListLanguage.Text = "radDropDownList1";
            // 
            // radCheckBoxLineNumbers
            // 
            this.radCheckBoxLineNumbers.Location = new System.Drawing.Point(224, 254);
            this.radCheckBoxLineNumbers.Name = "radCheckBoxLineNumbers";
            this.radCheckBoxLineNumbers.Size = new System.Drawing.Size(129, 18);
            this.radCheckBoxLineNumbers.TabIndex = 6;
            this.radCheckBoxLineNumbers.Text = "Display Line Numbers";
            // 
            // radCheckBoxAlternatingLines
            // 
            this.radCheckBoxAlternatingLines.Location = new System.Drawing.Point(224, 278);
            this.radCheckBoxAlternatingLines.Name = "radCheckBoxAlternatingLines";
            this.radCheckBoxAlternatingLines.Size = new System.Drawing.Size(104, 18);
            this.radCheckBoxAlternatingLines.TabIndex = 7;
            this.radCheckBoxAlternatingLines.Text = "Alternating Lines";
            // 
            // radRichTextEditorPreview
            // 
            this.radRichTextEditorPreview.Location = new System.Drawing.Point(2, 330);
            this.radRichTextEditorPreview.Name = "radRichTextEditorPreview";
            this.radRichTextEditorPreview.Size = new System.Drawing.Size(702, 216);
            this.radRichTextEditorPreview.TabIndex = 8;
            this.radRichTextEditorPreview.Text = "radRichTextEditor1";
            // 
            // radButtonOK
            // 
            this.radButtonOK.Location = new System.Drawing.Point(537, 552);
            this.radButtonOK.Name = "radButtonOK";
            this.radButtonOK.Size = new System.Drawing.Size(80, 24);
            this.radButtonOK.TabIndex = 9;
            this.radButtonOK.Text = "&OK";
            this.radButtonOK.Click += new EventHandler(this.OKButton_Click);
            // 
            // radButtonCancel
            // 
            this.radButtonCancel.DialogResult = DialogResult.Cancel;
            this.radButtonCancel.Location = new System.Drawing.Point(623, 552);
            this.radButtonCancel.Name = "radButtonCancel";
            this.radButtonCancel.Size = new System.Drawing.Size(80, 24);
            this.radButtonCancel.TabIndex = 10;
            this.radButtonCancel.Text = "&Cancel";
            this.radButtonCancel.Click += new EventHandler(this.CancelButton_Click);
            // 
            // radButtonPreview
            // 
            this.radButtonPreview.Location = new System.Drawing.Point(624, 275);
            this.radButtonPreview.Name = "radButtonPreview";
            this.radButtonPreview.Size = new System.Drawing.Size(80, 24);
            this.radButtonPreview.TabIndex = 11;
            this.radButtonPreview.Text = "&Preview";
            this.radButtonPreview.Click += new EventHandler(this.PreviewButton_Click);
            // 
            // CodeFormattingDialog
            // 
            this.AcceptButton = this.radButtonOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelButton = this.radButtonCancel;
            this.ClientSize = new System.Drawing.Size(706, 578);
            this.Controls.Add(this.radButtonPreview);
            this.Controls.Add(this.radButtonCancel);
            this.Controls.Add(this.radButtonOK);
            this.Controls.Add(this.radRichTextEditorPreview);
            this.Controls.Add(this.radCheckBoxAlternatingLines);
            this.Controls.Add(this.radCheckBoxLineNumbers);
            this.Controls.Add(this.radDropDownListLanguage);
            this.Controls.Add(this.radTextBoxInput);
            this.Controls.Add(this.radLabel4);
            this.Controls.Add(this.radLabel3);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.radLabel1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CodeFormattingDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "CodeFormattingDialog";
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxInput)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListLanguage)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxLineNumbers)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxAlternatingLines)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRichTextEditorPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
