using System.IO;
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders.Html;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx;
using Telerik.WinForms.Documents.FormatProviders.Rtf;
using Telerik.WinForms.Documents.FormatProviders.Pdf;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.FormatProviders.Xaml;
using Telerik.WinForms.Documents.Model;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// The document formats the editor reads and writes: plain text, RTF, HTML and DOCX, each
    /// taken through export and import again, and HTML converted to RTF (as mail bodies are).
    /// </summary>
    public class FormatProviderTests
    {
        private static RadDocument CreateDocument(params string[] paragraphs)
        {
            return new TxtFormatProvider().Import(string.Join("\r\n", paragraphs));
        }

        private static string[] Paragraphs(RadDocument document)
        {
            return document.EnumerateChildrenOfType<Paragraph>()
                .Select(p => string.Concat(p.EnumerateChildrenOfType<Span>().Select(s => s.Text)))
                .ToArray();
        }

        [Fact]
        public void PlainTextRoundTripKeepsOneParagraphPerLine()
        {
            TxtFormatProvider provider = new TxtFormatProvider();
            RadDocument document = provider.Import("First line\r\nSecond line");

            Assert.Equal(new[] { "First line", "Second line" }, Paragraphs(document));
            Assert.Equal("First line\r\nSecond line", provider.Export(document));
        }

        [Fact]
        public void RtfRoundTripKeepsTextAndBold()
        {
            RadDocument document = CreateDocument("Hello RTF", "Second paragraph");
            document.EnumerateChildrenOfType<Span>().First().FontWeight = Telerik.WinControls.RichTextEditor.UI.FontWeights.Bold;

            RtfFormatProvider provider = new RtfFormatProvider();
            string rtf = provider.Export(document);
            Assert.StartsWith("{\\rtf", rtf);

            RadDocument imported = provider.Import(rtf);
            Assert.Equal(new[] { "Hello RTF", "Second paragraph" }, Paragraphs(imported));
            Assert.Equal(Telerik.WinControls.RichTextEditor.UI.FontWeights.Bold, imported.EnumerateChildrenOfType<Span>().First().FontWeight);
        }

        [Fact]
        public void HtmlRoundTripKeepsParagraphs()
        {
            HtmlFormatProvider provider = new HtmlFormatProvider();
            string html = provider.Export(CreateDocument("Hello HTML", "Another one"));
            Assert.Contains("Hello HTML", html);

            RadDocument imported = provider.Import(html);
            Assert.Equal(new[] { "Hello HTML", "Another one" }, Paragraphs(imported).Where(p => p.Length > 0).ToArray());
        }

        [Fact]
        public void HtmlConvertsToRtf()
        {
            RadDocument document = new HtmlFormatProvider().Import("<html><body><p>Mail <b>body</b></p></body></html>");
            string rtf = new RtfFormatProvider().Export(document);

            Assert.StartsWith("{\\rtf", rtf);
            RadDocument back = new RtfFormatProvider().Import(rtf);
            Assert.Contains("Mail body", Paragraphs(back));
        }

        [Fact]
        public void DocxRoundTripKeepsParagraphs()
        {
            DocxFormatProvider provider = new DocxFormatProvider();
            byte[] docx;
            using (MemoryStream output = new MemoryStream())
            {
                provider.Export(CreateDocument("Hello DOCX", "Last paragraph"), output);
                docx = output.ToArray();
            }

            RadDocument imported = provider.Import(docx);
            Assert.Equal(new[] { "Hello DOCX", "Last paragraph" }, Paragraphs(imported).Where(p => p.Length > 0).ToArray());
        }

        [Fact]
        public void XamlRoundTripKeepsParagraphs()
        {
            XamlFormatProvider provider = new XamlFormatProvider();
            string xaml = provider.Export(CreateDocument("Hello XAML", "Closing words"));
            Assert.Contains("Hello XAML", xaml);

            RadDocument imported = provider.Import(xaml);
            Assert.Equal(new[] { "Hello XAML", "Closing words" }, Paragraphs(imported).Where(p => p.Length > 0).ToArray());
        }

        [Fact]
        public void PdfExportWritesAPdfFile()
        {
            byte[] pdf;
            using (MemoryStream output = new MemoryStream())
            {
                new PdfFormatProvider().Export(CreateDocument("Hello PDF"), output);
                pdf = output.ToArray();
            }

            Assert.True(pdf.Length > 100);
            Assert.Equal("%PDF", System.Text.Encoding.ASCII.GetString(pdf, 0, 4));
        }

        private static RadDocument CreateTableDocument()
        {
            Table table = new Table(2, 3);
            int n = 0;
            foreach (TableCell cell in table.Rows.SelectMany(r => r.Cells))
            {
                ((Paragraph)cell.Blocks.First()).Inlines.Add(new Span("cell" + n++));
            }

            Section section = new Section();
            section.Blocks.Add(new Paragraph());
            section.Blocks.Add(table);
            section.Blocks.Add(new Paragraph());
            RadDocument document = new RadDocument();
            document.Sections.Add(section);
            return document;
        }

        private static void AssertTableKept(RadDocument imported)
        {
            Table table = imported.EnumerateChildrenOfType<Table>().Single();
            Assert.Equal(2, table.Rows.Count);
            Assert.All(table.Rows, r => Assert.Equal(3, r.Cells.Count));
            Assert.Equal(
                Enumerable.Range(0, 6).Select(i => "cell" + i).ToArray(),
                table.Rows.SelectMany(r => r.Cells).Select(c => string.Concat(c.EnumerateChildrenOfType<Span>().Select(sp => sp.Text))).ToArray());
        }

        [Fact]
        public void RtfRoundTripKeepsTableCells()
        {
            RtfFormatProvider provider = new RtfFormatProvider();
            string rtf = provider.Export(CreateTableDocument());
            Assert.Contains("\\cell", rtf);
            AssertTableKept(provider.Import(rtf));
        }

        [Fact]
        public void DocxRoundTripKeepsTableCells()
        {
            DocxFormatProvider provider = new DocxFormatProvider();
            using (MemoryStream output = new MemoryStream())
            {
                provider.Export(CreateTableDocument(), output);
                AssertTableKept(provider.Import(output.ToArray()));
            }
        }
    }
}
