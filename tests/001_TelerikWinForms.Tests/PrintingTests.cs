using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Model;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// Printing (and the print preview) from the editor, run under xvfb-run: the print document asks the editor to
    /// lay its document out in pages for printing, which gives the page count, and to come back to its own view
    /// afterwards. The pages themselves cannot be drawn here: Mono's page settings want an installed printer.
    /// </summary>
    public class PrintingTests
    {
        [Fact]
        public void EditorLaysOutItsPagesForPrintingAndComesBack()
        {
            using (Form form = new Form())
            {
                RadRichTextEditor editor = new RadRichTextEditor { Dock = DockStyle.Fill, LayoutMode = DocumentLayoutMode.Flow };
                form.Controls.Add(editor);
                form.Size = new Size(700, 500);
                form.Show();
                editor.Document = new TxtFormatProvider().Import("Printed text");
                editor.Document.LayoutMode = DocumentLayoutMode.Flow;
                Application.DoEvents();

                IPrintable printable = editor.RichTextBoxElement;
                RadPrintDocument document = new RadPrintDocument { AssociatedObject = printable };
                Assert.Equal(1, printable.BeginPrint(document, new PrintEventArgs()));
                Assert.Equal(DocumentLayoutMode.Paged, editor.Document.LayoutMode);
                printable.EndPrint(document, new PrintEventArgs());

                Assert.Equal(DocumentLayoutMode.Flow, editor.Document.LayoutMode);
                editor.Insert("Still editable: ");
                Assert.StartsWith("Still editable: ", new TxtFormatProvider().Export(editor.Document));
                form.Close();
            }
        }
    }
}
