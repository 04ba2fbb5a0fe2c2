using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Model;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// Printing to the print preview from the editor, run under xvfb-run: the print document asks the editor to lay
    /// its document out in pages for printing, which gives the page count, to draw each page, and to come back to its
    /// own view afterwards. Mono's page settings want an installed printer for the preview (the CUPS PDF printer that
    /// .ci/run installs and starts).
    /// </summary>
    public class PrintingTests
    {
        [Fact]
        public void PrintPreviewDrawsEveryPageAndTheEditorComesBack()
        {
            using (Form form = new Form { Size = new Size(700, 500) })
            {
                RadRichTextEditor editor = new RadRichTextEditor { Dock = DockStyle.Fill, LayoutMode = DocumentLayoutMode.Flow };
                form.Controls.Add(editor);
                form.Show();
                editor.Document = new TxtFormatProvider().Import(string.Join("\r\n", Enumerable.Range(1, 60)));
                Application.DoEvents();

                RadPrintDocument previewed = null;
                DateTime giveUp = DateTime.Now.AddSeconds(20);
                Timer timer = new Timer { Interval = 100 };
                timer.Tick += (s, e) =>
                {
                    RadPrintPreviewDialog dialog = Application.OpenForms.OfType<RadPrintPreviewDialog>().FirstOrDefault();
                    RadPrintDocument shown = dialog == null ? null : (RadPrintDocument)dialog.Document;
                    if (shown != null && ((shown.PageCount > 0 && shown.PrintedPage == shown.PageCount) || DateTime.Now > giveUp))
                    {
                        previewed = shown;
                        timer.Dispose();
                        dialog.Close();
                    }
                };
                timer.Start();
                editor.PrintPreview();

                Assert.Equal(3, previewed.PageCount);
                Assert.Equal(3, previewed.PrintedPage);
                Assert.Equal(DocumentLayoutMode.Flow, editor.Document.LayoutMode);
                editor.Insert("Still editable: ");
                Assert.StartsWith("Still editable: ", new TxtFormatProvider().Export(editor.Document));
                form.Close();
            }
        }
    }
}
