namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The start of the text a comment is about. The comment itself is kept on the range end.
    /// </summary>
    public class CommentRangeStart : AnnotationRangeStart
    {
        public override bool SkipPositionBefore
        {
            get { return false; }
        }

        public Comment Comment
        {
            get
            {
                CommentRangeEnd end = this.End as CommentRangeEnd;
                return end != null ? end.Comment : null;
            }
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new CommentRangeStart();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
