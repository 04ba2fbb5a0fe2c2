using System.Windows.Markup;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The end of a commented range; it holds the comment (author, date and the comment's own document).
    /// </summary>
    [ContentProperty("Comment")]
    public class CommentRangeEnd : AnnotationRangeEnd
    {
        public CommentRangeEnd()
        {
        }

        public CommentRangeEnd(Comment comment)
        {
            this.Comment = comment;
        }

        [XamlCompositePropertySerializable]
        public Comment Comment { get; set; }

        /// <summary>
        /// The comment this range end holds, with its content document.
        /// </summary>
        public RelatedComment RelatedComment
        {
            get { return this.Comment == null ? null : new RelatedComment(this.Comment); }
        }

        public override bool SkipPositionBefore
        {
            get { return true; }
        }

        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            return new CommentRangeStart();
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new CommentRangeEnd();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
            CommentRangeEnd from = (CommentRangeEnd)fromElement;
            if (from.Comment != null)
            {
                this.Comment = from.Comment.CreateDeepCopy();
            }
        }
    }
}
