/*
 * Round-trip tests for the editor's format providers. Each test builds a RadDocument, usually from
 * plain text through CreateDocument or from the HTML and RTF literals, then exports it with one
 * provider. It then either imports the result again or inspects the output, comparing paragraph
 * text through Paragraphs or table cells through AssertTableKept. The PDF tests write a temporary
 * file and read it back with the external pdftotext and pdfinfo programs, so those must be on the
 * path. The DOCX package tests open the output as a zip archive and parse its parts with LINQ to
 * XML. Each test creates its own providers and documents, and the only shared members are the
 * constant markup strings.
 */
using System.IO;
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders.Html;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx;
using Telerik.WinForms.Documents.FormatProviders.Rtf;
using Telerik.WinForms.Documents.FormatProviders.Pdf;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.FormatProviders.Xaml;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.FloatingBlocks;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// The document formats the editor reads and writes: plain text, RTF, HTML and DOCX, each
    /// taken through export and import again, and HTML converted to RTF (as mail bodies are).
    /// </summary>
    public class FormatProviderTests
    {
        /// <summary>
        /// Joins the strings with CRLF and imports them as plain text, so each argument becomes one
        /// paragraph, as the first test asserts.
        /// </summary>
        private static RadDocument CreateDocument(params string[] paragraphs)
        {
            return new TxtFormatProvider().Import(string.Join("\r\n", paragraphs));
        }

        /// <summary>
        /// Reduces each paragraph, in document order, to the concatenation of its Span texts.
        /// Inlines of other types add nothing, and an empty paragraph yields an empty string, which
        /// several tests filter out before comparing.
        /// </summary>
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
            // CRLF-separated lines become separate paragraphs, and Export rejoins them with CRLF
            // and no trailing line break, which the exact string equality checks.
            RadDocument document = provider.Import("First line\r\nSecond line");

            Assert.Equal(new[] { "First line", "Second line" }, Paragraphs(document));
            Assert.Equal("First line\r\nSecond line", provider.Export(document));
        }

        [Fact]
        public void RtfRoundTripKeepsTextAndBold()
        {
            RadDocument document = CreateDocument("Hello RTF", "Second paragraph");
            // Only the first span, holding "Hello RTF", is made bold, so the last assertion shows
            // that formatting survives on that run after import.
            document.EnumerateChildrenOfType<Span>().First().FontWeight = Telerik.WinControls.RichTextEditor.UI.FontWeights.Bold;

            RtfFormatProvider provider = new RtfFormatProvider();
            string rtf = provider.Export(document);
            // RTF output must open with the {\rtf header group.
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
            // Empty paragraphs that the HTML round trip may add are dropped, so only the
            // text-bearing paragraphs are compared.
            Assert.Equal(new[] { "Hello HTML", "Another one" }, Paragraphs(imported).Where(p => p.Length > 0).ToArray());
        }

        [Fact]
        public void HtmlConvertsToRtf()
        {
            // The b element splits the paragraph into the spans "Mail " and "body". Paragraphs
            // concatenates them into "Mail body", so the check passes only if both runs come back
            // in one paragraph.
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
                // ToArray copies the package bytes out before the stream is disposed, and Import
                // then reads from the byte array.
                docx = output.ToArray();
            }

            RadDocument imported = provider.Import(docx);
            Assert.Equal(new[] { "Hello DOCX", "Last paragraph" }, Paragraphs(imported).Where(p => p.Length > 0).ToArray());
        }

        [Fact]
        public void XamlRoundTripKeepsParagraphs()
        {
            XamlFormatProvider provider = new XamlFormatProvider();
            // The second paragraph starts with a braced word. In a XAML attribute value, a leading
            // brace opens a markup extension, so the round trip checks that the text comes back
            // literally.
            string xaml = provider.Export(CreateDocument("Hello XAML", "{Name} closing words"));
            Assert.Contains("Hello XAML", xaml);

            RadDocument imported = provider.Import(xaml);
            Assert.Equal(new[] { "Hello XAML", "{Name} closing words" }, Paragraphs(imported).Where(p => p.Length > 0).ToArray());
        }

        /// <summary>A numbered list with a nested level is saved and opened again with its numbers and indent.</summary>
        [Fact]
        public void XamlRoundTripKeepsListNumbering()
        {
            // Gives one ordered list with a, b and c at the first level and b1 nested under b.
            RadDocument document = new HtmlFormatProvider().Import("<html><body><ol><li>a</li><li>b<ol><li>b1</li></ol></li><li>c</li></ol></body></html>");
            XamlFormatProvider provider = new XamlFormatProvider();
            RadDocument imported = provider.Import(provider.Export(document));

            Paragraph[] items = imported.EnumerateChildrenOfType<Paragraph>().Where(p => p.IsInList).ToArray();
            // Each item is numbered within its own level, so the nested b1 restarts at 1 while c
            // continues at 3, giving "1,2,1,3".
            Assert.Equal("1,2,1,3", string.Join(",", items.Select(p => ListItemStringFormatter.GetListItemString(p, true))));
            // items[0] is "a". Its ListId selects the document list, whose first level is expected
            // to keep an indent of 48 after the round trip.
            Assert.Equal(48, imported.ListManager.GetDocumentListById(items[0].ListId).Style.Levels[0].Indent);
        }

        /// <summary>
        /// Holds a heading, bold and italic runs, a two-by-two table and a bulleted list. The PDF
        /// and DOCX package tests look for its words in their output.
        /// </summary>
        private const string SmallHtml = "<html><body><h1>Quarterly report</h1><p>Plain <b>bold</b> and <i>italic</i> words</p>"
            + "<table><tr><td>alpha</td><td>beta</td></tr><tr><td>gamma</td><td>delta</td></tr></table>"
            + "<ul><li>first item</li><li>second item</li></ul></body></html>";

        /// <summary>The PDF is read back by poppler's pdftotext, as a reader of the exported file would.</summary>
        [Fact]
        public void PdfExportIsReadBackByPdftotext()
        {
            // The GUID keeps repeated or parallel runs from sharing one file, and the finally
            // block deletes the file even when an assertion fails.
            string file = Path.Combine(Path.GetTempPath(), "weldavan-001-" + System.Guid.NewGuid().ToString("N") + ".pdf");
            try
            {
                using (FileStream output = File.Create(file))
                {
                    new PdfFormatProvider().Export(new HtmlFormatProvider().Import(SmallHtml), output);
                }

                // With "-" as its output argument, pdftotext writes the extracted text to standard
                // output. The path is quoted so that a temp directory containing spaces stays a
                // single argument.
                System.Diagnostics.ProcessStartInfo start = new System.Diagnostics.ProcessStartInfo("pdftotext", "\"" + file + "\" -")
                {
                    UseShellExecute = false,
                    RedirectStandardOutput = true,
                    RedirectStandardError = true
                };
                using (System.Diagnostics.Process process = System.Diagnostics.Process.Start(start))
                {
                    string text = process.StandardOutput.ReadToEnd();
                    string errors = process.StandardError.ReadToEnd();
                    process.WaitForExit();
                    Assert.Equal(0, process.ExitCode);
                    // Any message on standard error fails the test, so the file must be read
                    // without warnings and not merely yield text.
                    Assert.Equal("", errors);
                    // Phrases are matched one at a time rather than as one block, so how pdftotext
                    // lays out the table and list lines does not matter.
                    foreach (string word in new[] { "Quarterly report", "Plain", "bold", "italic", "alpha", "beta", "gamma", "delta", "first item", "second item" })
                    {
                        Assert.Contains(word, text);
                    }
                }
            }
            finally
            {
                File.Delete(file);
            }
        }

        /// <summary>The DOCX package is walked as an OPC reader walks it: package relations to the main
        /// document, its relations part beside it, each internal target an entry with a content type.</summary>
        [Fact]
        public void DocxExportPartsSitWhereAPackageReaderFindsThem()
        {
            using (MemoryStream output = new MemoryStream())
            {
                new DocxFormatProvider().Export(new HtmlFormatProvider().Import(SmallHtml), output);
                using (System.IO.Compression.ZipArchive zip = new System.IO.Compression.ZipArchive(new MemoryStream(output.ToArray())))
                {
                    // Loads a named zip entry as XML. When the entry is missing, the test fails
                    // with the list of entries present. Entry names carry no leading slash.
                    System.Func<string, System.Xml.Linq.XDocument> part = name =>
                    {
                        System.IO.Compression.ZipArchiveEntry entry = zip.GetEntry(name);
                        Assert.True(entry != null, "missing part " + name + " in " + string.Join(", ", zip.Entries.Select(e => e.FullName)));
                        using (Stream s = entry.Open())
                        {
                            return System.Xml.Linq.XDocument.Load(s);
                        }
                    };
                    System.Xml.Linq.XDocument types = part("[Content_Types].xml");
                    // The package-level relationships name the main document through the one
                    // relationship whose Type ends in /officeDocument, and Single fails on none or
                    // several. The Target may be absolute, so a leading slash is stripped to get
                    // the entry name.
                    string main = part("_rels/.rels").Root.Elements().Single(r => ((string)r.Attribute("Type")).EndsWith("/officeDocument")).Attribute("Target").Value.TrimStart('/');
                    Assert.Equal("word/document.xml", main);
                    Assert.Contains("alpha", part(main).ToString());

                    // Relationships with TargetMode External point outside the package, so only
                    // internal targets are resolved to entries.
                    string[] targets = part("word/_rels/document.xml.rels").Root.Elements()
                        .Where(r => (string)r.Attribute("TargetMode") != "External")
                        .Select(r => r.Attribute("Target").Value).ToArray();
                    // Targets may be relative or absolute, so only their file names are compared.
                    Assert.Contains("styles.xml", targets.Select(t => t.Substring(t.LastIndexOf('/') + 1)));
                    Assert.Contains("numbering.xml", targets.Select(t => t.Substring(t.LastIndexOf('/') + 1)));
                    foreach (string target in targets)
                    {
                        // Targets resolve against the main part's URI as a package reader resolves
                        // them. For example, "styles.xml" becomes /word/styles.xml,
                        // "../customXml/item1.xml" becomes /customXml/item1.xml, and absolute
                        // paths stay as they are. Removing the leading slash then gives the zip
                        // entry name.
                        string name = new System.Uri(new System.Uri("pack://docx/word/document.xml"), target).AbsolutePath.Substring(1);
                        // Used for its checks that the entry exists and loads as XML, so every
                        // internal target of this document must be an XML part.
                        part(name);
                        // A part counts as typed when [Content_Types].xml has either an Override
                        // with its exact PartName or a Default for its file extension.
                        Assert.Contains(types.Root.Elements(), t => (string)t.Attribute("PartName") == "/" + name
                            || (string)t.Attribute("Extension") == Path.GetExtension(name).TrimStart('.'));
                    }
                }
            }
        }

        /// <summary>A cell spanning two columns is written as wide as those two columns together.</summary>
        [Fact]
        public void HtmlExportGivesASpanningCellTheWidthOfItsColumns()
        {
            // The first row sets widths of 100, 50 and 30 px. In the second row, d spans the first
            // two columns, so its exported width must be 100 + 50 = 150px.
            RadDocument document = new HtmlFormatProvider().Import("<html><body><table><tr><td style='width:100px'>a</td><td style='width:50px'>b</td>"
                + "<td style='width:30px'>c</td></tr><tr><td colspan=2>d</td><td>e</td></tr></table></body></html>");

            Assert.Contains("width: 150px", new HtmlFormatProvider().Export(document));
        }

        [Fact]
        public void DocxRoundTripKeepsAFloatingImageAnchoredToItsParagraph()
        {
            RadDocument document = CreateDocument("Text beside the picture");
            byte[] png = System.Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8z8BQDwAEhQGAhKmMIQAAAABJRU5ErkJggg==");
            // The floating image is added to the paragraph's inlines, so the paragraph is its
            // anchor before export.
            document.EnumerateChildrenOfType<Paragraph>().First().Inlines.Add(new FloatingImageBlock(new MemoryStream(png), new Telerik.WinControls.RichTextEditor.UI.Size(20, 20), "png"));

            using (MemoryStream output = new MemoryStream())
            {
                new DocxFormatProvider().Export(document, output);
                // Single requires exactly one floating image after import, and RelativeFrom shows
                // that its horizontal position is still measured from the paragraph.
                FloatingImageBlock imported = new DocxFormatProvider().Import(output.ToArray()).EnumerateChildrenOfType<FloatingImageBlock>().Single();
                Assert.Equal(HorizontalRelativeFrom.Paragraph, imported.HorizontalPosition.RelativeFrom);
            }
        }

        [Fact]
        public void DocxExportNamesAnImageWithoutExtensionAfterItsSource()
        {
            RadDocument document = CreateDocument("x");
            ImageInline image = new ImageInline(new MemoryStream(System.Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8z8BQDwAEhQGAhKmMIQAAAABJRU5ErkJggg==")));
            ((System.ComponentModel.ISupportInitialize)image).BeginInit();
            image.UriSource = new System.Uri("picture.png", System.UriKind.Relative);
            // With Extension cleared, the exporter can only take the media name from UriSource
            // "picture.png". The checks therefore look for a .png entry and a png Default content
            // type.
            image.Extension = null;
            document.EnumerateChildrenOfType<Paragraph>().First().Inlines.Add(image);

            using (MemoryStream output = new MemoryStream())
            {
                new DocxFormatProvider().Export(document, output);
                using (System.IO.Compression.ZipArchive zip = new System.IO.Compression.ZipArchive(new MemoryStream(output.ToArray())))
                {
                    Assert.Contains(zip.Entries, e => e.FullName.EndsWith(".png"));
                    using (StreamReader types = new StreamReader(zip.GetEntry("[Content_Types].xml").Open()))
                    {
                        Assert.Contains("Extension=\"png\"", types.ReadToEnd());
                    }
                }
            }
        }

        [Fact]
        public void PdfExportTakesAListLevelWithoutText()
        {
            RadDocument document = CreateDocument("first", "second");
            document.MeasureAndArrangeInDefaultSize();
            // The selection covers both paragraphs, so changing the list style turns both into
            // list items.
            document.Selection.SelectAll();
            ListStyle style = DefaultListStyles.CreateDefaultBulletedListStyle();
            foreach (ListLevelStyle level in style.Levels)
            {
                // Every level gets an empty LevelText, so the list items carry no marker text for
                // the PDF writer to lay out.
                level.LevelText = "";
            }
            new RadDocumentEditor(document).ChangeParagraphListStyle(style);

            using (MemoryStream pdf = new MemoryStream())
            {
                new PdfFormatProvider().Export(document, pdf);
                // The content is not inspected. Export has to finish without throwing and write
                // more than 100 bytes.
                Assert.True(pdf.Length > 100);
            }
        }

        /// <summary>Document info with parentheses, in plain and in UTF-16 strings, as poppler's pdfinfo reads it.</summary>
        [Fact]
        public void PdfDocumentInfoIsReadBackByPdfinfo()
        {
            string file = Path.Combine(Path.GetTempPath(), "weldavan-001-" + System.Guid.NewGuid().ToString("N") + ".pdf");
            try
            {
                PdfFormatProvider provider = new PdfFormatProvider();
                // Both values contain parentheses, which also delimit PDF literal strings, and the
                // author adds a non-ASCII letter. Both must still read back unchanged.
                provider.ExportSettings.DocumentInfo.Title = "Quote (draft)";
                provider.ExportSettings.DocumentInfo.Author = "M\u00fcller (Sales)";
                using (FileStream output = File.Create(file))
                {
                    provider.Export(CreateDocument("Body"), output);
                }

                System.Diagnostics.ProcessStartInfo start = new System.Diagnostics.ProcessStartInfo("pdfinfo", "\"" + file + "\"")
                {
                    UseShellExecute = false,
                    RedirectStandardOutput = true
                };
                using (System.Diagnostics.Process process = System.Diagnostics.Process.Start(start))
                {
                    // pdfinfo pads after each label to align the values, so runs of spaces are
                    // collapsed to one before the exact line matches.
                    string[] lines = process.StandardOutput.ReadToEnd().Split('\n').Select(l => System.Text.RegularExpressions.Regex.Replace(l, " +", " ")).ToArray();
                    process.WaitForExit();
                    Assert.Equal(0, process.ExitCode);
                    Assert.Contains("Title: Quote (draft)", lines);
                    Assert.Contains("Author: M\u00fcller (Sales)", lines);
                }
            }
            finally
            {
                File.Delete(file);
            }
        }

        private static RadDocument CreateTableDocument()
        {
            // Two rows of three cells. Each new cell starts with one paragraph, which the loop
            // fills with cell0 to cell5 in row-major order.
            Table table = new Table(2, 3);
            int n = 0;
            foreach (TableCell cell in table.Rows.SelectMany(r => r.Cells))
            {
                ((Paragraph)cell.Blocks.First()).Inlines.Add(new Span("cell" + n++));
            }

            // Empty paragraphs before and after place the table between paragraphs rather than at
            // either end of the section.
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
            // Single requires exactly one table after import, with two rows of three cells and the
            // texts in the same row-major order.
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
            // \cell closes a table cell in RTF, so its presence shows the table was written as
            // cells and not flattened into paragraphs.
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

        /// <summary>
        /// Covers a heading style, colored and italic runs, escaped characters, an old-style bullet
        /// paragraph, a two-cell row and a HYPERLINK field. The doubled quotes in the verbatim
        /// literal become single quotes in the field instruction.
        /// </summary>
        private const string RichRtf = @"{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Calibri;}{\f1\fswiss\fcharset0 Arial;}}
{\colortbl ;\red255\green0\blue0;\red0\green0\blue255;}
{\stylesheet{\s0 Normal;}{\s1\b\fs32 heading 1;}}
\pard\s1\sa200\b\f0\fs32 Heading\b0\fs22\par
\pard\sa200\cf1 Red \cf2\i blue\i0\cf0  caf\'e9 \u8364?\par
\pard{\pntext\f1\'B7\tab}{\*\pn\pnlvlblt\pnf1\pnindent0{\pntxtb\'B7}}\fi-360\li720 bullet\par
\trowd\trgaph108\cellx2000\cellx4000 \pard\intbl c1\cell c2\cell\row
\pard {\field{\*\fldinst{HYPERLINK ""http://x.org""}}{\fldrslt{\ul xlink}}} end\par
}";

        /// <summary>
        /// Adds class-based CSS, superscript, a nested ordered list, a table using colspan and
        /// rowspan, a line break, a mailto link and an inline data-URI image.
        /// </summary>
        private const string RichHtml = @"<html><head><style>p.x{color:red;font-size:14pt} .y{font-weight:bold}</style></head><body>
<p class='x'>Styled <span class='y'>bold</span> <i>ital</i> <sup>2</sup></p><ol><li>first<ol><li>nested</li></ol></li></ol>
<table style='border:1px solid black;width:100%'><tr><th>h1</th><th colspan=2>h2</th></tr><tr><td rowspan=2>r</td><td>x</td><td>y</td></tr><tr><td>z</td><td>w</td></tr></table>
<p>line<br/>break <a href='mailto:a@b.c'>mail</a></p><img src='data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mP8z8BQDwAEhQGAhKmMIQAAAABJRU5ErkJggg==' width=10 height=10/></body></html>";

        [Fact]
        public void RichRtfAndHtmlGoThroughEveryFormat()
        {
            RadDocument fromRtf = new RtfFormatProvider().Import(RichRtf);
            // Plain-text export separates a row's cells with a tab and keeps only a field's
            // displayed result, so the link reads "xlink". Trim removes any leading or trailing
            // line breaks.
            Assert.Equal(
                "Heading\r\nRed blue caf\u00e9 \u20ac\r\nbullet\r\nc1\tc2\r\nxlink end",
                new TxtFormatProvider().Export(fromRtf).Trim());

            RadDocument fromHtml = new HtmlFormatProvider().Import(RichHtml);
            // The br inside the paragraph is expected to come out as a CRLF within the text.
            Assert.Contains("line\r\nbreak mail", new TxtFormatProvider().Export(fromHtml));
            // The header row and the two body rows give three rows. The rowspan adds no row of its
            // own.
            Assert.Equal(3, fromHtml.EnumerateChildrenOfType<TableRow>().Count());

            foreach (RadDocument document in new[] { fromRtf, fromHtml })
            {
                string text = new TxtFormatProvider().Export(document);
                // XAML must reproduce the plain text exactly, line breaks included. The RTF and
                // DOCX checks remove every CRLF first, so they only require the same characters in
                // the same order.
                Assert.Equal(text, new TxtFormatProvider().Export(new XamlFormatProvider().Import(new XamlFormatProvider().Export(document))));
                Assert.Equal(text.Replace("\r\n", ""), new TxtFormatProvider().Export(new RtfFormatProvider().Import(new RtfFormatProvider().Export(document))).Replace("\r\n", ""));
                using (MemoryStream docx = new MemoryStream())
                using (MemoryStream pdf = new MemoryStream())
                {
                    new DocxFormatProvider().Export(document, docx);
                    Assert.Equal(text.Replace("\r\n", ""), new TxtFormatProvider().Export(new DocxFormatProvider().Import(docx.ToArray())).Replace("\r\n", ""));
                    // The PDF is only checked for size here and is not read back.
                    new PdfFormatProvider().Export(document, pdf);
                    Assert.True(pdf.Length > 100);
                }
            }
        }
    }
}
