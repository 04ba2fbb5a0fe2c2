using System.Windows.Forms;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>Asks for the name of a new caption label (e.g. "Chart"); OK needs a non-blank name.</summary>
    public class NewCaptionLabelDialog : EditorDialogBase
    {
        private readonly TextBox name;

        public NewCaptionLabelDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_NewCaptionLabelDialog_NewLabel");
            this.name = this.AddRow(LocalizationManager.GetString("Documents_NewCaptionLabelDialog_Label"), new TextBox());
        }

        /// <summary>The name typed, without surrounding spaces.</summary>
        public string NewLabelName
        {
            get { return this.name.Text.Trim(); }
        }

        protected override bool Apply()
        {
            return this.NewLabelName.Length > 0;
        }
    }
}
