/*
 * Marks where a permission range ends. Its matching start is a PermissionRangeStart, and it copies
 * no content from another element, since that override is empty.
 */
namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The end of a permission range.
    /// </summary>
    public class PermissionRangeEnd : AnnotationRangeEnd
    {
        /// <summary>
        /// True here, while PermissionRangeStart returns false.
        /// </summary>
        public override bool SkipPositionBefore
        {
            get { return true; }
        }

        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            return new PermissionRangeStart();
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new PermissionRangeEnd();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
