using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Code;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Import
{
    /// <summary>
    /// Base of the importers of code blocks: a code block becomes the editor's code block table (one fixed
    /// cell in the code block style), its lines numbered through one list when the block numbers its lines,
    /// and the table's content wrapped in a code annotation that keeps the language.
    /// </summary>
    internal abstract class CodeBlockImporterBase
    {
        protected CodeBlockImporterBase(HtmlDocumentImporter htmlDocumentImporter)
        {
            this.HtmlDocumentImporter = htmlDocumentImporter;
        }

        public HtmlDocumentImporter HtmlDocumentImporter { get; private set; }

        /// <summary>
        /// The list that numbers the lines of the block being imported; null while no line is numbered.
        /// </summary>
        public DocumentList DocumentList { get; set; }

        public abstract void Import(INode node);

        /// <summary>
        /// A new, empty code block table.
        /// </summary>
        protected Table GetCodeBlockTable()
        {
            Table table = new Table(1, 1) { HasFixedStructure = true };
            table.StyleName = RadDocumentDefaultStyles.CodeBlockStyleName;
            return table;
        }

        /// <summary>
        /// The id of the list that numbers the block's lines, made on the first numbered line in the document
        /// the element belongs to.
        /// </summary>
        protected int GetDocumentListId(DocumentElement element)
        {
            if (this.DocumentList == null)
            {
                this.DocumentList = new DocumentList(CodeFormatter.GetListStyle(), element.GetRootDocument());
            }

            return this.DocumentList.ID;
        }

        /// <summary>
        /// Wraps the content of the table's cell in a code annotation with the block's language and numbering.
        /// </summary>
        protected void AddCodeAnnotationToTable(Table table, string programmingLanguage)
        {
            TableCell cell = table.Rows.First.Cells.First;
            Paragraph first = cell.Blocks.First as Paragraph;
            Paragraph last = cell.Blocks.Last as Paragraph;
            if (first == null || last == null)
            {
                return;
            }

            CodeAnnotationRangeStart start = new CodeAnnotationRangeStart();
            start.Language = programmingLanguage;
            start.IsLineNumberingEnabled = this.DocumentList != null;
            CodeAnnotationRangeEnd end = new CodeAnnotationRangeEnd();
            end.PairWithStart(start);

            if (first.Inlines.Count == 0)
            {
                first.Inlines.Add(start);
            }
            else
            {
                first.Inlines.AddBefore(first.Inlines.First, start);
            }

            last.Inlines.Add(end);
        }
    }
}
