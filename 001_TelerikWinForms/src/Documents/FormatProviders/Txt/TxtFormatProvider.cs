/*
 * Converts between plain text and RadDocument. Import reads the stream as UTF-8, honouring a byte
 * order mark, normalises newlines with TelerikHelper.CleanUpNewLines and splits on "\r\n", giving
 * one paragraph per line in a single section. Export turns each paragraph and each table row into
 * a line and joins the lines with "\r\n". It writes UTF-8 without a byte order mark.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Txt
{
    /// <summary>
    /// Plain text: each line is a paragraph. Export writes the text of every paragraph on its own line (table cells
    /// are separated by tabs), leaving out formatting, images and annotations.
    /// </summary>
    [DefaultDocumentFormatProvider]
    public class TxtFormatProvider : DocumentFormatProviderBase, ITextBasedDocumentFormatProvider
    {
        private static readonly IEnumerable<string> SUPPORTED_EXTENSIONS = new string[] { ".txt" };

        public override string Name
        {
            get { return "TxtFormatProvider"; }
        }

        public override string FilesDescription
        {
            get { return "Text Files"; }
        }

        public override IEnumerable<string> SupportedExtensions
        {
            get { return SUPPORTED_EXTENSIONS; }
        }

        public override bool CanImport
        {
            get { return true; }
        }

        public override bool CanExport
        {
            get { return true; }
        }

        public override RadDocument Import(Stream input)
        {
            // Disposing the reader also closes the input stream.
            using (StreamReader reader = new StreamReader(input, Encoding.UTF8, true))
            {
                return this.Import(reader.ReadToEnd());
            }
        }

        public RadDocument Import(string input)
        {
            RadDocument document = new RadDocument();
            Section section = new Section();
            document.Sections.Add(section);
            // Null input counts as empty and yields one empty paragraph. A trailing newline adds
            // an empty last paragraph: "a\r\nb\r\n" gives "a", "b" and "".
            string text = TelerikHelper.CleanUpNewLines(input ?? string.Empty);
            foreach (string line in text.Split(new[] { "\r\n" }, System.StringSplitOptions.None))
            {
                Paragraph paragraph = new Paragraph();
                // An empty line gets a paragraph with no inlines rather than an empty span.
                if (line.Length > 0)
                {
                    paragraph.Inlines.Add(new Span(line));
                }

                section.Blocks.Add(paragraph);
            }

            return document;
        }

        public override void Export(RadDocument document, Stream output)
        {
            // The writer is flushed but not disposed, so the output stream stays open for the
            // caller.
            StreamWriter writer = new StreamWriter(output, new UTF8Encoding(false));
            writer.Write(this.Export(document));
            writer.Flush();
        }

        public new string Export(RadDocument document)
        {
            List<string> lines = new List<string>();
            foreach (Section section in document.Sections)
            {
                foreach (Block block in section.Blocks)
                {
                    AppendBlock(block, lines);
                }
            }

            return string.Join("\r\n", lines);
        }

        private static void AppendBlock(Block block, List<string> lines)
        {
            Paragraph paragraph = block as Paragraph;
            if (paragraph != null)
            {
                // Blocks that are neither paragraphs nor tables add no line.
                lines.Add(GetParagraphText(paragraph));
                return;
            }

            Table table = block as Table;
            if (table != null)
            {
                foreach (TableRow row in table.Rows)
                {
                    // One line per row, with cells joined by tabs and a cell's paragraphs joined
                    // by spaces, so cells "a" and "b","c" give "a\tb c". Tables nested in cells
                    // are left out.
                    lines.Add(string.Join("\t", row.Cells.Select(c => string.Join(" ", c.Blocks.OfType<Paragraph>().Select(GetParagraphText)))));
                }
            }
        }

        private static string GetParagraphText(Paragraph paragraph)
        {
            StringBuilder text = new StringBuilder();
            foreach (Inline inline in paragraph.Inlines)
            {
                // Break derives from Span (its text is the break's symbol), so it is tested first.
                Span span = inline as Span;
                if (inline is Break)
                {
                    // A break splits the paragraph's text across lines, so re-importing it yields
                    // several paragraphs.
                    text.Append("\r\n");
                }
                else if (span != null)
                {
                    text.Append(span.Text);
                }
            }

            return text.ToString();
        }
    }
}
