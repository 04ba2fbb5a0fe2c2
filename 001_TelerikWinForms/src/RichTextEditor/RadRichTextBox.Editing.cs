using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Styles.Spans;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Proofing;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.TextSearch;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.Layers;
using FrameworkElement = Telerik.WinControls.RichTextEditor.UI.FrameworkElement;
using Padding = Telerik.WinForms.Documents.Layout.Padding;
using KeyEventArgs = System.Windows.Forms.KeyEventArgs;

namespace Telerik.WinForms.RichTextEditor
{
    /// <summary>
    /// Rich text editor control.
    /// </summary>
    public partial class RadRichTextBox : FrameworkElement, IDocumentEditorPresenterContainer, IDocumentEditor, ITextInputCommandsHandler, IPrintable
    {
        /// <summary>
        /// Pushes the editor-level settings onto the current document; does nothing while no
        /// document is attached.
        /// </summary>
        private void SynchDocumentMiscProperties()
        {
            if (this.Document != null)
            {
                this.Document.FlowModePadding = this.Padding.ToPadding();
                this.Document.HyperlinkToolTipFormatString = this.HyperlinkToolTipFormatString;
                this.Document.HyperlinkNavigationMode = this.HyperlinkNavigationMode;
                // A null LayoutMode means the editor does not override it, so the document keeps
                // its own layout mode.
                if (this.LayoutMode != null)
                    this.Document.LayoutMode = this.LayoutMode.Value;

                this.Document.ShowFormattingSymbols = this.ShowFormattingSymbols;
                this.Document.IsTrackChangesEnabled = this.IsTrackChangesEnabled;
                this.Document.FieldsDisplayMode = this.FieldsDisplayMode;
                this.Document.ShowMergeFieldsHighlight = this.ShowMergeFieldsHighlight;
                this.Document.LineBreakingRuleLanguage = this.LineBreakingRuleLanguage;
            }
        }

        #region Properties

        /// <inheritdoc/>
        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            // A font change becomes the default span style: size, family, bold or regular weight,
            // and the font style flags cast to the editor FontStyle.
            if (e.Property == Telerik.WinControls.VisualElement.FontProperty)
            {
                this.defaultStyleValues.SetPropertyValue(Span.FontSizeProperty, this.Font.Size);
                this.defaultStyleValues.SetPropertyValue(Span.FontFamilyProperty, new FontFamily(this.Font.FontFamily.Name));
                this.defaultStyleValues.SetPropertyValue(Span.FontWeightProperty, (this.Font.Style & System.Drawing.FontStyle.Bold) == 0 ? FontWeights.Regular : FontWeights.Bold);
                this.defaultStyleValues.SetPropertyValue(Span.FontStyleProperty, (Telerik.WinControls.RichTextEditor.UI.FontStyle)this.Font.Style);
            }
            else if (e.Property == Telerik.WinControls.RadElement.PaddingProperty)
            {
                // The document's flow-mode padding comes from the control's padding, so the
                // document is synced again before layout is invalidated.
                this.SynchDocumentMiscProperties();
                this.InvalidateEditorLayout();
            }
            else if (e.Property == Telerik.WinControls.RadElement.AlignmentProperty)
                this.InvalidateEditorLayout();

            // The color properties are checked separately from the chain above; each color change
            // rebuilds the matching solid brush.
            if (e.Property == BorderColorProperty)
                this.BorderBrush = new System.Drawing.SolidBrush(this.BorderColor);
            else if (e.Property == SelectionFillColorProperty)
                this.SelectionFill = new System.Drawing.SolidBrush(this.SelectionFillColor);
            else if (e.Property == SelectionStrokeColorProperty)
                this.SelectionStroke = new System.Drawing.SolidBrush(this.SelectionStrokeColor);
        }

        /// <summary>
        /// With deferredOnly set, only the spell checker and the dialogs and tool bars that already
        /// exist on the source editor are copied; the plain settings are skipped.
        /// </summary>
        internal void CopyEditorPropertyValuesFrom(RadRichTextBox fromEditor, bool deferredOnly)
        {
            if (!deferredOnly)
            {
                this.IsContextMenuEnabled = fromEditor.IsContextMenuEnabled;
                this.IsSelectionMiniToolBarEnabled = fromEditor.IsSelectionMiniToolBarEnabled;
                this.IsImageMiniToolBarEnabled = fromEditor.IsImageMiniToolBarEnabled;
                this.IsSelectionEnabled = fromEditor.IsSelectionEnabled;
                this.ShowFormattingSymbols = fromEditor.ShowFormattingSymbols;
                this.LineBreakingRuleLanguage = fromEditor.LineBreakingRuleLanguage;
                this.IsTrackChangesEnabled = fromEditor.IsTrackChangesEnabled;
                this.EnforcedPermissionRangeBrush = fromEditor.EnforcedPermissionRangeBrush;
                this.FieldsDisplayMode = fromEditor.FieldsDisplayMode;
                this.IsReadOnly = fromEditor.IsReadOnly;
                this.SelectionFill = fromEditor.SelectionFill;
                this.SelectionStroke = fromEditor.SelectionStroke;
                this.CaretColor = fromEditor.CaretColor;
                this.AcceptsTab = fromEditor.AcceptsTab;
                this.AcceptsReturn = fromEditor.AcceptsReturn;
                this.HyperlinkNavigationMode = fromEditor.HyperlinkNavigationMode;
                this.HyperlinkToolTipFormatString = fromEditor.HyperlinkToolTipFormatString;
                this.ShowMergeFieldsHighlight = fromEditor.ShowMergeFieldsHighlight;
                this.IsSpellCheckingEnabled = fromEditor.IsSpellCheckingEnabled;
            }

            // The spell checker and ignored words are copied only when the source has spell
            // checking on, whatever deferredOnly is.
            if (fromEditor.IsSpellCheckingEnabled)
            {
                this.SpellChecker = fromEditor.SpellChecker;
                this.IgnoredWords = fromEditor.IgnoredWords;
            }

            // Each dialog is copied only when the source has already created it, so dialogs the
            // source never created are not created here and the target keeps its own.
            if (fromEditor.addNewBibliographicSourceDialog != null)
                this.AddNewBibliographicSourceDialog = fromEditor.AddNewBibliographicSourceDialog;

            if (fromEditor.changeEditingPermissionsDialog != null)
                this.ChangeEditingPermissionsDialog = fromEditor.ChangeEditingPermissionsDialog;

            if (fromEditor.editCustomDictionaryDialog != null)
                this.EditCustomDictionaryDialog = fromEditor.editCustomDictionaryDialog;

            if (fromEditor.findReplaceDialog != null)
                this.FindReplaceDialog = fromEditor.findReplaceDialog;

            if (fromEditor.floatingBlockPropertiesDialog != null)
                this.FloatingBlockPropertiesDialog = fromEditor.floatingBlockPropertiesDialog;

            if (fromEditor.fontPropertiesDialog != null)
                this.FontPropertiesDialog = fromEditor.fontPropertiesDialog;

            if (fromEditor.imageEditorDialog != null)
                this.ImageEditorDialog = fromEditor.imageEditorDialog;

            if (fromEditor.insertCaptionDialog != null)
                this.InsertCaptionDialog = fromEditor.insertCaptionDialog;

            if (fromEditor.insertCrossReferenceWindow != null)
                this.InsertCrossReferenceWindow = fromEditor.insertCrossReferenceWindow;

            if (fromEditor.insertDateTimeDialog != null)
                this.InsertDateTimeDialog = fromEditor.InsertDateTimeDialog;

            if (fromEditor.insertHyperlinkDialog != null)
                this.InsertHyperlinkDialog = fromEditor.insertHyperlinkDialog;

            if (fromEditor.insertSymbolWindow != null)
                this.InsertSymbolWindow = fromEditor.insertSymbolWindow;

            if (fromEditor.insertTableDialog != null)
                this.InsertTableDialog = fromEditor.insertTableDialog;

            if (fromEditor.manageBibliographicSourcesDialog != null)
                this.ManageBibliographicSourcesDialog = fromEditor.ManageBibliographicSourcesDialog;

            if (fromEditor.manageBookmarksDialog != null)
                this.ManageBookmarksDialog = fromEditor.manageBookmarksDialog;

            if (fromEditor.manageStylesDialog != null)
                this.ManageStylesDialog = fromEditor.ManageStylesDialog;

            if (fromEditor.notesDialog != null)
                this.NotesDialog = fromEditor.NotesDialog;

            if (fromEditor.paragraphPropertiesDialog != null)
                this.ParagraphPropertiesDialog = fromEditor.paragraphPropertiesDialog;

            if (fromEditor.protectDocumentDialog != null)
                this.ProtectDocumentDialog = fromEditor.ProtectDocumentDialog;

            if (fromEditor.setNumberingValueDialog != null)
                this.SetNumberingValueDialog = fromEditor.SetNumberingValueDialog;

            if (fromEditor.spellCheckingDialog != null)
                this.SpellCheckingDialog = fromEditor.spellCheckingDialog;

            if (fromEditor.styleFormattingPropertiesDialog != null)
                this.StyleFormattingPropertiesDialog = fromEditor.StyleFormattingPropertiesDialog;

            if (fromEditor.tableBordersDialog != null)
                this.TableBordersDialog = fromEditor.tableBordersDialog;

            if (fromEditor.tablePropertiesDialog != null)
                this.TablePropertiesDialog = fromEditor.tablePropertiesDialog;

            if (fromEditor.tabStopsPropertiesDialog != null)
                this.TabStopsPropertiesDialog = fromEditor.TabStopsPropertiesDialog;

            if (fromEditor.unprotectDocumentDialog != null)
                this.UnprotectDocumentDialog = fromEditor.UnprotectDocumentDialog;

            if (fromEditor.selectionMiniToolBar != null)
                this.SelectionMiniToolBar = fromEditor.selectionMiniToolBar;

            if (fromEditor.imageMiniToolBar != null)
                this.ImageMiniToolBar = fromEditor.imageMiniToolBar;

            if (fromEditor.contextMenu != null)
                this.ContextMenu = fromEditor.contextMenu;

            if (fromEditor.uiLayersBuilder != null)
                this.UILayersBuilder = fromEditor.UILayersBuilder;
        }

        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public void SuspendUpdateLayout()
        {
            this.suspendUpdateLayoutCounter++;
        }

        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public void ResumeUpdateLayout(bool updateLayout = true)
        {
            // Resume calls must match Suspend calls; a surplus Resume throws, and the layout is
            // updated only when the outermost Resume is called with updateLayout set.
            this.suspendUpdateLayoutCounter--;
            if (this.suspendUpdateLayoutCounter < 0)
                throw new System.InvalidOperationException("ResumeUpdateLayout called more times than SuspendUpdateLayout.");

            if (updateLayout && this.suspendUpdateLayoutCounter == 0)
                this.UpdateEditorLayout();
        }
        public void ScrollToNote(Note note)
        {
            if (this.ActiveEditorPresenter != null)
            {
                this.ActiveEditorPresenter.ScrollToNote(note);
            }
        }

        /// <summary>
        /// Updates the editor layout after deferring painting.
        /// </summary>
        public void UpdateEditorLayout()
        {
            this.UpdateEditorLayout(false);
        }
        /// <summary>
        /// Updates the editor layout after deferring painting.
        /// </summary>
        /// <param name="async">if <c>true</c>, the update is performed asynchronously</param>
        public void UpdateEditorLayout(bool async)
        {
            this.UpdateEditorLayout(false, true, async);
        }
        /// <summary>
        /// Invalidates the measure and arrange passes for the editor presenter layout.
        /// </summary>
        public void InvalidateEditorLayout()
        {
            // Before a presenter is attached there is nothing to invalidate.
            if (this.activeEditorPresenter == null)
            {
                return;
            }

            this.activeEditorPresenter.InvalidatePresenterMeasure();
            this.activeEditorPresenter.InvalidatePresenterArrange();
        }

        /// <summary>
        /// Clears the cached spell-check results of the document spans and updates the proofing decorations.
        /// </summary>
        /// <param name="invalidateIncorrectWordsOnly">if set to <c>true</c> only the spans with incorrect words will be updated.</param>
        public void InvalidateProofingErrors(bool invalidateIncorrectWordsOnly)
        {
            // Every layout box of every span is visited; with invalidateIncorrectWordsOnly set,
            // only results that were false (misspelled) are cleared, and the rest keep their
            // cached value.
            foreach (Span span in Document.EnumerateChildrenOfType<Span>())
            {
                foreach (LayoutBox layotBox in span.GetAssociatedLayoutBoxes())
                {
                    SpanLayoutBox spanLayoutBox = layotBox as SpanLayoutBox;

                    if (spanLayoutBox != null && (spanLayoutBox.SpellCheckResult == false || !invalidateIncorrectWordsOnly))
                    {
                        spanLayoutBox.SpellCheckResult = null;
                    }
                }
            }

            if (this.ActiveEditorPresenter != null)
            {
                this.ActiveEditorPresenter.UpdateProofingTextDecoration();
            }
        }

        /// <summary>
        /// Selects the next word with spelling error, scrolls the text so that that word is located at the caret position and opens the context menu for modifying that word.
        /// </summary>
        public void OpenContextMenuOnNextSpellingError()
        {
            // Any menu that is already open is hidden before the next error is searched.
            this.ContextMenu.Hide();
            bool allowSearchInCurrentPosition = false;

            // If the previous search found an error and the caret cannot move to the next word
            // start, the caret is at the end of the document, so the search wraps to the first
            // position and the current position may itself hold the next error.
            if (this.selectReplaceService != null && this.selectReplaceService.IsLastFoundSuccessful && !this.document.CaretPosition.MoveToNextWordStart())
            {
                allowSearchInCurrentPosition = true;
                this.document.CaretPosition.MoveToFirstPositionInDocument();
            }

            DocumentProofingManager documentProofingManager = new DocumentProofingManager(this.Document, this.SpellChecker, this.IgnoredWords);
            DocumentPosition endPosition = new DocumentPosition(this.Document);

            endPosition.MoveToLastPositionInDocument();

            TextRange targetRange = documentProofingManager.GetNextError(this.document.CaretPosition);

            // With no error ahead and no wrap done yet, the search starts over from a fresh
            // position at the document start; the flag keeps this second pass from running twice.
            if (targetRange == null && !allowSearchInCurrentPosition)
            {
                if (this.selectReplaceService != null)
                {
                    // Clearing the success flag before the restart means that, if the restart also
                    // finds nothing, the finished message below is shown.
                    this.selectReplaceService.IsLastFoundSuccessful = false;
                }
                targetRange = documentProofingManager.GetNextError(new DocumentPosition(document));
            }

            if (targetRange != null)
            {
                // The handler is declared first and assigned afterwards so the delegate can refer
                // to itself and unsubscribe, which makes it run only once per menu opening.
                EventHandler closedHandler = null;
                closedHandler = new EventHandler(delegate(object sender, EventArgs e)
                    {
                        this.ContextMenu.Closed -= closedHandler;
                        // After the menu closes, the caret is moved back to the start of the word
                        // that was checked, stepping over non-text inline boxes, and one character
                        // is selected so the next call continues from that word.
                        if (this.selectReplaceService != null && this.selectReplaceService.IsLastFoundSuccessful)
                        {
                            if (this.document.CaretPosition.MoveToPreviousWordStart())
                            {
                                while (this.document.CaretPosition.GetCurrentInlineBox() is SpanLayoutBox == false && this.document.CaretPosition.MoveToPreviousWordStart())
                                {
                                }

                                // If the extending move fails, for example at a boundary, the
                                // caret steps back one more word and the selection is tried again.
                                if (this.document.CaretPosition.MoveToCharacterForwardExtending() == false && Document.CaretPosition.MoveToPreviousWordStart())
                                {
                                    while (this.document.CaretPosition.GetCurrentInlineBox() is SpanLayoutBox == false && this.document.CaretPosition.MoveToPreviousWordStart())
                                    {
                                    }

                                    this.document.CaretPosition.MoveToCharacterForwardExtending();
                                }
                            }
                        }
                    });
                this.ContextMenu.Closed += closedHandler;

                // The service is created lazily on the first error found; on later calls it only
                // subscribes again to document events.
                if (this.selectReplaceService == null)
                {
                    this.selectReplaceService = new DocumentSelectReplaceStateService(this.Document, null);
                }
                else
                {
                    this.selectReplaceService.SubscribeForDocumentEvents();
                }

                this.selectReplaceService.SelectFoundRange(targetRange);

                ShowContextMenuAtDocumentPosition(this.Document.CaretPosition);

                // The success flag is set after the menu is shown, so the check below does not
                // report that spell checking has finished.
                this.selectReplaceService.IsLastFoundSuccessful = true;
            }

            // Reaching here with no service or no success means no error was found anywhere; the
            // service is dropped so the next call starts from a clean state.
            if (this.selectReplaceService == null || !this.selectReplaceService.IsLastFoundSuccessful)
            {
                MessageBox.Show(LocalizationManager.GetString("Documents_RadRichTextBox_FinishedSpellChecking"));
                this.selectReplaceService = null;
            }
        }

        /// <summary>
        /// Shows the context menu on position
        /// </summary>
        /// <param name="position">document position</param>
        public void ShowContextMenuAtDocumentPosition(DocumentPosition position)
        {
            Point viewPoint = this.ActiveEditorPresenter.GetViewPointFromDocumentPosition(position);
            this.ShowContextMenuAtDocumentPosition(viewPoint, position);
        }

        /// <summary>
        /// Shows the context menu at the specified document position.
        /// </summary>
        /// <param name="proposedLocation">The location where the context menu should be shown in RadRichTextBox coordinate system.</param>
        /// <param name="position">The position in the document where the context menu has been invoked.</param>
        public void ShowContextMenuAtDocumentPosition(Point proposedLocation, DocumentPosition position)
        {
            WordInfo wordInfoToCorrect = null;
            Point newLocation = proposedLocation;

            // Suggestions are looked up only when spell checking is on and the position is on a
            // text span; in every other case the menu opens at the proposed location with no word
            // to correct.
            if (this.IsSpellCheckingEnabled && position.GetCurrentInlineBox() is SpanLayoutBox)
            {
                DocumentProofingManager documentProofingManager =
                    new DocumentProofingManager(this.Document, this.SpellChecker, this.IgnoredWords);
                WordInfo wordInfo = documentProofingManager.GetNextErrorWord(position, position);

                if (wordInfo != null)
                {
                    wordInfoToCorrect = wordInfo;

                    DocumentPosition wordEndPosition = wordInfo.WordPosition.EndPosition;
                    Point viewPoint = this.ActiveEditorPresenter.GetViewPointFromDocumentPosition(wordEndPosition);
                    // When there is a word to correct, the menu is moved below the end of the
                    // misspelled word: its height is multiplied by the scale factor to turn it
                    // into view coordinates.
                    newLocation.X = viewPoint.X;
                    newLocation.Y = viewPoint.Y + wordEndPosition.GetCurrentInlineBox()
                                                               .ControlBoundingRectangle.Height * this.ScaleFactor.Height;
                }
            }

            this.ContextMenu.Show(newLocation, this, wordInfoToCorrect);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Creates a new <see cref="UILayersBuilder"/> instance. Override and modify this method to customize the initial layout of commands in layers defined by your own implementation of the <see cref="UILayersBuilder"/>.
        /// </summary>
        protected virtual UILayersBuilder GetLayersBuilder()
        {
            return new UILayersBuilder();
        }

        /// <summary>
        /// Toggles the header footer editing mode.
        /// </summary>
        public void ToggleHeaderFooterEditingMode()
        {
            this.IsInHeaderFooterEditMode = !this.IsInHeaderFooterEditMode;
        }

        /// <summary>
        /// Toggles undisplayed formatting symbols in the document.
        /// </summary>
        public void ToggleFormattingSymbols()
        {
            this.ShowFormattingSymbols = !this.ShowFormattingSymbols;
        }

        /// <summary>
        /// Toggles showing comments in the document.
        /// </summary>
        public void ToggleComments()
        {
            this.ShowComments = !this.ShowComments;
        }

        /// <summary>
        /// Toggles showing bookmarks in the document.
        /// </summary>
        public void ToggleBookmarks()
        {
            // Bookmarks are a document setting, so the layout is refreshed by hand after the
            // toggle.
            this.Document.ShowBookmarks = !this.Document.ShowBookmarks;
            this.UpdateEditorLayoutCommandCallback();
        }

        /// <summary>
        /// Performs the undo operation.
        /// </summary>
        public void Undo()
        {
            this.documentEditor.Undo();
        }

        /// <summary>
        /// Performs the redo operation.
        /// </summary>
        public void Redo()
        {
            this.documentEditor.Redo();
        }
        
        /// <inheritdoc />
        public void BeginUndoGroup()
        {
            this.documentEditor.BeginUndoGroup();
        }
        
        /// <inheritdoc />
        public void CancelUndoGroup()
        {
            this.documentEditor.CancelUndoGroup();
        }
        
        /// <inheritdoc />
        public void EndUndoGroup()
        {
            this.documentEditor.EndUndoGroup();
        }
        
        /// <inheritdoc />
        public void EndUndoGroup(string groupDisplayText)
        {
            this.documentEditor.EndUndoGroup(groupDisplayText);
        }

        /// <summary>
        /// Cuts the selected content to the clipboard.
        /// </summary>
        public void Cut()
        {
            this.documentEditor.Cut(GetLastKeyEventArgs());
        }

        /// <summary>
        /// Copies the selected content to the cliboard.
        /// </summary>
        public void Copy()
        {
            this.documentEditor.Copy(GetLastKeyEventArgs());
        }

        /// <summary>
        /// Pastes document fragment from the clipboard.
        /// </summary>
        public void Paste()
        {
            this.documentEditor.Paste(this.CurrentSpanStyle, GetLastKeyEventArgs());
        }

        /// <summary>
        /// Clipboard calls pass the last previewed key event, or null when none has been cached,
        /// for example when the call does not come from the keyboard.
        /// </summary>
        private KeyEventArgs GetLastKeyEventArgs()
        {
            if (this.CachedLastPreviewKeyEventArgs == null)
            {
                return null;
            }

            return this.CachedLastPreviewKeyEventArgs.OriginalArgs;
        }

        public void MoveSelection(DocumentPosition position, bool deleteSelection)
        {
            this.documentEditor.MoveSelection(position, deleteSelection);
        }

        /// <summary>
        /// Deletes the selected content. If there is no selection -deletes a single character.
        /// </summary>
        /// <param name="deletePrevious">Indicates if the next or previouscharacter should be deleted.</param>
        public void Delete(bool deletePrevious)
        {
            ((IDocumentEditor)this).Delete(deletePrevious);
        }

        bool IDocumentEditor.Delete(bool deletePrevious)
        {
            bool handled = false;
            // Deleting everything, or pressing Delete in an empty document, also resets the
            // formatting of the last paragraph and its spans so no stale style is left behind; all
            // three steps share one undo group so a single undo restores them.
            if (this.ShouldClearLastParagraphStyle(deletePrevious))
            {
                using (UndoGroupScope scope = new UndoGroupScope(this.documentEditor.Document, LocalizationManager.GetString("Documents_Commands_DeleteCommand_Name")))
                {
                    handled = this.documentEditor.Delete(deletePrevious);
                    this.documentEditor.ClearParagraphFormatting();
                    ChangeSpanStyleCommandBaseContext clearSpanContext = new ChangeSpanStyleCommandBaseContext(this.Document);
                    DocumentCommands.ClearSpanFormatting.Execute(clearSpanContext);
                }
            }
            else
            {
                handled = this.documentEditor.Delete(deletePrevious);
            }

            return handled;
        }

        private bool ShouldClearLastParagraphStyle(bool deletePrevious)
        {
            // In an empty document a forward delete has nothing to remove, so in that case only
            // the formatting is reset.
            if (this.Document.IsEmpty && !deletePrevious)
            {
                return true;
            }

            DocumentSelection documentSelection = this.Document.Selection;
            // The whole-document check applies only when track changes is off, because with
            // tracking on the deleted content stays in the document as a revision.
            if (!this.IsTrackChangesEnabled &&
                documentSelection.Ranges.Count == 1 && 
                DocumentPosition.IsAtDocumentStart(documentSelection.Ranges.First.StartPosition) &&
                DocumentPosition.IsAtDocumentEnd(documentSelection.Ranges.First.EndPosition))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Inserts the specified text in the document.
        /// </summary>
        /// <param name="text">The text to insert.</param>
        public void Insert(string text)
        {
            ((IDocumentEditor)this).Insert(text);
        }

        bool IDocumentEditor.Insert(string text)
        {           
            // must enusre document measure/arrange as InsertFromUI depends on measure/arrange info;
            this.Document.EnsureDocumentMeasuredAndArranged();
            return this.documentEditor.InsertFromUI(text, this.CurrentSpanStyle, this.AcceptsReturn);
        }

        /// <summary>
        /// Inserts the specified text in the document.
        /// </summary>
        /// <param name="text">The text to insert.</param>
        /// <param name="insertionPosition">The document position in which the text will be inserted.</param>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public void Insert(string text, Telerik.WinForms.Documents.DocumentPosition insertionPosition)
        {
            // This overload moves the caret to the given position and then inserts there, so the
            // caret stays at the insertion point.
            this.Document.CaretPosition.MoveToPosition(insertionPosition);
            this.documentEditor.Insert(text);
        }

        /// <summary>
        /// Inserts a page break at the active document position.
        /// </summary>
        public void InsertPageBreak()
        {
            // Page, line and section breaks do nothing unless AcceptsReturn is set.
            if (!this.AcceptsReturn)
            {
                return;
            }
            this.documentEditor.InsertPageBreak();
        }

        /// <summary>
        /// Inserts a line break at the active document position.
        /// </summary>
        public void InsertLineBreak()
        {
            if (!this.AcceptsReturn)
            {
                return;
            }
            this.documentEditor.InsertLineBreak();
        }

        /// <summary>
        /// Inserts a section break at the active document position with the type of <see cref="SectionBreakType.NextPage"/>.
        /// </summary>
        public void InsertSectionBreak()
        {
            this.InsertSectionBreak(SectionBreakType.NextPage);
        }

        /// <summary>
        /// Inserts a section break at the active document position with the specified type.
        /// </summary>
        public void InsertSectionBreak(SectionBreakType sectionBreakType)
        {
            if (!this.AcceptsReturn)
            {
                return;
            }

            this.documentEditor.InsertSectionBreak(sectionBreakType, this.currentSpanStyle);
        }

        /// <summary>
        /// Inserts the specified inline element at the active document cursor position.
        /// </summary>
        /// <param name="inline">The inline element to inser.</param>
        public void InsertInline(Inline inline)
        {
            this.documentEditor.InsertInline(inline);
        }

        /// <summary>
        /// Inserts the specified inline element at the specified document position.
        /// </summary>
        /// <param name="inline">The inline element to insert.</param>
        /// <param name="documentPosition">The document position at which the inline element will be inserted.</param>
        public void InsertInline(Inline inline, Telerik.WinForms.Documents.DocumentPosition documentPosition)
        {
            this.documentEditor.InsertInline(inline, documentPosition);
        }

        /// <summary>
        /// Inserts a new paragraph at the active document position. If the paragraph is split, the generated empty paragraph will have the style of the first one; the new text after it will have the style of the second one.
        /// </summary>
        public void InsertParagraph()
        {
            this.documentEditor.InsertParagraph();
        }

        /// <summary>
        /// Inserts a line of text in the document. The inserted text will have the default style of the editor.
        /// </summary>
        /// <param name="text">The text to insert. This parameter can be <c>null</c>.</param>
        public void InsertLine(string text)
        {
            this.documentEditor.InsertLine(text);
        }

        /// <summary>
        /// Inserts the specified document fragment at the active document position.
        /// </summary>
        /// <param name="documentFragment">The document fragment.</param>
        public void InsertFragment(DocumentFragment documentFragment)
        {
            this.documentEditor.InsertFragment(documentFragment);
        }
        /// <summary>
        /// Inserts the specified DocumentFragment at the specified DocumentPosition.
        /// </summary>
        public void InsertFragment(DocumentFragment documentFragment, DocumentPosition documentPosition)
        {
            this.documentEditor.InsertFragment(documentFragment, documentPosition);
        }

        /// <summary>
        /// Inserts the specified inlines as a hyperlink.
        /// </summary>
        /// <param name="hyperlinkInfo">The hyperlink info.</param>
        /// <param name="inlines">Collection of inline elements which will act as the hyperlink control.</param>
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, IEnumerable<Inline> inlines)
        {
            this.documentEditor.InsertHyperlink(hyperlinkInfo, inlines);
        }

        /// <summary>
        /// Inserts the specified text as a hyperlink.
        /// </summary>
        /// <param name="hyperlinkInfo">The hyperlink info.</param>
        /// <param name="hyperlinkText">The text which will act as the hyperlink control.</param>
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, string hyperlinkText)
        {
            this.documentEditor.InsertHyperlink(hyperlinkInfo, hyperlinkText);
        }

        /// <summary>
        /// Inserts the specified text as a hyperlink.
        /// </summary>
        /// <param name="hyperlinkInfo">The hyperlink info.</param>
        /// <param name="hyperlinkText">The text which will act as the hyperlink control.</param>
        /// <param name="hyperlinkStyle">This paramter is not used. The document hyperlink style will be used instead</param>
        [System.ComponentModel.EditorBrowsable(EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        [Obsolete("The parameter hyperlinkStyle is not used. The document hyperlink style will be used instead")]
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, string hyperlinkText, StyleDefinition hyperlinkStyle)
        {
            this.documentEditor.InsertHyperlink(hyperlinkInfo, hyperlinkText);
        }

        /// <summary>
        /// Inserts the specified HyperlinkInfo at the active document position. The hyperlink visual representation will use the actual HyperlinkInfo.Text.
        /// </summary>
        /// <param name="hyperlinkInfo">The hyperlink info.</param>
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo)
        {
            this.documentEditor.InsertHyperlink(hyperlinkInfo);
        }

        /// <summary>
        /// Inserts the specified HyperlinkInfo at the active document position using the specified style. The hyperlink visual representation will use the actual HyperlinkInfo.Text.
        /// </summary>
        /// <param name="hyperlinkInfo">The hyperlink info.</param>
        /// <param name="hyperlinkStyle">This paramter is not used. The document hyperlink style will be used instead</param>
        [System.ComponentModel.EditorBrowsable(EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        [Obsolete("The parameter hyperlinkStyle is not used. The document hyperlink style will be used instead")]
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, Telerik.WinForms.Documents.Model.Styles.StyleDefinition hyperlinkStyle)
        {
            this.documentEditor.InsertHyperlink(hyperlinkInfo);
        }

        /// <summary>
        /// Deletes the hyperlink that wraps the contents of the current selection.
        /// </summary>
        public void RemoveHyperlink()
        {
            this.documentEditor.DeleteHyperlink();
        }

        void IDocumentEditor.DeleteHyperlink()
        {
            this.RemoveHyperlink();
        }

        void IDocumentEditor.DeleteHyperlink(HyperlinkRangeStart rangeStart)
        {
            this.documentEditor.DeleteHyperlink(rangeStart);
        }

        /// <summary>
        /// Inserts an image from the specified stream at the caret position, scaled down to fit the page in paged layout.
        /// </summary>
        /// <param name="imageStream">The stream of the image.</param>
        /// <param name="extension">The extension of the image stream.</param>
        public void InsertImage(Stream imageStream, string extension)
        {
            BitmapImage bi = new BitmapImage();
            bi.BeginInit();
            // SetSourceEx can return a different stream and may change the extension through the
            // ref parameter; the returned stream and the updated extension are the ones handed to
            // the ImageInline.
            imageStream = bi.SetSourceEx(imageStream, ref extension);
            bi.EndInit();

            // The page margins are read before the layout check but are used only in paged layout.
            Padding pageMargins = this.Document.CaretPosition.GetCurrentSectionBox().AssociatedSection.ActualPageMargin;
            double imageWidth = bi.PixelWidth;
            double imageHeight = bi.PixelHeight;

            // A zero pixel size would make the ratio below divide by zero or produce NaN, so both
            // sides fall back to the default square size first.
            if (imageWidth == 0 || imageHeight == 0)
            {
                imageWidth = ImageInline.DEFAULT_IMAGE_SIZE;
                imageHeight = ImageInline.DEFAULT_IMAGE_SIZE;
            }

            // Outside paged layout the available area starts as the image's own size, so the image
            // keeps its pixel size and is never enlarged.
            double pageAvailableWidth = imageWidth;
            double pageAvailableHeight = imageHeight;

            if (this.Document.LayoutMode == DocumentLayoutMode.Paged)
            {
                Section currentSection = this.Document.CaretPosition.GetCurrentSectionBox().AssociatedSection;
                SizeF actualPageSize = currentSection.ActualPageSize;

                double cottentWidth = actualPageSize.Width - (pageMargins.Left + pageMargins.Right);
                double cottentHeight = actualPageSize.Height - (pageMargins.Top + pageMargins.Bottom);

                pageAvailableWidth = Math.Min(cottentWidth, pageAvailableWidth);
                pageAvailableHeight = Math.Min(cottentHeight, pageAvailableHeight);
            }

            // Worked example: a 3000x2000 image on a page with 600x900 of content space gives
            // ratio 1.5, width min(600, 600*1.5=900) = 600, height 600/1.5 = 400, so the image
            // fits inside both limits and keeps its proportions.
            double imageRatio = imageWidth / imageHeight;
            pageAvailableWidth = Math.Min(pageAvailableWidth, pageAvailableHeight * imageRatio);
            pageAvailableHeight = pageAvailableWidth / imageRatio;

            Size imageSize = new Size(pageAvailableWidth, pageAvailableHeight);
            ImageInline inline = new ImageInline(imageStream, imageSize, extension);

            this.documentEditor.InsertInline(inline);
        }

        /// <summary>
        /// Inserts the specified Comment as a new comment to the document at the current cursor position.
        /// </summary>
        public void InsertComment(Comment comment)
        {
            // The comment is selected only when its range start can be found after insertion; the
            // inserted event is recorded only in that case.
            this.documentEditor.InsertComment(comment);
            CommentRangeStart commentRangeStart = this.document.GetCommentRangeStartByComment(comment);
            if (commentRangeStart != null)
            {
                this.Document.Selection.SelectAnnotationRange(commentRangeStart);
                RichTextBoxAnalyticsHelper.TraceCommentInserted(this);
            }
        }

        /// <summary>
        /// Deletes the selected comment.
        /// </summary>
        public void DeleteComment()
        {
            // While a comment is selected, editing returns to the main document before the delete.
            if (this.SelectedComment != null)
            {
                SetActiveDocumentEditorInternal(this, DocumentEditorType.MainDocument);
            }

            this.documentEditor.DeleteComment();
            RichTextBoxAnalyticsHelper.TraceCommentDeleted(this);
        }

        /// <summary>
        /// Deletes the specified comment.
        /// </summary>
        public void DeleteComment(CommentRangeStart commentRangeStart)
        {
            // The start's End is cast to CommentRangeEnd without a check, so the range must be a
            // comment range.
            CommentRangeEnd annotationRangeEnd = (CommentRangeEnd)commentRangeStart.End;

            // Editing returns to the main document only when the comment being deleted is the
            // selected one.
            if (this.SelectedComment != null && this.SelectedComment == annotationRangeEnd.Comment)
            {
                SetActiveDocumentEditorInternal(this, DocumentEditorType.MainDocument);
            }

            this.documentEditor.DeleteComment(commentRangeStart);
            RichTextBoxAnalyticsHelper.TraceCommentDeleted(this);
        }

        /// <summary>
        /// Deletes all comments in the document.
        /// </summary>
        public void DeleteAllComments()
        {
            SetActiveDocumentEditorInternal(this, DocumentEditorType.MainDocument);
            this.documentEditor.DeleteAllComments();
            RichTextBoxAnalyticsHelper.TraceCommentDeleted(this);
        }

        /// <summary>
        /// Moves the caret at the start of the selected comment and sets the SelectedComment property.
        /// </summary>
        public void SetSelectedComment(CommentRangeStart commentStart)
        {
            this.SelectedComment = ((CommentRangeEnd)commentStart.End).Comment;
            this.UpdateEditorLayoutCommandCallback();
        }

        /// <summary>
        /// Gets the appearance settings for a specific comment.
        /// </summary>
        /// <param name="comment">The comment to get the appearance settings for.</param>
        /// <returns>The appearance settings for the specified comment.</returns>
        public CommentAppearanceSettings GetApperanceSettingsForComment(Comment comment)
        {
            CommentAppearanceSettings appearanceSettings = new CommentAppearanceSettings();
            CommentShowingEventArgs e = new CommentShowingEventArgs(comment, appearanceSettings);
            // Handlers of the showing event may change the settings object or replace it, so the
            // value returned is the one on the event args.
            this.OnCommentShowing(e);

            return e.AppearanceSettings;
        }

        /// <summary>
        /// Goes to the previous comment in the document and sets the SelectedComment property.
        /// </summary>
        public void GoToPreviousComment()
        {
            CommentRangeStart commentStart = this.Document.GoToPreviousComment();

            if (commentStart == null)
            {
                // When no earlier comment is found, the selection is cleared and the user may
                // choose to wrap around from the end of the document.
                ClearSelectedComment();
                DialogResult dialogResult = MessageBox.Show(LocalizationManager.GetString("Documents_RadRichTextBox_ContinueToPreviousCommentFromEndOfDocument"), string.Empty, MessageBoxButtons.OKCancel);
                if (dialogResult == DialogResult.OK)
                {
                    this.Document.CaretPosition.MoveToLastPositionInDocument();
                    commentStart = this.Document.GoToPreviousComment();
                }
            }

            if (commentStart != null)
            {
                // Header and footer editing is left first so the comment in the main body can be
                // selected.
                if (this.IsInHeaderFooterEditMode)
                {
                    this.IsInHeaderFooterEditMode = false;
                }

                this.SetSelectedComment(commentStart);
            }
        }

        /// <summary>
        /// Goes to the next comment in the document and sets the SelectedComment property.
        /// </summary>
        public void GoToNextComment()
        {
            CommentRangeStart commentStart = this.Document.GoToNextComment();

            if (commentStart == null)
            {
                // When no later comment is found, the selection is cleared and the user may choose
                // to wrap around from the start of the document.
                ClearSelectedComment();
                DialogResult dialogResult = MessageBox.Show(LocalizationManager.GetString("Documents_RadRichTextBox_ContinueToNextCommentFromBeginningOfDocument"), string.Empty, MessageBoxButtons.OKCancel);
                if (dialogResult == DialogResult.OK)
                {
                    this.Document.CaretPosition.MoveToFirstPositionInDocument();
                    commentStart = this.Document.GoToNextComment();
                }
            }

            if (commentStart != null)
            {
                if (this.IsInHeaderFooterEditMode)
                {
                    this.IsInHeaderFooterEditMode = false;
                }

                this.SetSelectedComment(commentStart);
            }
        }

        private void ClearSelectedComment()
        {
            // Focus returns to the editor only when a comment was actually selected.
            if (this.SelectedComment != null)
            {
                this.SelectedComment = null;
                this.Focus();
            }
        }

        /// <summary>
        /// Deletes the specified bookmark.
        /// </summary>
        public void DeleteBookmark(BookmarkRangeStart bookmarkRangeStart)
        {
            this.documentEditor.DeleteBookmark(bookmarkRangeStart);
        }

        /// <summary>
        /// Deletes the bookmark by the specified name.
        /// </summary>
        public void DeleteBookmark(string bookmarkName)
        {
            this.documentEditor.DeleteBookmark(bookmarkName);
        }

        #endregion
    }
}
