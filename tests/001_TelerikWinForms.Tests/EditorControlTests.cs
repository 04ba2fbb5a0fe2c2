using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Xunit;

// Windows Forms on Mono is not thread-safe: test classes that make windows must not run side by side.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// The editor control in a window (run under xvfb-run): it lays out a paged document with its
    /// header and footer editors, takes typed text and paints the page, white and centred in a view
    /// wider than it, with the text on the page inside its margins; once closed, nothing of it runs on.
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
                form.FormBorderStyle = FormBorderStyle.None;
                form.StartPosition = FormStartPosition.Manual;
                form.Location = Point.Empty;
                form.Size = new Size(1100, 400);
                form.Show();
                Application.DoEvents();

                editor.Document = new TxtFormatProvider().Import("Hello control");
                Application.DoEvents();
                editor.Insert("X");
                for (int i = 0; i < 10; i++)
                {
                    Application.DoEvents();
                }

                Assert.Equal("XHello control", new TxtFormatProvider().Export(editor.Document));

                using (Bitmap screen = new Bitmap(1100, 400))
                {
                    using (Graphics g = Graphics.FromImage(screen))
                    {
                        g.CopyFromScreen(editor.PointToScreen(Point.Empty), Point.Empty, screen.Size);
                    }

                    // A letter-size page is 816 pixels wide: it starts where the view's free width is split in two.
                    int pageLeft = Enumerable.Range(0, 1100).First(x => screen.GetPixel(x, 300).ToArgb() == Color.White.ToArgb());
                    int viewWidth = editor.RichTextBoxElement.VerticalScrollBar.ControlBoundingRectangle.Left;
                    Assert.InRange(pageLeft, (viewWidth - 816) / 2 - 3, (viewWidth - 816) / 2 + 3);
                    // The text stands on the first line inside the 1-inch (96 pixel) margins.
                    bool textOnPage = Enumerable.Range(pageLeft + 90, 120).Any(x => Enumerable.Range(100, 40).Any(y => screen.GetPixel(x, y).GetBrightness() < 0.4f));
                    Assert.True(textOnPage);
                }

                form.Close();
            }

            // The closed editor's caret stops blinking: a tick on it would throw from the message loop.
            System.DateTime until = System.DateTime.Now.AddSeconds(1.5);
            while (System.DateTime.Now < until)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
        }
    }
}
