/*
 * Writes the comments part. It finds every comment range end marker that has a comment attached
 * and writes one comment element for each, in document order. The id written is the marker's
 * annotation id, which links each entry to the range markers in the body. The comment's own blocks
 * are written by a MainDocumentExporter working over the comment body. The exporter context is
 * reset before each comment and again after the part is done, so state does not leak between
 * comments or into the next part.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    /// <summary>
    /// word/comments.xml: one w:comment per comment of the document, with the id its range
    /// markers carry in the body, the author, initials and date, and the comment's blocks.
    /// </summary>
    internal class CommentsExporter : DocxPartExporterBase
    {
        private readonly RadDocument document;

        public CommentsExporter(DocxExporter writer, RadDocument document)
            : base(writer)
        {
            this.document = document;
        }

        public override string PartPath
        {
            get { return "word\\comments.xml"; }
        }

        public override void Export()
        {
            // The markers are collected into a list before any writing starts. Markers with no
            // comment are left out, so they produce no entry.
            List<CommentRangeEnd> ends = this.document.EnumerateChildrenOfType<CommentRangeEnd>().Where(e => e.Comment != null).ToList();
            this.Writer.WriteWmlStartElement("comments");
            try
            {
                foreach (CommentRangeEnd end in ends)
                {
                    // Reset before each comment, so context left over from the main body or from
                    // the previous comment is not applied to this one.
                    this.Writer.Context.Reset();
                    this.ExportComment(end);
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }

            // Reset again after the part, so whatever is exported next starts with a fresh
            // context.
            this.Writer.Context.Reset();
        }

        private void ExportComment(CommentRangeEnd end)
        {
            Comment comment = end.Comment;
            this.Writer.WriteWmlStartElement("comment");
            try
            {
                this.Writer.WriteWmlAttribute("id", end.AnnotationID);
                // The author attribute is always written, as an empty string when the author is
                // null. Initials and date are written only when they are set.
                this.Writer.WriteWmlAttribute("author", comment.Author ?? string.Empty);
                if (!string.IsNullOrEmpty(comment.Initials))
                {
                    this.Writer.WriteWmlAttribute("initials", comment.Initials);
                }

                // The default DateTime value counts as having no date. Other dates are formatted
                // with the invariant culture in a fixed pattern that ends in a literal Z.
                if (comment.Date != default(DateTime))
                {
                    this.Writer.WriteWmlAttribute("date", comment.Date.ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture));
                }

                if (comment.Body != null)
                {
                    // Blocks from all sections of the comment body are written one after another,
                    // straight into the comment element.
                    MainDocumentExporter bodyExporter = new MainDocumentExporter(this.Writer, comment.Body);
                    foreach (Section section in comment.Body.Sections)
                    {
                        foreach (Block block in section.Blocks)
                        {
                            bodyExporter.ExportBlock(block);
                        }
                    }
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }
    }
}
