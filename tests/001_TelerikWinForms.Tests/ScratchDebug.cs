using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Model;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    public class ScratchDebug
    {
        [Fact]
        public void ControlSmoke()
        {
            System.IO.File.WriteAllText("/tmp/rte2/env.txt", System.Environment.GetEnvironmentVariable("DISPLAY") + "|" + System.Environment.GetEnvironmentVariable("XAUTHORITY"));
            using (Form form = new Form())
            {
                RadRichTextEditor editor = new RadRichTextEditor();
                editor.Dock = DockStyle.Fill;
                form.Controls.Add(editor);
                form.Size = new System.Drawing.Size(600, 400);
                form.Show();
                Application.DoEvents();
                editor.Document = new TxtFormatProvider().Import("Hello control");
                Application.DoEvents();
                editor.Insert("X");
                Application.DoEvents();
                Assert.Contains("Hello control", new TxtFormatProvider().Export(editor.Document));
                using (var bmp = new System.Drawing.Bitmap(600, 400))
                {
                    form.DrawToBitmap(bmp, new System.Drawing.Rectangle(0, 0, 600, 400));
                }
                form.Close();
            }
        }
    }
}
