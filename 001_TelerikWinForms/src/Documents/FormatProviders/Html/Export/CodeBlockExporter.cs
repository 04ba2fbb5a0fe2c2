using System.Linq;
using System.Text;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Export
{
    /// <summary>
    /// Writes a code block (the fixed one-cell table the code formatter builds) as preformatted
    /// HTML: a &lt;pre&gt; with one line per paragraph of the block, the text escaped by the writer.
    /// </summary>
    internal class CodeBlockExporter
    {
        private readonly HtmlDocumentExporter exporter;

        public CodeBlockExporter(HtmlDocumentExporter exporter)
        {
            this.exporter = exporter;
        }

        public void Export(Table table)
        {
            StringBuilder code = new StringBuilder();
            foreach (Paragraph paragraph in table.EnumerateChildrenOfType<Paragraph>())
            {
                if (code.Length > 0)
                {
                    code.Append('\n');
                }

                code.Append(string.Concat(paragraph.EnumerateChildrenOfType<Span>().Select(s => s.Text)));
            }

            HtmlWriter writer = this.exporter.Writer;
            writer.StartTag("pre");
            writer.AddAttribute("class", "code");
            writer.WriteValue(code.ToString());
            writer.EndTagNoSelfClose();
        }
    }
}
