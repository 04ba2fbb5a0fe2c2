/*
 * Declares the editor side that presenters call back into. It exposes the document, the display
 * and proofing settings a presenter draws with, and the active IDocumentEditor that edits go
 * through. It also exposes the current editing context and style, and requests for layout updates,
 * scrolling and selection markers. ProtectionStateChanged lets listeners react to protection
 * changes.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Proofing;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// The editor that hosts the document presenters: its document, the active editor (main body, header/footer,
    /// note or comment), selection of notes and comments, spell checking and editing state.
    /// </summary>
    public interface IDocumentEditorPresenterContainer
    {
        RadDocument Document { get; set; }

        /// <summary>The part of the document the editor shows, in document units; empty for the whole document.</summary>
        RectangleF ViewBox { get; set; }

        /// <summary>
        /// The editor currently in use; SetActiveDocumentEditor replaces it together with its
        /// DocumentEditorType.
        /// </summary>
        IDocumentEditor DocumentEditor { get; }

        HeaderFooterUIContext HeaderFooterUIContext { get; }

        bool IsInHeaderFooterEditMode { get; set; }

        bool IsReadOnly { get; set; }

        Note SelectedNote { get; set; }

        Comment SelectedComment { get; set; }

        bool ShowComments { get; set; }

        bool ShowFormattingSymbols { get; set; }

        bool IsSelectionEnabled { get; set; }

        Thickness CommentTemplateContentMargin { get; set; }

        /// <summary>
        /// A System.Drawing brush, unlike the Color-typed CaretColor.
        /// </summary>
        System.Drawing.Brush EnforcedPermissionRangeBrush { get; set; }

        double CommentPaneMinWidth { get; set; }

        ISpellChecker SpellChecker { get; set; }

        bool IsSpellCheckingEnabled { get; set; }

        IIgnoredWordDictionary IgnoredWords { get; set; }

        ImageSelectionAdornerSettings ImageSelectionAdornerSettings { get; }

        /// <summary>
        /// Read-only here; the container keeps it current along with CurrentEditingStyle.
        /// </summary>
        EditingContext CurrentEditingContext { get; }

        StyleDefinition CurrentEditingStyle { get; }

        Color CaretColor { get; set; }

        /// <summary>
        /// Settable, so the set of layers each presenter builds can be replaced.
        /// </summary>
        UILayersBuilder UILayersBuilder { get; set; }

        bool ShouldShowSelectionMarkers { get; }

        event EventHandler ProtectionStateChanged;

        void SetActiveDocumentEditor(IDocumentEditor documentEditor, DocumentEditorType documentEditorType);

        /// <summary>
        /// Synchronous unless async is passed as true.
        /// </summary>
        void UpdateEditorLayout(bool async = false);

        void InvalidateEditorArrange();

        void InvalidateEditorMeasure();

        void UpdateCurrentVisiblePage(int newValue);

        void ScrollToNote(Note note);

        /// <summary>
        /// The registry of UI providers that layers use to get elements for layout boxes.
        /// </summary>
        UIProviderRegistry GetUIProviderRegistry();

        void CallOnNoteReferenceClicked(MouseButtonEventArgs args);

        void ShowSelectionMarkers();

        void HideSelectionMarkers();

        void TrackCurrentEditingStyles();

        void UpdateCurrentEditingStyle();
    }
}
