using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    /// <summary>
    /// Draws a bracket at every visible annotation marker the filter accepts: "[" at range starts
    /// and "]" at range ends, as tall as the line, in the colour the subclass gives (transparent
    /// draws nothing). By default brackets show while the document shows formatting symbols.
    /// </summary>
    internal abstract class AnnotationBoxDecorationBase : DecorationUILayerBase
    {
        /// <summary>How far the bracket's arms reach from its stem, in pixels.</summary>
        private const float BracketArm = 3f;

        protected virtual bool ShouldUpdateUI()
        {
            return this.Document != null && this.Document.ShowFormattingSymbols;
        }

        protected abstract bool AnnotationBoxFilter(AnnotationMarkerLayoutBox annotationMarkerBox);

        protected abstract Color GetBracketColor(AnnotationMarkerLayoutBox marker);

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            if (this.Document == null || !this.ShouldUpdateUI())
            {
                return;
            }

            foreach (AnnotationMarkerLayoutBox marker in context.GetVisibleLayoutBoxes<AnnotationMarkerLayoutBox>().Where(this.AnnotationBoxFilter))
            {
                Color color = this.GetBracketColor(marker);
                if (color.A == 0)
                {
                    continue;
                }

                System.Drawing.RectangleF bounds = marker.ControlBoundingRectangle;
                float height = marker.LineInfo != null ? (float)marker.LineInfo.Height : bounds.Height;
                float top = marker.LineInfo != null ? bounds.Top - (float)(marker.LineInfo.BaselineOffset - marker.BaselineOffset) : bounds.Top;
                bool isEnd = marker.AssociatedAnnotationMarker is AnnotationRangeEnd;
                float stem = bounds.Left;
                float arm = isEnd ? stem - BracketArm : stem + BracketArm;

                PathFigure figure = new PathFigure { IsClosed = false, IsFilled = false, StartPoint = new Point(arm, top) };
                PolyLineSegment segment = new PolyLineSegment();
                segment.Points.Add(new Point(stem, top));
                segment.Points.Add(new Point(stem, top + height));
                segment.Points.Add(new Point(arm, top + height));
                figure.Segments.Add(segment);
                PathGeometry geometry = new PathGeometry();
                geometry.Figures.Add(figure);

                Path path = new Path();
                path.Stroke = new System.Drawing.SolidBrush(color);
                path.StrokeThickness = 1;
                path.IsHitTestVisible = false;
                path.Data = geometry;
                this.AddDecorationElement(path);
            }
        }
    }
}
