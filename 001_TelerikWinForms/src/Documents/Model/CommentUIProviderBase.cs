using System.Collections.Generic;
using System.Drawing;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.Annotations;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// What the comments layer asks of the comment start and end markers: the UI elements a
    /// marker box shows (balloons, connecting lines), keeping them up to date and arranged in the
    /// comments pane, and whether any of them is in view. Each element remembers the marker box it
    /// belongs to.
    /// </summary>
    public abstract class CommentUIProviderBase
    {
        public abstract IEnumerable<FrameworkElement> CreateUIElements(IUILayerContainer pagePresenter, AnnotationMarkerLayoutBox markerBox, ObjectPool pool, RectangleF viewPort);

        public abstract void UpdateUIElement(IUILayerContainer pagePresenter, CommentsPaneLayout layout, FrameworkElement element, AnnotationMarkerLayoutBox annotationMarkerBox, SectionLayoutBox sectionBox, PointF viewOffset);

        public abstract void ArrangeUIElement(IUILayerContainer pagePresenter, CommentsPaneLayout layout, FrameworkElement element, AnnotationMarkerLayoutBox annotationMarkerBox, SectionLayoutBox sectionBox, PointF viewOffset);

        public abstract bool HasVisibleElements(CommentsPaneLayout layout, AnnotationMarkerLayoutBox annotationMarkerBox, SectionLayoutBox sectionBox, RectangleF viewPort, PointF viewOffset);

        /// <summary>
        /// The bracket marking where a comment starts or ends in the text: an empty polyline
        /// that UpdateUIElement shapes and colours for the line it is on.
        /// </summary>
        protected static FrameworkElement GetBorderBracket(AnnotationMarkerLayoutBox markerBox)
        {
            Polyline bracket = new Polyline();
            bracket.StrokeThickness = 1;
            bracket.IsHitTestVisible = false;
            return bracket;
        }

        /// <summary>Called before an element leaves the UI (it may go back to the pool).</summary>
        public virtual void ElementRemovingFromUI(FrameworkElement element)
        {
        }

        public virtual void AssociateUIElementWithBox(FrameworkElement element, AnnotationMarkerLayoutBox markerBox)
        {
            element.SetAssociatedLayoutBox(markerBox);
        }

        public virtual void UnassociateUIElementWithBox(FrameworkElement element)
        {
            element.SetAssociatedLayoutBox(null);
        }
    }
}
