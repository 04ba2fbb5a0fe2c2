/*
 * Marks where a hyperlink range ends. It creates a HyperlinkRangeStart as its matching start,
 * clones as a new HyperlinkRangeEnd, copies no content, and reports RemoveAnnotation as its
 * backspace behavior.
 */
using System.Windows.Markup;

namespace Telerik.WinForms.Documents.Model
{
    public class HyperlinkRangeEnd : FieldRangeEndBase, IHyperlinkRangeMarker
    {
        public HyperlinkRangeEnd()
        {
        }

        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            return new HyperlinkRangeStart();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new HyperlinkRangeEnd();
        }

        public override AnnotationMarkerDeleteBehavior BackspaceBehavior
        {
            get
            {
                return AnnotationMarkerDeleteBehavior.RemoveAnnotation;
            }
        }
    }
}
