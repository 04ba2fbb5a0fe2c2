/*
 * Imports a code-block element as a table built by the base class; the table is added to the
 * document before its content is read. Import walks the element's children to find rows,
 * ImportTableRow finds cells inside each row, and ImportTableCell reads each cell's children into
 * one paragraph. ImportCodeNode and ImportContentNode then turn text-bearing nodes into spans, and
 * wrappers that are not rows or cells are descended through recursively. Each Import method calls
 * PushNewNodeBegin, PushPredefinedStyleNode and PushNodeStyle for its node and a single
 * StyleEvaluator.Pop at the end; that pairing must hold for every node visited, wrappers included.
 */
using System;
using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Import
{
    internal class CodeBlockImporter : CodeBlockImporterBase
    {
        public CodeBlockImporter(HtmlDocumentImporter htmlDocumentImporter)
            : base(htmlDocumentImporter)
        {
        }
        
        public override void Import(INode node)
        {
            if (this.DocumentList != null)
            {
                this.DocumentList = null;
            }
            
            Table table = this.GetCodeBlockTable();
            
            this.HtmlDocumentImporter.AddBlock(table);
            foreach (INode childNode in node.Children())
            {
                this.ImportTableRow(table, childNode);
            }

            // The language is read from the data-language attribute and attached only after every
            // row has been imported.
            string programmingLanguage = node.GetAttributeValue("data-language");
            this.AddCodeAnnotationToTable(table, programmingLanguage);
        }

        private void ImportTableRow(Table table, INode node)
        {
            this.HtmlDocumentImporter.StyleEvaluator.PushNewNodeBegin(node);
            this.HtmlDocumentImporter.PushPredefinedStyleNode(node);
            this.HtmlDocumentImporter.StyleEvaluator.PushNodeStyle(node);
            if (HtmlDocumentImporter.NodeIsTableRow(node))
            {
                // No row is created here. Content goes into the table's current last row, in a new
                // paragraph appended to its last cell, and every cell of this HTML row writes into
                // that same paragraph.
                TableRow row = table.Rows.Last;
                Paragraph paragraph = new Paragraph();
                row.Cells.Last.Blocks.Add(paragraph);
                // Row styling and paragraph properties are taken from the row node after its
                // styles have been pushed above.
                this.HtmlDocumentImporter.ApplyTableRowStyling(row, node);
                this.HtmlDocumentImporter.SetParagraphPropertiesFromNode(node, paragraph);
                
                foreach (INode childNode in node.Children())
                {
                    this.ImportTableCell(row, paragraph, childNode);
                }
            }
            else
            {
                foreach (INode childNode in node.Children())
                {
                    this.ImportTableRow(table, childNode);
                }
            }
            this.HtmlDocumentImporter.StyleEvaluator.Pop();
        }

        private void ImportTableCell(TableRow row, Paragraph paragraph, INode node)
        {
            this.HtmlDocumentImporter.StyleEvaluator.PushNewNodeBegin(node);
            this.HtmlDocumentImporter.PushPredefinedStyleNode(node);
            this.HtmlDocumentImporter.StyleEvaluator.PushNodeStyle(node);
            if (HtmlDocumentImporter.NodeIsTableCell(node))
            {
                TableCell cell = row.Cells.Last;
                // PushState makes the cell the current container while its children are imported.
                // PopState below restores the previous container, so the two calls must stay
                // paired.
                this.HtmlDocumentImporter.PushState();
                this.HtmlDocumentImporter.CurrentState.Container = cell;
                
                foreach (INode childNode in node.Children())
                {
                    // A child with the lineNumbering class is not imported as text; it only sets
                    // the paragraph's ListId from GetDocumentListId.
                    if (HtmlDocumentImporter.NodeHasClass(childNode, "lineNumbering"))
                    {
                        paragraph.ListId = this.GetDocumentListId(row);
                    }
                    else
                    {
                        this.ImportCodeNode(childNode, paragraph);
                    }
                }
                this.HtmlDocumentImporter.PopState();
            }
            else
            {
                foreach (INode childNode in node.Children())
                {
                    this.ImportTableCell(row, paragraph, childNode);
                }
            }
            this.HtmlDocumentImporter.StyleEvaluator.Pop();
        }
        
        private void ImportCodeNode(INode node, Paragraph paragraph)
        {
            this.HtmlDocumentImporter.StyleEvaluator.PushNewNodeBegin(node);
            this.HtmlDocumentImporter.PushPredefinedStyleNode(node);
            this.HtmlDocumentImporter.StyleEvaluator.PushNodeStyle(node);
            // A text-bearing element contributes its direct children as content; any other node is
            // tried as content itself. Only one level is read, so elements nested deeper inside a
            // text-bearing child are not imported.
            if (HtmlDocumentImporter.NodeCanContainText(node))
            {
                foreach (INode childNode in node.Children())
                {
                    this.ImportContentNode(childNode, paragraph);
                }
            }
            else
            {
                this.ImportContentNode(node, paragraph);
            }
            this.HtmlDocumentImporter.StyleEvaluator.Pop();
        }
        
        private void ImportContentNode(INode node, Paragraph paragraph)
        {
            // Only nodes that NodeIsContentNode accepts become spans; anything else passed here is
            // skipped without error.
            if (HtmlDocumentImporter.NodeIsContentNode(node))
            {
                Span span = this.HtmlDocumentImporter.CreateSpanFromTextNode(node, paragraph);
                paragraph.Inlines.Add(span);
            }
        }
    }
}
