using System.Collections.Generic;
using Telerik.WinForms.Documents.Model.Notes;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>The ranges of one kind of annotation in a document (comments, footnotes, endnotes), read through their range ends.</summary>
    public class AnnotationRanges<TRangeEnd> where TRangeEnd : AnnotationMarkerBase
    {
        private readonly RadDocument document;

        internal AnnotationRanges(RadDocument document)
        {
            this.document = document;
        }

        public IEnumerable<TRangeEnd> EnumerateRangeEnds()
        {
            return this.document.GetAnnotationMarkersOfType<TRangeEnd>();
        }
    }

    /// <summary>The comment a comment range end holds, with the document of its content.</summary>
    public class RelatedComment
    {
        internal RelatedComment(Comment comment)
        {
            this.Comment = comment;
        }

        public Comment Comment { get; private set; }

        public RadDocument Content
        {
            get { return this.Comment.Body; }
        }
    }

    /// <summary>The footnote or endnote a note range end holds, with the document of its content.</summary>
    public class RelatedNote
    {
        internal RelatedNote(Note note)
        {
            this.Note = note;
        }

        public Note Note { get; private set; }

        public RadDocument Content
        {
            get { return this.Note.Body; }
        }
    }

    public partial class RadDocument
    {
        public AnnotationRanges<CommentRangeEnd> CommentRanges
        {
            get { return new AnnotationRanges<CommentRangeEnd>(this); }
        }

        public AnnotationRanges<FootnoteRangeEnd> FootnoteRanges
        {
            get { return new AnnotationRanges<FootnoteRangeEnd>(this); }
        }

        public AnnotationRanges<EndnoteRangeEnd> EndnoteRanges
        {
            get { return new AnnotationRanges<EndnoteRangeEnd>(this); }
        }
    }
}
