/*
 * Colours the brackets drawn around field ranges. The filter admits only field range markers, and
 * the colour follows the field's display mode. End markers are resolved to their start, so both
 * brackets of one field get the same colour.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    internal class FieldsDecoration : AnnotationBoxDecorationBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.FieldsDecoration;
            }
        }

        protected override bool AnnotationBoxFilter(AnnotationMarkerLayoutBox annotationMarkerBox)
        {
            return (annotationMarkerBox.AssociatedAnnotationMarker is IFieldRangeMarker);
        }

        protected override Color GetBracketColor(AnnotationMarkerLayoutBox marker)
        {
            Color color = Colors.Gray;

            // An end marker is resolved through its Start, so the colour always comes from a
            // FieldRangeStart.
            FieldRangeStart start = marker.AssociatedInline as FieldRangeStart;
            if (start == null)
            {
                FieldRangeEnd end = marker.AssociatedInline as FieldRangeEnd;
                if (end != null)
                {
                    start = (FieldRangeStart)end.Start;
                }
            }

            if (start != null)
            {
                // Code gives red, DisplayName green and Result blue; any other mode keeps the gray
                // default.
                switch (start.Field.DisplayMode)
                {
                    case FieldDisplayMode.Code:
                        color = Colors.Red;
                        break;
                    case FieldDisplayMode.DisplayName:
                        color = Colors.Green;
                        break;
                    case FieldDisplayMode.Result:
                        color = Colors.Blue;
                        break;
                }
            }

            RadDocument rootDocument = start.GetRootDocument();

            // A TC field outside code mode gets transparent brackets while the root document hides
            // formatting symbols. Its brackets therefore show only when formatting symbols are on
            // or the field is in code mode.
            if (start.Field.DisplayMode != FieldDisplayMode.Code && start.Field is TCField &&
                rootDocument != null && !rootDocument.ShowFormattingSymbols)
            {
                color = Colors.Transparent;
            }

            return color;
        }
    }
}
