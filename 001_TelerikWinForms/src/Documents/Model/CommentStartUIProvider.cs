/*
 * Draws the opening bracket of a comment range beside the text it marks, as a single Polyline
 * served by one shared provider instance. CreateUIElements yields the bracket. UpdateUIElement
 * reshapes and colours it from the comment's appearance settings and from the height of the line
 * holding the first inline after the marker. ArrangeUIElement places it at that inline's line top
 * and left edge, shifted by the view offset, and HasVisibleElements limits the work to markers
 * whose bounding rectangle meets the viewport.
 */
using System.Collections.Generic;
using System.Drawing;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.Annotations;
using Telerik.WinForms.RichTextEditor;
using Point = Telerik.WinControls.RichTextEditor.UI.Point;

namespace Telerik.WinForms.Documents.Model
{
    public class CommentStartUIProvider : CommentUIProviderBase
    {
        /// <summary>
        /// Created once when the type is initialised; all callers share this one instance through
        /// Instance, and it keeps no per-comment state.
        /// </summary>
        private static CommentStartUIProvider instance = new CommentStartUIProvider();

        public static CommentUIProviderBase Instance
        {
            get
            {
                return instance;
            }
        }

        public override IEnumerable<FrameworkElement> CreateUIElements(IUILayerContainer pagePresenter, AnnotationMarkerLayoutBox box, ObjectPool pool, RectangleF viewPort)
        {
            yield return GetBorderBracket(box);
        }

        public override void UpdateUIElement(IUILayerContainer pagePresenter, CommentsPaneLayout layout, FrameworkElement element, AnnotationMarkerLayoutBox annotationMarkerBox, SectionLayoutBox sectionBox, PointF viewOffset)
        {
            Polyline border = element as Polyline;

            // The marker is a range start whose End is cast to a CommentRangeEnd; that end owns
            // the Comment whose settings supply the stroke brush.
            CommentRangeEnd commentRangeEnd = ((AnnotationRangeStart)(object)annotationMarkerBox.AssociatedAnnotationMarker).End as CommentRangeEnd;
            CommentAppearanceSettings commentSettings = commentRangeEnd.Comment.InitializeCommentSettingsFromPresenter(pagePresenter.Owner);

            // The bracket is sized to the line of the inline that follows the marker, not to the
            // marker box itself.
            InlineLayoutBox box = (InlineLayoutBox)(object)DocumentStructureCollection.GetNextSiblingForDocumentElement(annotationMarkerBox);

            // The points form a bracket opening to the right, inset 2 px from the element's
            // origin; for a line height of 20 they are (4,0), (2,2), (2,18) and (4,20).
            Point start = new Point(2, 2);
            Point end = new Point(start.X, start.Y + box.LineInfo.Height - 4);

            border.Points.Clear();
            border.Points.Add(new Point(start.X + 2, start.Y - 2));
            border.Points.Add(start);

            border.Points.Add(end);
            border.Points.Add(new Point(end.X + 2, end.Y + 2));

            border.Stroke = commentSettings.BorderBrush;

            // The element is 4 px wide and exactly one line tall, matching the range of the points
            // above.
            element.Width = 4;
            element.Height = box.LineInfo.Height;
        }

        public override void ArrangeUIElement(IUILayerContainer pagePresenter, CommentsPaneLayout layout, FrameworkElement element, AnnotationMarkerLayoutBox box,
            SectionLayoutBox sectionBox, PointF viewOffset)
        {
            InlineLayoutBox nextBox = box;
            nextBox = (InlineLayoutBox)(object)DocumentStructureCollection.GetNextSiblingForDocumentElement(box);

            Rect bb = nextBox.ControlBoundingRectangle.ToRect();

            float y = DocumentPositionLocationHelper.GetLineY(nextBox);

            // The top is the line's Y rather than the inline's own top, so the bracket spans the
            // whole line. Subtracting the view offset converts document coordinates to the visible
            // canvas, and the extra 2 px moves the bracket just left of the first character.
            Canvas.SetTop(element, y - viewOffset.Y);
            Canvas.SetLeft(element, bb.Left - viewOffset.X - 2);
        }

        public override bool HasVisibleElements(CommentsPaneLayout layout, AnnotationMarkerLayoutBox annotationMarkerBox, SectionLayoutBox sectionBox, 
            RectangleF viewPort, PointF viewOffset)
        {
            // Visibility is judged from the marker box, not from the following inline used for
            // sizing and placement.
            return viewPort.IntersectsWith(annotationMarkerBox.BoundingRectangle);
        }
    }
}
