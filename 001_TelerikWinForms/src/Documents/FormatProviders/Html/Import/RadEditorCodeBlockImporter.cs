/*
 * Imports an HTML code block node as a table that is obtained from the base class, added to the
 * document, filled with one paragraph per block-level child, and then given a code annotation.
 * Every node handled pushes style state on the importer's StyleEvaluator with the same three calls
 * and pops it once when done, so pushes and pops must stay paired. ImportSpanAsParentNode and
 * ImportContentNode call each other to walk nested inline nodes down to content nodes, which
 * become spans.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Html.Import
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;
    using Model = Telerik.WinForms.Documents.Model;

    internal class RadEditorCodeBlockImporter : CodeBlockImporterBase
    {
        public RadEditorCodeBlockImporter(HtmlDocumentImporter htmlDocumentImporter)
            : base(htmlDocumentImporter)
        {
        }

        public override void Import(INode node)
        {
            // Drops any DocumentList kept on this importer from an earlier call before the new
            // block is built.
            if (this.DocumentList != null)
            {
                this.DocumentList = null;
            }

            Model.Table codeBlockTable = this.GetCodeBlockTable();
            // The table is added before it has content; paragraphs are later appended to the last
            // cell of its last row.
            this.HtmlDocumentImporter.AddBlock(codeBlockTable);

            foreach (INode childNode in node.Children())
            {
                this.DivAsParagraph(codeBlockTable, childNode);
            }

            this.AddCodeAnnotationToTable(codeBlockTable, null);
        }

        private void DivAsParagraph(Model.Table table, INode node)
        {
            // Children that are not block elements are skipped, so loose text directly inside the
            // code block node produces no paragraph.
            if (HtmlDocumentImporter.NodeIsBlockElement(node))
            {
                this.HtmlDocumentImporter.StyleEvaluator.PushNewNodeBegin(node);
                this.HtmlDocumentImporter.PushPredefinedStyleNode(node);
                this.HtmlDocumentImporter.StyleEvaluator.PushNodeStyle(node);

                Model.Paragraph paragraph = new Model.Paragraph();

                // We will dump all blocks into one
                table.Rows.Last.Cells.Last.Blocks.Add(paragraph);
                this.HtmlDocumentImporter.SetParagraphPropertiesFromNode(node, paragraph, null);

                // Keeps children that are span nodes or can hold text, but not content nodes. A
                // single match is imported even if it is not a span, and no match leaves the
                // paragraph empty.
                var filteredNodes = node.Children().Where(n => (HtmlDocumentImporter.NodeIsSpanNode(n) || HtmlDocumentImporter.NodeCanContainText(n)) && !HtmlDocumentImporter.NodeIsContentNode(n)).ToList();
                if (filteredNodes.Count == 1)
                {
                    this.ImportSpanAsParentNode(filteredNodes[0], paragraph);
                }
                else if (filteredNodes.Count > 1)
                {
                    // With several matches, the paragraph gets a list id from the table and only
                    // span nodes are imported, so other text containers are dropped.
                    paragraph.ListId = this.GetDocumentListId(table);
                    foreach (var spanNode in filteredNodes)
                    {
                        if (HtmlDocumentImporter.NodeIsSpanNode(spanNode))
                        {
                            this.ImportSpanAsParentNode(spanNode, paragraph);
                        }
                    }
                }

                this.HtmlDocumentImporter.StyleEvaluator.Pop();
            }
        }

        private void ImportSpanAsParentNode(INode node, Model.Paragraph paragraph)
        {
            if (node == null)
            {
                return;
            }

            this.HtmlDocumentImporter.StyleEvaluator.PushNewNodeBegin(node);
            this.HtmlDocumentImporter.PushPredefinedStyleNode(node);
            this.HtmlDocumentImporter.StyleEvaluator.PushNodeStyle(node);
            // A childless node is passed on itself; otherwise each child is passed, and
            // ImportContentNode comes back here for children that are not content nodes.
            if (node.ChildNodes.Length == 0)
            {
                this.ImportContentNode(node, paragraph);
            }
            else
            {
                foreach (var child in node.Children())
                {
                    this.ImportContentNode(child, paragraph);
                }
            }

            this.HtmlDocumentImporter.StyleEvaluator.Pop();
        }

        private void ImportContentNode(INode node, Model.Paragraph paragraph)
        {
            if (!HtmlDocumentImporter.NodeIsContentNode(node))
            {
                this.ImportSpanAsParentNode(node, paragraph);
            }
            else
            {
                this.HtmlDocumentImporter.StyleEvaluator.PushNewNodeBegin(node);
                this.HtmlDocumentImporter.PushPredefinedStyleNode(node);
                this.HtmlDocumentImporter.StyleEvaluator.PushNodeStyle(node);

                // font-family and font-size are given as styles to omit when the span is built
                // from the text node.
                LinkedList<string> stylesToOmit = new LinkedList<string>();
                stylesToOmit.AddLast("font-family");
                stylesToOmit.AddLast("font-size");

                Model.Span span = this.HtmlDocumentImporter.CreateSpanFromTextNode(node, paragraph, stylesToOmit);
                paragraph.Inlines.Add(span);
                this.HtmlDocumentImporter.StyleEvaluator.Pop();
            }
        }
    }
}
