using System;
using System.IO;
using System.Linq;
using Telerik.WinForms.RichTextEditor;
using OpenFileDialog = Telerik.WinControls.RichTextEditor.UI.OpenFileDialog;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Asks for a picture file and inserts it at the caret. A string parameter containing "|" is
    /// used as the file filter.
    /// </summary>
    public class InsertPictureCommand : RichTextBoxCommandBase
    {
        private static readonly string[] SupportedExtensions = { ".png", ".jpg", ".jpeg", ".bmp", ".gif", ".tif", ".tiff", ".ico", ".wmf", ".emf" };

        public InsertPictureCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>The open-file filter of the supported picture formats.</summary>
        public static string GetFilter()
        {
            string patterns = string.Join(";", SupportedExtensions.Select(e => "*" + e));
            return "Images (" + patterns + ")|" + patterns + "|All files (*.*)|*.*";
        }

        /// <summary>Whether a file with this extension ("png" or ".png", any case) can be inserted.</summary>
        public static bool IsSupportedImageFormat(string extension)
        {
            if (string.IsNullOrEmpty(extension))
            {
                return false;
            }

            string normalized = "." + extension.TrimStart('.').ToLowerInvariant();
            return SupportedExtensions.Contains(normalized);
        }

        protected override void ExecuteOverride(object parameter)
        {
            OpenFileDialog dialog = new OpenFileDialog();
            string filter = parameter as string;
            dialog.Filter = filter != null && filter.Contains("|") ? filter : GetFilter();
            if (!dialog.ShowDialog())
            {
                return;
            }

            string extension = Path.GetExtension(dialog.FileName);
            if (!IsSupportedImageFormat(extension))
            {
                return;
            }

            using (Stream stream = dialog.OpenFile())
            {
                this.AssociatedRichTextBox.InsertImage(stream, extension.TrimStart('.'));
            }
        }
    }
}
