/*
 * Brackets tracked-change ranges. Only revision range starts and ends pass the filter; inserted
 * ranges are drawn green and deleted ones red. Any other revision marker type throws, so a new
 * revision kind needs its own colour here.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Revisions;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    internal class RevisionRangesDecoration : AnnotationBoxDecorationBase
    {
        public override string Name
        {
            get
            {
                return Layers.DefaultUILayers.RevisionRangesDecoration;
            }
        }

        protected override bool AnnotationBoxFilter(AnnotationMarkerLayoutBox annotationMarkerBox)
        {
            return (annotationMarkerBox.AssociatedAnnotationMarker is RevisionRangeStart
                || annotationMarkerBox.AssociatedAnnotationMarker is RevisionRangeEnd);
        }

        protected override Color GetBracketColor(AnnotationMarkerLayoutBox marker)
        {
            if (marker.AssociatedAnnotationMarker is InsertRangeStart || marker.AssociatedAnnotationMarker is InsertRangeEnd)
            {
                return Colors.Green;
            }
            else if (marker.AssociatedAnnotationMarker is DeleteRangeStart || marker.AssociatedAnnotationMarker is DeleteRangeEnd)
            {
                return Colors.Red;
            }
            else
            {
                // Reached for revision markers that are neither insertions nor deletions; the
                // layer throws instead of picking a colour.
                throw new NotImplementedException("Unknown revision marker type: " + marker.GetType().Name);
            }
        }
    }
}
