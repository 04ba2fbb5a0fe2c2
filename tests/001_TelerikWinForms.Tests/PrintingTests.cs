using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// Printing to the print preview from the editor, run under xvfb-run: the print document asks the editor to lay
    /// its document out in pages for printing, which gives the page count, to draw each page, and to come back to its
    /// own view afterwards. Mono's page settings want an installed printer for the preview (the CUPS PDF printer that
    /// .ci/run installs and starts). The pages themselves: a line or a table cell's paragraph that does not fit above
    /// the bottom margin goes on to the next page. A page larger than the printable area is shrunk to it, and one whose
    /// orientation differs from the area's is turned.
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

        [Fact]
        public void APageIsShrunkOrTurnedToFitThePrintableArea()
        {
            // A letter page (816 x 1056) shrunk to half: its text at the 96-pixel margins comes out at 48.
            using (Bitmap printed = PrintFirstPage(false, 408, 528))
            {
                Assert.True(HasInk(printed, new Rectangle(44, 44, 30, 20)));
            }

            // A landscape page on a portrait area turns a quarter clockwise: its top-left corner goes to the top right.
            using (Bitmap printed = PrintFirstPage(true, 816, 1056))
            {
                Assert.True(HasInk(printed, new Rectangle(690, 90, 30, 50)));
                Assert.False(HasInk(printed, new Rectangle(90, 90, 60, 30)));
            }
        }

        private static Bitmap PrintFirstPage(bool landscape, int width, int height)
        {
            using (Form form = new Form { Size = new Size(700, 500) })
            {
                RadRichTextEditor editor = new RadRichTextEditor { Dock = DockStyle.Fill };
                form.Controls.Add(editor);
                form.Show();
                RadDocument document = new TxtFormatProvider().Import("Top");
                if (landscape)
                {
                    document.Sections.First.PageSize = new Telerik.WinControls.RichTextEditor.UI.Size(1056, 816);
                }

                editor.Document = document;
                Application.DoEvents();
                IPrintable printable = editor;
                printable.BeginPrint(null, null);
                DocumentPrintPresenter presenter = (DocumentPrintPresenter)editor.RichTextBoxElement.ActiveEditorPresenter;
                presenter.Settings.PrintScaling = PrintScaling.ShrinkToPageSize;
                Bitmap printed = new Bitmap(width, height);
                using (Graphics graphics = Graphics.FromImage(printed))
                {
                    graphics.Clear(Color.White);
                    presenter.PrintPage(graphics, 0, new System.Drawing.RectangleF(0, 0, width, height));
                }

                printable.EndPrint(null, null);
                form.Close();
                return printed;
            }
        }

        private static bool HasInk(Bitmap bitmap, Rectangle area)
        {
            return Enumerable.Range(area.Left, area.Width).Any(x => Enumerable.Range(area.Top, area.Height).Any(y => bitmap.GetPixel(x, y).GetBrightness() < 0.8f));
        }

        [Fact]
        public void ALineThatDoesNotFitOnAPageStartsTheNextOne()
        {
            RadDocument document = new TxtFormatProvider().Import(string.Join("\r\n", Enumerable.Range(1, 60)));
            document.LayoutMode = DocumentLayoutMode.Paged;
            document.MeasureAndArrangeInDefaultSize();

            AssertBlocksEndAboveTheBottomMargin(document.Sections.First, document.Sections.First.GetAssociatedLayoutBoxes());
        }

        [Fact]
        public void ATableCellSplitOverPagesKeepsItsParagraphsInsideThePagesAndInOrder()
        {
            RadDocument document = new RadDocument { LayoutMode = DocumentLayoutMode.Paged };
            document.Sections.Add(new Section());
            Table table = new Table(1, 1);
            document.Sections.First.Blocks.Add(table);
            document.Sections.First.Blocks.Add(new Paragraph());
            TableCell cell = table.Rows.First.Cells.First;
            cell.Blocks.Clear();
            for (int i = 1; i <= 60; i++)
            {
                Paragraph paragraph = new Paragraph();
                paragraph.Inlines.Add(new Span(i.ToString()));
                cell.Blocks.Add(paragraph);
            }

            document.MeasureAndArrangeInDefaultSize();

            AssertBlocksEndAboveTheBottomMargin(document.Sections.First, cell.GetAssociatedLayoutBoxes());
            Block[] blocks = cell.Blocks.ToArray();
            Assert.All(Enumerable.Range(1, blocks.Length - 1), i => Assert.Same(blocks[i - 1], blocks[i].PreviousSibling));
        }

        private static void AssertBlocksEndAboveTheBottomMargin(Section section, System.Collections.Generic.IEnumerable<Telerik.WinForms.Documents.Layout.LayoutBox> containers)
        {
            Assert.True(containers.Count() > 1);
            foreach (Telerik.WinForms.Documents.Layout.LayoutBox container in containers)
            {
                float pageTop = container.GetCurrentSectionBox().BoundingRectangle.Top;
                float contentBottom = pageTop + (float)(section.PageSize.Height - section.ActualPageMargin.Bottom);
                Assert.All(container.ChildLayoutBoxes.Cast<Telerik.WinForms.Documents.Layout.LayoutBox>(), block => Assert.True(block.BoundingRectangle.Bottom <= contentBottom, block.BoundingRectangle.Bottom + " > " + contentBottom));
            }
        }
    }
}
