using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// The editor control in a window (run under xvfb-run): it lays out a paged document with its
    /// header and footer editors, takes typed text and paints.
    /// </summary>
    public class EditorControlTests
    {
        [Fact]
        public void ControlShowsADocumentTakesTextAndPaints()
        {
            using (Form form = new Form())
            {
                RadRichTextEditor editor = new RadRichTextEditor();
                editor.Dock = DockStyle.Fill;
                form.Controls.Add(editor);
                form.Size = new Size(600, 400);
                form.Show();
                Application.DoEvents();

                editor.Document = new TxtFormatProvider().Import("Hello control");
                Application.DoEvents();
                editor.Insert("X");
                Application.DoEvents();
                Assert.Equal("XHello control", new TxtFormatProvider().Export(editor.Document));

                using (Bitmap bitmap = new Bitmap(600, 400))
                {
                    form.DrawToBitmap(bitmap, new Rectangle(0, 0, 600, 400));
                }

                form.Close();
            }
        }
    }
}
