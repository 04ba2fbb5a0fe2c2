/*
 * Brackets read-only ranges in red. The filter admits only read-only range markers. ShouldUpdateUI
 * returns the document's ShowReadOnlyRangesHighlight flag, so whether this layer updates follows
 * that setting.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    internal class ReadOnlyRangesDecoration : AnnotationBoxDecorationBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.ReadOnlyRangesDecoration;
            }
        }

        protected override bool ShouldUpdateUI()
        {
            return this.Document.ShowReadOnlyRangesHighlight;
        }

        protected override bool AnnotationBoxFilter(AnnotationMarkerLayoutBox annotationMarkerBox)
        {
            return (annotationMarkerBox.AssociatedAnnotationMarker is IReadOnlyRangeMarker);
        }

        protected override Color GetBracketColor(AnnotationMarkerLayoutBox marker)
        {
            return Colors.Red;
        }
    }
}
