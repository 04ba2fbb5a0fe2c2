/*
 * Writes one comment into the RTF stream where its range ends. It writes the initials and author
 * groups, then the \chatn anchor, then an annotation group holding the reference number and the
 * comment text. If the range end has no Comment, nothing is written.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Export
{
    /// <summary>
    /// Writes a comment as an RTF annotation (author and text) where its range ends.
    /// </summary>
    internal class CommentExporter
    {
        private readonly RtfDocumentExporter exporter;
        private readonly RtfWriter writer;

        public CommentExporter(RtfDocumentExporter exporter, RtfWriter writer)
        {
            this.exporter = exporter;
            this.writer = writer;
        }

        public void ExportComment(CommentRangeEnd commentRangeEnd)
        {
            Comment comment = commentRangeEnd.Comment;
            if (comment == null)
            {
                return;
            }

            // Null initials or author are written as empty text, so both groups are always emitted
            // for an exported comment.
            using (this.writer.WriteGroup("atnid", true))
            {
                this.writer.WriteText(comment.Initials ?? string.Empty);
            }

            using (this.writer.WriteGroup("atnauthor", true))
            {
                this.writer.WriteText(comment.Author ?? string.Empty);
            }

            this.writer.WriteTag("chatn");
            using (this.writer.WriteGroup("annotation", true))
            {
                using (this.writer.WriteGroup("atnref", true))
                {
                    // InvariantCulture keeps the number in plain ASCII digits whatever the current
                    // culture is.
                    this.writer.WriteText(commentRangeEnd.AnnotationID.ToString(System.Globalization.CultureInfo.InvariantCulture));
                }

                this.writer.WriteText(comment.Content);
            }
        }
    }
}
