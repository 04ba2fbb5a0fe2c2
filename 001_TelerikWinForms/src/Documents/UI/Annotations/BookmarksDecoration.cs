/*
 * Marks bookmark ranges with gray brackets, drawn by the base decoration at each visible bookmark
 * start and end marker. This class chooses only when they show, which markers get one, and the
 * colour.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    /// <summary>Gray brackets at the start and end of every bookmark while the document shows bookmarks.</summary>
    internal class BookmarksDecoration : AnnotationBoxDecorationBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.BookmarksDecoration;
            }
        }

        /// <summary>
        /// Replaces the base rule, which needs formatting symbols shown, so bookmarks show on their
        /// own flag. The base draw method returns before this call when Document is null.
        /// </summary>
        protected override bool ShouldUpdateUI()
        {
            return this.Document.ShowBookmarks;
        }

        /// <summary>
        /// Markers of any other annotation type get no bracket from this layer.
        /// </summary>
        protected override bool AnnotationBoxFilter(AnnotationMarkerLayoutBox annotationMarkerBox)
        {
            return annotationMarkerBox.AssociatedAnnotationMarker is BookmarkRangeStart || annotationMarkerBox.AssociatedAnnotationMarker is BookmarkRangeEnd;
        }

        protected override Color GetBracketColor(AnnotationMarkerLayoutBox marker)
        {
            return Colors.Gray;
        }
    }
}
