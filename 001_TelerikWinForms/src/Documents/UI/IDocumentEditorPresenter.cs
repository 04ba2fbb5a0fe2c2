/*
 * Declares what the editor needs from a presenter of its document. This covers scroll state and
 * scrolling, mapping between view points and document positions, the drop marker, caret
 * visibility, layout invalidation, and notifications such as a document change or a note to scroll
 * to. A presenter reaches the document and editor settings through Owner.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// A view of the document (pages, web layout, print preview): it maps view points to document positions, shows
    /// the caret and scrolls.
    /// </summary>
    public interface IDocumentEditorPresenter
    {
        /// <summary>
        /// Settable, so the container that hosts the presenter can attach itself to it.
        /// </summary>
        IDocumentEditorPresenterContainer Owner { get; set; }

        bool IsFocused { get; }

        double HorizontalOffset { get; }

        double VerticalOffset { get; }

        double ScrollableHeight { get; }

        double ScrollableWidth { get; }

        double ViewportHeight { get; }

        double ViewportWidth { get; }

        Point GetViewPointFromDocumentPosition(DocumentPosition position);

        /// <summary>
        /// Returns a DocumentPosition, while GetDocumentPointFromViewPoint returns only a point in
        /// document coordinates.
        /// </summary>
        DocumentPosition GetDocumentPositionFromViewPoint(Point viewPoint);

        Point GetDocumentPointFromViewPoint(Point viewPoint);

        void ShowDropMarker(DocumentPosition position);

        void MoveDropMarker(DocumentPosition position);

        void HideDropMarker();

        Rect GetCurrentSectionBoundsInView();

        void ShowCaret();

        void HideCaret();

        void UpdateProofingTextDecoration();

        void InvalidatePresenterMeasure();

        void InvalidatePresenterArrange();

        void DoOnDocumentChanging();

        void ScrollToNote(Note note);

        void RecreateUI();

        void HandlePageDown();

        void HandlePageUp();

        void ScrollToHorizontalOffset(double offset);

        void ScrollToVerticalOffset(double offset);

        void UpdateLayout();

        /// <summary>
        /// Takes a document position rather than an offset, unlike ScrollToHorizontalOffset and
        /// ScrollToVerticalOffset.
        /// </summary>
        void UpdateScrollOffsetFromDocumentPosition(DocumentPosition position);
    }
}
