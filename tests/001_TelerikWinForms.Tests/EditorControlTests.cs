using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Annotations;
using Xunit;
using MouseButtonEventArgs = Telerik.WinControls.RichTextEditor.UI.MouseButtonEventArgs;
using ResizeThumb = Telerik.WinControls.RichTextEditor.UI.ResizeThumb;

// Windows Forms on Mono is not thread-safe: test classes that make windows must not run side by side.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// The editor control in a window (run under xvfb-run): it lays out a paged document with its
    /// header and footer editors, takes typed text and paints the page, white and centred in a view
    /// wider than it, with the text on the page inside its margins; once closed, nothing of it runs on.
    /// A comment shows in a balloon beside the page; a header typed on one page shows on every page. A table row's
    /// border dragged with the mouse gives the row the height dragged to, on any page.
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

        private static Form Show(string text, out RadRichTextEditor editor)
        {
            // Delayed layout work goes to the UI thread's message loop, not to xunit's context (see DialogTests.Load).
            System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            Form form = new Form { Size = new Size(1000, 700) };
            editor = new RadRichTextEditor { Dock = DockStyle.Fill };
            form.Controls.Add(editor);
            form.Show();
            editor.Document = new TxtFormatProvider().Import(text);
            Pump();
            return form;
        }

        /// <summary>Lets the window handle its messages and timers (the page presenters update their headers 50 ms late).</summary>
        private static void Pump()
        {
            for (int i = 0; i < 10; i++)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
        }

        [Fact]
        public void CommentIsShownBesideThePageUntilDeleted()
        {
            RadRichTextEditor editor;
            using (Show("Check this word", out editor))
            {
                editor.Document.Selection.SelectAll();
                editor.InsertComment(new Comment(new TxtFormatProvider().Import("Spelling?")) { Author = "Ann" });
                editor.ShowComments = true;
                Pump();
                CommentBalloon balloon = editor.RichTextBoxElement.FindDescendant<CommentBalloon>();
                Assert.Equal("Spelling?", balloon.Comment.Content.Trim());

                editor.Document.Selection.Clear();
                editor.Document.CaretPosition.MoveToFirstPositionInDocument();
                editor.Document.CaretPosition.MoveToNextInline();
                editor.DeleteComment();
                Pump();
                Assert.Empty(editor.Document.EnumerateChildrenOfType<CommentRangeStart>());
                Assert.Null(editor.RichTextBoxElement.FindDescendant<CommentBalloon>());
                Assert.Equal("Check this word", new TxtFormatProvider().Export(editor.Document));
            }
        }

        [Fact]
        public void HeaderTypedOnThePageShowsOnEveryPageButADifferentFirstPage()
        {
            RadRichTextEditor editor;
            using (Show(string.Join("\r\n", Enumerable.Range(1, 120)), out editor))
            {
                editor.ScaleFactor = new System.Drawing.SizeF(0.25f, 0.25f);
                editor.Document.CaretPosition.MoveToFirstPositionInDocument();
                editor.FocusHeader();
                Pump();
                editor.RichTextBoxElement.ActiveEditor.Insert("Minutes");
                editor.IsInHeaderFooterEditMode = false;
                Pump();
                Assert.Equal("Minutes", new TxtFormatProvider().Export(editor.Document.Sections.First.Headers.Default.Body));
                string[] pages = PageHeaders(editor);
                Assert.InRange(pages.Length, 3, 10);
                Assert.All(pages, header => Assert.Equal("Minutes", header));

                // Header & Footer options while editing the header: a different first page.
                editor.FocusHeader();
                Pump();
                editor.ChangeDifferentFirstPageHeaderFooter(true);
                editor.IsInHeaderFooterEditMode = false;
                Pump();
                Assert.Equal(new[] { string.Empty }.Concat(pages.Skip(1)), PageHeaders(editor));
            }
        }

        [Fact]
        public void AltGrKeyGivingTheShortcutsSymbolTypesItOnce()
        {
            RadRichTextEditor editor;
            using (Show("Price: ", out editor))
            {
                editor.Document.CaretPosition.MoveToLastPositionInDocument();
                // AltGr is Ctrl+Alt: on a layout where AltGr+E gives the euro sign, the key press
                // brings the same sign the Ctrl+Alt+E shortcut inserts on key down.
                editor.RichTextBoxElement.InputHandler.ProcessKeyDown(new KeyEventArgs(Keys.E | Keys.Control | Keys.Alt));
                editor.RichTextBoxElement.InputHandler.ProcessKeyPress(new KeyPressEventArgs('€'));
                Pump();

                Assert.Equal("Price: €", new TxtFormatProvider().Export(editor.Document));
            }
        }

        private static string[] PageHeaders(RadRichTextEditor editor)
        {
            return editor.RichTextBoxElement.ChildrenHierarchy.OfType<Telerik.WinControls.RichTextEditor.UI.HeaderPresenter>()
                .Select(h => new TxtFormatProvider().Export(h.FindDescendant<Telerik.WinForms.RichTextEditor.RadRichTextBox>().Document)).ToArray();
        }

        [Fact]
        public void DraggingARowBorderOnTheSecondPageGivesTheRowTheDraggedHeight()
        {
            RadRichTextEditor editor;
            using (Show(string.Join("\r\n", Enumerable.Range(1, 30)), out editor))
            {
                editor.Document.CaretPosition.MoveToLastPositionInDocument();
                editor.InsertTable(3, 2);
                Pump();
                TableRow row = editor.Document.EnumerateChildrenOfType<Table>().Single().Rows.First;
                Assert.True(row.FirstLayoutBox.GetCurrentSectionBox().BoundingRectangle.Top > 0);
                ResizeThumb thumb = editor.RichTextBoxElement.ChildrenHierarchy.OfType<ResizeThumb>().Single(t => t.GetAssociatedLayoutBox() == row.FirstLayoutBox);
                float height = row.FirstLayoutBox.ControlBoundingRectangle.Height;

                thumb.CallDoMouseDown(new MouseButtonEventArgs(new MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0)));
                for (int y = 20; y <= 50; y += 10)
                {
                    thumb.CallDoMouseMove(new MouseButtonEventArgs(new MouseEventArgs(MouseButtons.Left, 0, 10, y, 0)));
                }

                thumb.CallDoMouseUp(new MouseButtonEventArgs(new MouseEventArgs(MouseButtons.Left, 1, 10, 50, 0)));

                Assert.InRange(row.Height, height + 39, height + 41);
            }
        }
    }
}
