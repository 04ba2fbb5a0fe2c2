/*
 * Marks hyperlink ranges with brackets. The filter admits only hyperlink range markers, and each
 * admitted marker, start or end, gets the same blue colour, so this decoration keeps no per-link
 * state.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    internal class HyperlinkDecoration : AnnotationBoxDecorationBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.HyperlinkDecoration;
            }
        }

        protected override bool AnnotationBoxFilter(AnnotationMarkerLayoutBox annotationMarkerBox)
        {
            return (annotationMarkerBox.AssociatedAnnotationMarker is IHyperlinkRangeMarker);
        }

        protected override Color GetBracketColor(AnnotationMarkerLayoutBox marker)
        {
            return Colors.Blue;
        }
    }
}
