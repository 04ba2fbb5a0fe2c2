namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The end of a bookmark.
    /// </summary>
    public class BookmarkRangeEnd : AnnotationRangeEnd
    {
        public override bool SkipPositionBefore
        {
            get { return true; }
        }

        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            return new BookmarkRangeStart();
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new BookmarkRangeEnd();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
