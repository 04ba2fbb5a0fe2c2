/*
 * An annotation marker with no content of its own that reports false for SkipPositionBefore, so
 * moving a document position forward does not jump over the spot before it.
 */
namespace Telerik.WinForms.Documents.Model.Revisions
{
    internal class PositionMarker : AnnotationMarkerBase
    {
        public override bool SkipPositionBefore
        {
            get
            {
                return false;
            }
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new PositionMarker();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
