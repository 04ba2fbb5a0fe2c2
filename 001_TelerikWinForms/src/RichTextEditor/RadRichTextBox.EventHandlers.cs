/*
 * Connects the editor's document, selection and style events to the control's own notifications.
 * It keeps the caret in step with focus and selection, and mirrors the document's current span and
 * paragraph formatting into the control's style objects. It also lays out the scroll bars beside
 * the content presenter, and drives printing through IPrintable. When printing, BeginPrint saves
 * the editor state, switches to paged layout and a hidden print presenter, PrintPage renders each
 * page, and EndPrint restores the saved state. The suppressPresenterChanging flag is shared
 * between the print callbacks and Document_LayoutModeChanged, so that the layout switch during
 * printing does not replace the print presenter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinControls.Layouts;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using System.Collections.Specialized;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Proofing;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinControls.Primitives;
using System.Drawing.Printing;
using SizeF = System.Drawing.SizeF;
using RectangleF = System.Drawing.RectangleF;
using PointF = System.Drawing.PointF;

namespace Telerik.WinForms.RichTextEditor
{
  public partial class RadRichTextBox : FrameworkElement, IDocumentEditorPresenterContainer, IDocumentEditor, ITextInputCommandsHandler, IPrintable
  {
    /// <summary>
    /// The caret is shown on focus only when nothing is selected; with a selection, the caret is
    /// left as it was.
    /// </summary>
    protected override void OnGotFocus(EventArgs e)
    {
      base.OnGotFocus(e);
      if (this.ActiveEditorPresenter == null || !this.Document.Selection.IsEmpty)
        return;
      this.ActiveEditorPresenter.ShowCaret();
    }

    /// <summary>
    /// Mirrors OnGotFocus: the caret is hidden only when the selection is empty.
    /// </summary>
    protected override void OnLostFocus(EventArgs e)
    {
      base.OnLostFocus(e);
      if (this.ActiveEditorPresenter == null || !this.Document.Selection.IsEmpty)
        return;
      this.ActiveEditorPresenter.HideCaret();
    }

    /// <summary>
    /// BeginPrint sets suppressPresenterChanging before it forces paged layout, so that layout
    /// change keeps the print presenter; the public notification is raised in both cases.
    /// </summary>
    private void Document_LayoutModeChanged(object sender, EventArgs e)
    {
      if (!this.suppressPresenterChanging)
      {
        this.InitActiveEditorPresenter(false);
        if (this.activeEditorPresenter != null)
          this.UpdateEditorLayout();
      }
      this.OnDocumentLayoutModeChanged();
    }

    private void Document_DocumentContentChanged(object sender, EventArgs e)
    {
      this.UpdateCaretVisibility();
      this.OnDocumentContentChanged();
    }

    private void Document_StreamFromUriResolving(object sender, StreamFromUriResolvingEventArgs e)
    {
      this.OnStreamFromUriResolving(e);
    }

    private void Document_DocumentArranged(object sender, EventArgs e)
    {
      this.UpdateCurrentStyles();
      this.OnDocumentArranged();
    }

    /// <summary>
    /// Caret, styles and repaint are updated before the public event, so SelectionChanged handlers
    /// already see the new CurrentSpanStyle and CurrentParagraphStyle.
    /// </summary>
    private void Selection_SelectionChanged(object sender, EventArgs e)
    {
      this.UpdateCaretVisibility();
      this.UpdateCurrentStyles();
      this.Invalidate();
      this.OnSelectionChanged(EventArgs.Empty);
    }

    /// <summary>
    /// A read-only editor returns without touching the caret. Otherwise the caret is shown only for
    /// an empty selection in a focused control and hidden in every other case, e.g. focused with
    /// two characters selected.
    /// </summary>
    private void UpdateCaretVisibility()
    {
      if (this.ActiveEditorPresenter == null || this.IsReadOnly)
        return;
      if (this.Document.Selection.IsEmpty && this.IsFocused)
        this.ActiveEditorPresenter.ShowCaret();
      else
        this.ActiveEditorPresenter.HideCaret();
    }

    private void CurrentSpanStyle_PropertyValueChanged(
      object sender,
      StylePropertyChangeEventArgs args)
    {
      this.OnCurrentSpanStyleChanged();
    }

    private void CurrentParagraphStyle_PropertyValueChanged(
      object sender,
      StylePropertyChangeEventArgs args)
    {
      this.OnCurrentParagraphStyleChanged();
    }

    private void Document_PresentationChanged(object sender, PresentationChangedEventArgs e)
    {
      this.OnDocumentPresentationChanged(e);
    }

    /// <summary>
    /// Public handlers run first; the analytics trace is recorded only when none of them set
    /// Handled.
    /// </summary>
    private void Document_HyperlinkClicked(object sender, HyperlinkClickedEventArgs eventArgs)
    {
      this.OnHyperlinkClicked(sender, eventArgs);
      if (eventArgs.Handled)
        return;
      RichTextBoxAnalyticsHelper.TraceHyperlinkNavigation(this);
    }

    private void Document_MergeFieldToStringConverting(
      object sender,
      MergeFieldToStringConvertingEventArgs e)
    {
      this.OnMergeFieldToStringConverting(sender, e);
    }

    private void Document_RequestCurrentUserInfo(
      object sender,
      RequestCurrentUserInfoEventArgs e)
    {
      // An earlier handler's answer is kept, and with no CurrentUser the request is left
      // unanswered.
      if (e.Handled || this.CurrentUser == null)
        return;
      e.CurrentUser = this.CurrentUser;
    }

    private void Document_CommandError(object sender, DocumentCommandErrorEventArgs e)
    {
      // The document-level exception is rewrapped so control subscribers get the control's own
      // event args type.
      CommandErrorEventArgs e1 = new CommandErrorEventArgs(e.Exception);
      this.OnCommandError(e1);
    }

    private void Document_ProtectionSettingsChanged(object sender, EventArgs e)
    {
      this.OnProtectionStateChanged();
    }

    private void Document_UserAuthenticationRequest(
      object sender,
      UserAuthenticationRequestEventArgs e)
    {
      // The result is OR-ed, so an already-true value stays true; otherwise the provider, if one
      // is set, decides through CanEdit, and without a provider the value stays false.
      e.IsAuthenticated = e.IsAuthenticated || (this.ProtectionAuthenticationProvider != null && this.ProtectionAuthenticationProvider.CanEdit(e.PermissionInfo));
    }

    /// <summary>
    /// Does nothing while the document suspends current-style updates. The combined editing style
    /// is rebuilt paragraph first, then span, so span values win where both set a property.
    /// currentSpanStyleChangesInternally blocks CurrentEditingStyle_PropertyValueChanged from
    /// copying the half-built style back, and the finally block clears it even if a copy throws.
    /// </summary>
    internal void UpdateCurrentStyles()
    {
      if (this.Document.IsCurrentSpanStyleUpdateSuspended)
        return;
      Span currentSpanStyle = this.Document.GetCurrentSpanStyle();
      Paragraph currentParagraphStyle = this.Document.GetCurrentParagraphStyle();
      if (this.currentEditingStyle != null)
      {
        this.currentSpanStyleChangesInternally = true;
        try
        {
          this.currentEditingStyle.Clear();
          this.currentEditingStyle.CopyPropertiesFrom(currentParagraphStyle.ExtractStyleFromProperties());
          this.currentEditingStyle.CopyPropertiesFrom(currentSpanStyle.ExtractStyleFromProperties());
        }
        finally
        {
          this.currentSpanStyleChangesInternally = false;
        }
      }
      // A change is detected in either of two ways: the local values differ before the copy, or
      // the temporary handler sees a PropertyValueChanged during CreateExactCopy. Each style then
      // raises its changed notification at most once, after the copy is complete.
      bool changes = false;
      bool styleNameChanged = false;
      StylePropertyChangeEventHandler eventHandler = (o, e) =>
      {
        changes = true;
      };
      // The handler is attached only for the duration of the copy and removed right after, so it
      // never outlives this call.
      this.CurrentParagraphStyle.PropertyValueChanged += eventHandler;
      this.suspendStyleChangeEvents = true;
      changes = !this.CurrentParagraphStyle.HasSameLocalValues(currentParagraphStyle);
      styleNameChanged = this.CurrentParagraphStyle.StyleName != currentParagraphStyle.StyleName;
      this.CurrentParagraphStyle.CreateExactCopy(currentParagraphStyle);
      this.suspendStyleChangeEvents = false;
      this.CurrentParagraphStyle.PropertyValueChanged -= eventHandler;
      if (changes || styleNameChanged)
        this.OnCurrentParagraphStyleChanged();
      // Reset so the paragraph result does not count as a span change.
      changes = false;
      this.CurrentSpanStyle.PropertyValueChanged += eventHandler;
      this.suspendStyleChangeEvents = true;
      changes = !this.CurrentSpanStyle.HasSameLocalValues(currentSpanStyle);
      styleNameChanged = this.CurrentSpanStyle.StyleName != currentSpanStyle.StyleName;
      this.CurrentSpanStyle.CreateExactCopy(currentSpanStyle);
      this.suspendStyleChangeEvents = false;
      this.CurrentSpanStyle.PropertyValueChanged -= eventHandler;
      if (!changes && !styleNameChanged)
        return;
      this.OnCurrentSpanStyleChanged();
    }

    /// <summary>
    /// Only an Add passes true; Remove, Replace, Move and Reset all pass false.
    /// </summary>
    private void ignoredWords_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
    {
      if (e.Action == NotifyCollectionChangedAction.Add)
        this.InvalidateProofingErrors(true);
      else
        this.InvalidateProofingErrors(false);
    }

    private void spellChecker_DataChanged(object sender, EventArgs e)
    {
      this.InvalidateProofingErrors(false);
    }

    /// <summary>
    /// The two scroll bars and the content presenter are measured by MeasureOverride itself, so the
    /// base pass skips them; other children are still measured by the base pass.
    /// </summary>
    protected override bool ShouldMeasureChild(RadElement child)
    {
      if (child != this.verticalScrollBar && child != this.horizontalScrollBar)
        return child != this.contentPresenter;
      return false;
    }

    /// <summary>
    /// Same exclusion as ShouldMeasureChild, because ArrangeOverride places these three elements
    /// itself.
    /// </summary>
    protected override bool ShouldArrangeChild(RadElement child)
    {
      if (child != this.verticalScrollBar && child != this.horizontalScrollBar)
        return child != this.contentPresenter;
      return false;
    }

    /// <summary>
    /// Space taken by visible scroll bars is subtracted from the content. For example, with 500x300
    /// available and both bars 17 pixels thick, the content gets 483x283. Collapsed bars are
    /// measured at zero size. The full available size is returned, so the control claims all
    /// offered space.
    /// </summary>
    protected override SizeF MeasureOverride(SizeF availableSize)
    {
      base.MeasureOverride(availableSize);
      SizeF horizontalScrollBarSize = SizeF.Empty;
      SizeF verticalScrollBarSize = SizeF.Empty;
      SizeF contentAvailableSize = availableSize;
      if (this.verticalScrollBar.Visibility != ElementVisibility.Collapsed)
        verticalScrollBarSize = new SizeF((float) SystemInformation.VerticalScrollBarWidth, availableSize.Height);
      if (this.horizontalScrollBar.Visibility != ElementVisibility.Collapsed)
        horizontalScrollBarSize = new SizeF(availableSize.Width, (float) SystemInformation.HorizontalScrollBarHeight);
      contentAvailableSize.Width -= verticalScrollBarSize.Width;
      contentAvailableSize.Height -= horizontalScrollBarSize.Height;
      this.verticalScrollBar.Measure(verticalScrollBarSize);
      this.horizontalScrollBar.Measure(horizontalScrollBarSize);
      this.contentPresenter.Measure(contentAvailableSize);
      return availableSize;
    }

    /// <summary>
    /// With 500x300 and 17-pixel bars, both visible, the vertical bar is placed at (483,0) sized
    /// 17x283 and the horizontal bar at (0,283) sized 483x17. This leaves the bottom-right square
    /// empty, and the content gets 483x283. A collapsed bar keeps RectangleF.Empty, so it takes no
    /// width or height from the content.
    /// </summary>
    protected override SizeF ArrangeOverride(SizeF finalSize)
    {
      base.ArrangeOverride(finalSize);
      RectangleF bounds = new RectangleF(PointF.Empty, finalSize);
      RectangleF rect = bounds;
      RectangleF horizontalScrollBarRect = RectangleF.Empty;
      RectangleF verticalScrollBarRect = RectangleF.Empty;
      RectangleF contentRect = rect;
      if (this.verticalScrollBar.Visibility != ElementVisibility.Collapsed)
        verticalScrollBarRect = new RectangleF(new PointF(bounds.Right - (float) SystemInformation.VerticalScrollBarWidth, bounds.Top), new SizeF((float) SystemInformation.VerticalScrollBarWidth, bounds.Height));
      if (this.horizontalScrollBar.Visibility != ElementVisibility.Collapsed)
      {
        horizontalScrollBarRect = new RectangleF(new PointF(bounds.Left, bounds.Bottom - (float) SystemInformation.HorizontalScrollBarHeight), new SizeF(bounds.Width, (float) SystemInformation.HorizontalScrollBarHeight));
        if (this.verticalScrollBar.Visibility != ElementVisibility.Collapsed)
        {
          horizontalScrollBarRect.Width -= (float) SystemInformation.VerticalScrollBarWidth;
          verticalScrollBarRect.Height -= (float) SystemInformation.HorizontalScrollBarHeight;
        }
      }
      contentRect.Width -= verticalScrollBarRect.Width;
      contentRect.Height -= horizontalScrollBarRect.Height;
      // In right-to-left mode, all three rectangles are mirrored within the bounds, which puts the
      // vertical bar on the left.
      if (this.RightToLeft)
      {
        horizontalScrollBarRect = Telerik.WinControls.Layouts.LayoutUtils.RTLTranslateNonRelative(horizontalScrollBarRect, bounds);
        verticalScrollBarRect = Telerik.WinControls.Layouts.LayoutUtils.RTLTranslateNonRelative(verticalScrollBarRect, bounds);
        contentRect = Telerik.WinControls.Layouts.LayoutUtils.RTLTranslateNonRelative(contentRect, bounds);
      }
      this.verticalScrollBar.Arrange(verticalScrollBarRect);
      this.horizontalScrollBar.Arrange(horizontalScrollBarRect);
      this.contentPresenter.Arrange(contentRect);
      return finalSize;
    }

    protected override void OnBubbleEvent(RadElement sender, RoutedEventArgs args)
    {
      base.OnBubbleEvent(sender, args);
      // Every bubbling event is marked canceled after the base handler has run.
      args.Canceled = true;
    }

    protected override void OnBoundsChanged(RadPropertyChangedEventArgs e)
    {
      base.OnBoundsChanged(e);
      // AutoSize controls and elements directly under the root element skip the extra re-measure.
      if (this.AutoSize || this.Parent is RootRadElement)
        return;
      this.InvalidateMeasure(true);
    }

    public virtual void Print()
    {
      this.Print(false);
    }

    /// <summary>
    /// The settings are stored so that BeginPrint uses them instead of creating defaults; the
    /// printer dialog is always shown on this path.
    /// </summary>
    internal void Print(PrintSettings printSettings)
    {
      printSettings.Document = this.Document;
      this.printSettings = printSettings;
      this.Print(true);
    }

    public virtual void Print(bool showPrinterSettings)
    {
      RadPrintDocument document = new RadPrintDocument();
      this.Print(showPrinterSettings, document);
    }

    public virtual void Print(bool showPrinterSettings, RadPrintDocument document)
    {
      // A null document does nothing, and cancelling the dialog prints nothing.
      if (document == null)
        return;
      document.AssociatedObject = this;
      if (showPrinterSettings)
      {
        PrintDialog printDialog = new PrintDialog();
        printDialog.Document = document;
        printDialog.AllowPrintToFile = true;
        printDialog.AllowCurrentPage = true;
        printDialog.AllowSelection = true;
        printDialog.AllowSomePages = true;
        printDialog.UseEXDialog = true;
        if (printDialog.ShowDialog() != DialogResult.OK)
          return;
        document.Print();
      }
      else
        document.Print();
    }

    public virtual void PrintPreview()
    {
      RadPrintDocument document = new RadPrintDocument();
      // Orientation comes from the first section only; an empty document keeps RadPrintDocument's
      // default.
      if (this.Document.Sections.Count > 0)
        document.Landscape = this.Document.Sections.First.PageOrientation == PageOrientation.Rotate90;
      this.PrintPreview(document);
    }

    public virtual void PrintPreview(RadPrintDocument document)
    {
      if (document == null)
        return;
      document.AssociatedObject = this;
      RadPrintPreviewDialog previewDialog = new RadPrintPreviewDialog(document);
      // When the control is in an element tree, the preview takes the theme of the hosting
      // control, which is cast to RadControl.
      if (this.ElementTree != null)
        previewDialog.ThemeName = ((RadControl) this.ElementTree.Control).ThemeName;
      previewDialog.ShowDialog();
    }

    /// <summary>
    /// Returns 0 without changing anything when there is no document. Otherwise the previous
    /// read-only flag, layout mode and presenters are saved for EndPrint. The suppress flag is
    /// raised before paged layout is forced, and the page count is read only after the switch to
    /// paged layout. The print presenter has zero opacity, and the editor is made editable while
    /// printing.
    /// </summary>
    int IPrintable.BeginPrint(RadPrintDocument sender, PrintEventArgs args)
    {
      if (this.Document == null)
        return 0;
      this.prevReadOnly = this.IsReadOnly;
      this.prevLayoutMode = this.Document.LayoutMode;
      this.prevPresenter = this.ActiveEditorPresenter;
      this.prevCustomPresentor = this.customEditorPresenter;
      if (this.printSettings == null)
        this.printSettings = new PrintSettings();
      this.printSettings.Document = this.Document;
      this.printPresenter = new DocumentPrintPresenter(this.printSettings);
      this.printPresenter.Opacity = 0.0;
      this.OnPrintStarted(EventArgs.Empty);
      this.suppressPresenterChanging = true;
      this.Document.LayoutMode = DocumentLayoutMode.Paged;
      this.ActiveEditorPresenter = this.printPresenter;
      this.IsReadOnly = false;
      return this.Document.GetStatisticsInfo().PagesCount;
    }

    bool IPrintable.EndPrint(RadPrintDocument sender, PrintEventArgs args)
    {
      // Layout mode is restored while suppressPresenterChanging is still set, so restoring it does
      // not rebuild the presenter; the flag is cleared afterwards.
      this.Document.LayoutMode = this.prevLayoutMode;
      this.ActiveEditorPresenter = this.prevPresenter;
      this.customEditorPresenter = this.prevCustomPresentor;
      this.IsReadOnly = this.prevReadOnly;
      this.suppressPresenterChanging = false;
      // The settings object is kept for the next print, but its document reference is dropped.
      this.printSettings.Document = null;
      this.printPresenter = null;
      PrintCompletedEventArgs args1 = new PrintCompletedEventArgs(null);
      this.OnPrintCompleted(args1);
      return true;
    }

    bool IPrintable.PrintPage(
      int pageNumber,
      RadPrintDocument sender,
      PrintPageEventArgs args)
    {
      // For landscape, the printable area's width and height are swapped; an 800x1100 area becomes
      // 1100x800.
      RectangleF printingBounds = new RectangleF(sender.DefaultPageSettings.PrintableArea.Location, sender.DefaultPageSettings.PrintableArea.Size);
      if (sender.DefaultPageSettings.Landscape)
      {
        printingBounds.Width = sender.DefaultPageSettings.PrintableArea.Height;
        printingBounds.Height = sender.DefaultPageSettings.PrintableArea.Width;
      }
      // pageNumber counts from 1, while the presenter expects a zero-based page index.
      this.printPresenter.PrintPage(args.Graphics, pageNumber - 1, printingBounds);
      // Returning true asks for another page while PrintedPage is below PageCount.
      return sender.PrintedPage < sender.PageCount;
    }

    Form IPrintable.GetSettingsDialog(RadPrintDocument document)
    {
      PrintSettingsDialog printSettingsDialog = new PrintSettingsDialog(document);
      // The first page of the settings dialog's page view is removed.
      printSettingsDialog.PageView.Pages.RemoveAt(0);
      return printSettingsDialog;
    }

    /// <summary>
    /// Edits made through the combined editing style are pushed into both current styles. Edits
    /// made by UpdateCurrentStyles's own rebuild are ignored, which prevents a feedback loop.
    /// </summary>
    private void CurrentEditingStyle_PropertyValueChanged(object sender, StylePropertyChangeEventArgs e)
    {
      if (this.currentSpanStyleChangesInternally)
        return;
      this.currentSpanStyle.CopyPropertiesFromStyle(this.currentEditingStyle);
      this.currentParagraphStyle.CopyPropertiesFromStyle(this.currentEditingStyle);
    }

    private void FocusEditor()
    {
      this.Focus();
    }

    /// <summary>
    /// Returns true for a non-empty paragraph; an empty paragraph counts only when it is in a list.
    /// </summary>
    private static bool IsParagraphNotEmptyOrInList(Paragraph paragraph)
    {
      if (paragraph.IsEmpty)
        return paragraph.IsInList;
      return true;
    }

    private void InsertSymbolWithFont(char symbol, Telerik.WinControls.RichTextEditor.UI.FontFamily font)
    {
      // The new span starts from the current span style. If that style refers to a named Style,
      // its values are copied locally and the reference is cleared, so the span carries them
      // directly before the font override.
      Span span = new Span(this.CurrentSpanStyle);
      if (this.CurrentSpanStyle.Style != null)
      {
        span.CopyPropertiesFromStyle(this.CurrentSpanStyle.Style);
        span.Style = null;
      }
      span.FontFamily = font;
      span.Text = symbol.ToString();
      this.InsertInline(span);
    }

    private static string GetBookmarkName(BookmarkRangeStart bookmark)
    {
      return bookmark.Name;
    }

    /// <summary>
    /// ByName sorts by bookmark name. Any other sorting type sorts by the hierarchical index of
    /// each bookmark's first layout box. Both key selectors are created on first use and then
    /// reused.
    /// </summary>
    private IEnumerable<BookmarkRangeStart> GetSortedBookmarks(BookmarksSortingType sortingType)
    {
      List<BookmarkRangeStart> bookmarks = this.document.GetAllBookmarks().ToList();
      if (sortingType == BookmarksSortingType.ByName)
      {
        if (bookmarkSortNameKeySelector == null)
          bookmarkSortNameKeySelector = new Func<BookmarkRangeStart, string>(GetBookmarkSortName);
        return bookmarks.OrderBy(bookmarkSortNameKeySelector);
      }
      if (bookmarkHierarchicalIndexKeySelector == null)
        bookmarkHierarchicalIndexKeySelector = new Func<BookmarkRangeStart, HierarchicalIndex>(GetBookmarkHierarchicalIndex);
      return bookmarks.OrderBy(bookmarkHierarchicalIndexKeySelector);
    }

    private void InsertBookmarkCore(string bookmarkName)
    {
      this.documentEditor.InsertBookmark(bookmarkName);
    }

    /// <summary>
    /// An unknown name does nothing. If the start marker is directly followed by its end marker,
    /// the caret is moved past the end marker instead of selecting an empty range. Otherwise the
    /// whole bookmarked range is selected.
    /// </summary>
    private void GoToBookmarkCore(string bookmarkName)
    {
      BookmarkRangeStart bookmark = this.document.GetBookmarkByName(bookmarkName);
      if (bookmark == null)
        return;
      this.Document.GoToBookmark(bookmark);
      if (bookmark.NextSibling == bookmark.End)
      {
        DocumentPosition position = new DocumentPosition(this.Document.CaretPosition);
        position.MoveToStartOfDocumentElement(bookmark.End);
        position.MoveToNext();
        this.Document.CaretPosition.MoveToPosition(position);
        return;
      }
      this.Document.Selection.SelectAnnotationRange(bookmark);
    }

    private static string GetBookmarkSortName(BookmarkRangeStart bookmark)
    {
      return bookmark.Name;
    }

    private static HierarchicalIndex GetBookmarkHierarchicalIndex(BookmarkRangeStart bookmark)
    {
      return HierarchicalIndex.GetHierarchicalIndexByBox(bookmark.FirstLayoutBox, 0);
    }

    /// <summary>
    /// A null or empty text deletes through the editor, anything else is inserted, and the editor's
    /// result is returned either way.
    /// </summary>
    private bool InsertOrDeleteText(string text)
    {
      if (string.IsNullOrEmpty(text))
        return ((IDocumentEditor) this).Delete(false);
      return ((IDocumentEditor) this).Insert(text);
    }
  }
}
