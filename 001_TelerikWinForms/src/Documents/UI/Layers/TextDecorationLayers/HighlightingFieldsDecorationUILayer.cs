/*
 * Draws field shading for one viewport update. Nothing is drawn unless the presenter's owner is a
 * RadRichTextBox in AutoShade mode and the caret is inside at least one field. It collects the
 * field ranges containing the caret inline, then shades every visible span that lies in one of
 * those ranges with a rectangle the full height of its line. All the rectangles go into one
 * geometry group, drawn by a single Path added to the layer's canvas.
 */
namespace Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers
{
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.Fields;
    using Telerik.WinForms.RichTextEditor;
    using UI = Telerik.WinControls.RichTextEditor.UI;

    /// <summary>
    /// Field shading: with FieldShadingMode AutoShade the fields that hold the caret get a light
    /// gray background (as Word shades fields "when selected"); with Never nothing is drawn.
    /// </summary>
    public class HighlightingFieldsDecorationUILayer : DecorationUILayerBase
    {
        /// <summary>
        /// Opaque (alpha 255) gray with equal red, green and blue of 217.
        /// </summary>
        private static readonly UI.Color ShadingColor = UI.Color.FromArgb(255, 217, 217, 217);

        public override string Name
        {
            get { return DefaultUILayers.HighlightFieldsDecoration; }
        }

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            // Owner is only an interface; FieldShadingMode exists on RadRichTextBox, so any other
            // container gets no shading.
            RadRichTextBox editor = context.Presenter.Owner as RadRichTextBox;
            RadDocument document = this.Document;
            if (editor == null || document == null || editor.FieldShadingMode != FieldShadingType.AutoShade)
            {
                return;
            }

            Inline caretInline = document.CaretPosition.GetCurrentInline();
            if (caretInline == null)
            {
                return;
            }

            // A set, so the check made for each visible span is a fast lookup.
            HashSet<FieldRangeStartBase> shadedFields = new HashSet<FieldRangeStartBase>(document.GetContainingAnnotationRanges<FieldRangeStartBase>(caretInline, true));
            if (shadedFields.Count == 0)
            {
                return;
            }

            UI.GeometryGroup group = new UI.GeometryGroup();
            foreach (SpanLayoutBox spanBox in context.GetVisibleTextLayoutBoxes())
            {
                Span span = spanBox.AssociatedSpan;
                // A span is shaded when any field range containing it is one of the caret's
                // fields.
                if (span == null || !document.GetContainingAnnotationRanges<FieldRangeStartBase>(span, false).Any(shadedFields.Contains))
                {
                    continue;
                }

                System.Drawing.RectangleF bounds = spanBox.ControlBoundingRectangle;
                // Moves the top from the span's own box up to the line's top, so spans of
                // different font sizes on one line get a band of equal height. Line baseline
                // offset 14 and span baseline offset 10 raise the top by 4, and the band is then
                // LineInfo.Height tall.
                float top = bounds.Top - (spanBox.LineInfo.BaselineOffset - spanBox.BaselineOffset);
                UI.PathGeometry geometry = new UI.PathGeometry();
                // A closed, filled rectangle: top-left start, then bottom-left, bottom-right,
                // top-right, closed back to the start.
                UI.PathFigure figure = new UI.PathFigure { IsClosed = true, IsFilled = true, StartPoint = new UI.Point(bounds.Left, top) };
                UI.PolyLineSegment segment = new UI.PolyLineSegment();
                segment.Points.Add(new UI.Point(bounds.Left, top + spanBox.LineInfo.Height));
                segment.Points.Add(new UI.Point(bounds.Right, top + spanBox.LineInfo.Height));
                segment.Points.Add(new UI.Point(bounds.Right, top));
                figure.Segments.Add(segment);
                geometry.Figures.Add(figure);
                group.Children.Add(geometry);
            }

            // When no visible span is in a shaded field, no element is added.
            if (group.Children.Count > 0)
            {
                UI.Path path = new UI.Path();
                path.Fill = new System.Drawing.SolidBrush(ShadingColor);
                // Clicks pass through the shading to the text underneath.
                path.IsHitTestVisible = false;
                path.Data = group;
                this.AddDecorationElement(path);
            }
        }
    }
}
