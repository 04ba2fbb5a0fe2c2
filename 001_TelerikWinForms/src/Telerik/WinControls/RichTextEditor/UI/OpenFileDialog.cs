using System.IO;
using System.Windows.Forms;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// The editor's file-open dialog: a WinForms open-file dialog whose ShowDialog answers
    /// whether the user picked a file.
    /// </summary>
    public class OpenFileDialog
    {
        private readonly System.Windows.Forms.OpenFileDialog dialog;

        public OpenFileDialog()
            : this(new System.Windows.Forms.OpenFileDialog())
        {
        }

        /// <summary>Wraps the given dialog (its settings, such as the initial folder, are kept).</summary>
        public OpenFileDialog(System.Windows.Forms.OpenFileDialog dialog)
        {
            this.dialog = dialog ?? new System.Windows.Forms.OpenFileDialog();
        }

        public string Filter
        {
            get { return this.dialog.Filter; }
            set { this.dialog.Filter = value; }
        }

        public string FileName
        {
            get { return this.dialog.FileName; }
        }

        public string SafeFileName
        {
            get { return this.dialog.SafeFileName; }
        }

        public bool ShowDialog()
        {
            return this.dialog.ShowDialog() == DialogResult.OK;
        }

        /// <summary>Opens the chosen file for reading; the caller disposes the stream.</summary>
        public Stream OpenFile()
        {
            return this.dialog.OpenFile();
        }
    }
}
