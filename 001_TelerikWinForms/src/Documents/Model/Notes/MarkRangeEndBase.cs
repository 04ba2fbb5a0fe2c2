/*
 * Shared end marker for note ranges. It reports true for SkipPositionBefore, PreserveAnnotation on
 * delete and SelectAnnotation on backspace, and leaves range-start creation and cloning to
 * subclasses.
 */
namespace Telerik.WinForms.Documents.Model.Notes
{
    public abstract class MarkRangeEndBase : FieldRangeEndBase
    {
        public override bool SkipPositionBefore
        {
            get
            {
                return true;
            }
        }

        public override AnnotationMarkerDeleteBehavior DeleteBehavior
        {
            get
            {
                return AnnotationMarkerDeleteBehavior.PreserveAnnotation;
            }
        }

        public override AnnotationMarkerDeleteBehavior BackspaceBehavior
        {
            get
            {
                return AnnotationMarkerDeleteBehavior.SelectAnnotation;
            }
        }
    }
}
