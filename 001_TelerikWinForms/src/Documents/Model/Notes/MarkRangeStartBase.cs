/*
 * Base for range starts whose visible mark is the Span right after the marker, kept current by
 * UpdateAssociatedSpan. It reports true for SkipPositionsInRange and false for SkipPositionBefore.
 * It reports PreserveAnnotation for delete, backspace and deletion of a selection.
 */
using System;

namespace Telerik.WinForms.Documents.Model.Notes
{
    public abstract class MarkRangeStartBase : FieldRangeStartBase
    {
        /// <summary>
        /// Mark text used when no real number or custom mark is available.
        /// </summary>
        internal static readonly string DEFAULT_TEXT = "*";

        public abstract void UpdateAssociatedSpan();

        public override bool SkipPositionsInRange
        {
            get
            {
                return true;
            }
        }

        public override bool SkipPositionBefore
        {
            get
            {
                return false;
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
                return AnnotationMarkerDeleteBehavior.PreserveAnnotation;
            }
        }

        public override AnnotationMarkerDeleteBehavior DeleteSelectedBehavior
        {
            get
            {
                return AnnotationMarkerDeleteBehavior.PreserveAnnotation;
            }
        }

        /// <summary>
        /// Null when there is no next sibling or the next sibling is not a Span.
        /// </summary>
        internal Span AssociadedSpan
        {
            get
            {
                return this.NextSibling as Span;
            }
        }
    }
}
