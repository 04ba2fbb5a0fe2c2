/*
 * RadRichTextBox members that send section-level and document-level layout changes to the document
 * editor, and that open the control's dialogs. These changes cover header and footer margins,
 * first-page and odd/even header/footer flags, and line-breaking rules. A section change targets
 * the sections from GetCurrentSections: the section whose header or footer is being edited, or
 * else every section the selection touches. The Show methods follow one pattern. Each returns
 * early when its dialog property is null and calls SynchronizeDialogFormSettings to copy theme and
 * right-to-left settings. It then passes the dialog a context or callbacks, such as
 * ChangeParagraphStyle, InsertTable or ReplaceCurrentImageOrFloatingBlock, that write the dialog's
 * result back into the document. The handler methods at the end add, edit and remove custom styles
 * and replace the current image.
 */
namespace Telerik.WinForms.RichTextEditor
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Windows.Forms;
    using Telerik.WinControls;
    using Telerik.WinControls.ComponentModel;
    using Telerik.WinControls.Data;
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinControls.UI;
    using Telerik.WinControls.UI.ValueTypeConstraints;
    using Telerik.WinForms.Documents;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.BibliographicReferences;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.RichTextBoxCommands;
    using Telerik.WinForms.Documents.Selection;
    using Telerik.WinForms.Documents.UI;
    using Telerik.WinForms.Documents.UI.Extensibility;
    using Telerik.WinForms.Documents.Utils;

    public partial class RadRichTextBox
    {
        /// <summary>
        /// Changes the height of the header from the top of the page to the header's text in the current section.
        /// </summary>        
        public void ChangeSectionHeaderTopMargin(int sectionHeaderTopMargin)
        {
            // The sections come from GetCurrentSections. In header/footer edit mode only the
            // section being edited gets the new margin; otherwise every section touched by the
            // selection does.
            this.documentEditor.ChangeSectionHeaderTopMargin(
                sectionHeaderTopMargin, this.GetCurrentSections());
        }

        /// <summary>
        /// Changes the height of the footer from the bottom of the page to the footer's text in the current section.
        /// </summary>
        public void ChangeSectionFooterBottomMargin(int sectionFooterBottomMargin)
        {
            // Targets the same sections as the header margin change, so both follow the
            // header/footer edit mode rule.
            this.documentEditor.ChangeSectionFooterBottomMargin(
                 sectionFooterBottomMargin, this.GetCurrentSections());
        }

        /// <summary>
        /// Changes the current section first page number.
        /// </summary>
        public void ChangeSectionFirstPageNumber(int? firstPageNumber)
        {
            // No section list is passed here, unlike the margin and first-page methods, so the
            // document editor itself decides which section is affected.
            this.documentEditor.ChangeSectionFirstPageNumber(firstPageNumber);
        }

        /// <summary>
        /// Toggles DifferentFirstPageHeaderFooter property of the current section.
        /// </summary>
        public void ToggleDifferentFirstPageHeaderFooter()
        {
            // Starts as false, so if no current section can be found the toggle asks for true.
            bool hasDiffOddAndEvenPagesValue = false;
            Section section = this.GetCurrentSection();
            if (section != null)
            {
                hasDiffOddAndEvenPagesValue = section.HasDifferentFirstPageHeaderFooter;
            }

            // The new value is the inverse of the current section's flag only. It is then applied
            // to every section from GetCurrentSections. With a selection spanning two sections
            // whose flags differ, both end up with the same value rather than each being flipped.
            this.ChangeDifferentFirstPageHeaderFooter(!hasDiffOddAndEvenPagesValue);
        }

        /// <summary>
        /// Changes the value of DifferentFirstPageHeaderFooter property of the current section.
        /// </summary>
        /// <param name="value">True if the fist page of each section should have different header/footer.</param>
        public void ChangeDifferentFirstPageHeaderFooter(bool value)
        {
            // Applies one value to all sections returned by GetCurrentSections, which may be a
            // single section in header/footer edit mode.
            this.documentEditor.ChangeDifferentFirstPageHeaderFooter(value, this.GetCurrentSections());
        }

        /// <summary>
        /// Toggle the value of HasDifferentEvenAndOddHeadersFooters property of the document.
        /// </summary>
        public void ToggleDifferentOddAndEvenPagesHeaderFooter()
        {
            // Odd/even headers and footers are a document-wide setting, so the toggle reads the
            // current value from Document rather than from a section.
            ChangeDifferentOddAndEvenPagesHeaderFooter(!this.Document.HasDifferentEvenAndOddHeadersFooters);
        }

        /// <summary>
        /// Changes the value of HasDifferentEvenAndOddHeadersFooters property of the document.
        /// </summary>
        /// <param name="value"><b>True</b> if the document has odd headers and footers that are different from even ones.</param>
        public void ChangeDifferentOddAndEvenPagesHeaderFooter(bool value)
        {
            // No sections are passed because this flag belongs to the document, not to a section.
            this.documentEditor.ChangeDifferentOddAndEvenPagesHeaderFooter(value);
        }

        /// <summary>
        /// In header/footer edit mode the header context is checked first, then the footer context.
        /// If both are null, control falls through to the caret-based lookup below. Returns null
        /// when the caret is in no section box.
        /// </summary>
        internal Section GetCurrentSection()
        {
            if (this.IsInHeaderFooterEditMode)
            {
                if (this.CurrentEditingContext.HeaderContext != null)
                {
                    return this.CurrentEditingContext.HeaderContext.CurrentSection;
                }
                else if (this.CurrentEditingContext.FooterContext != null)
                {
                    return this.CurrentEditingContext.FooterContext.CurrentSection;
                }
            }

            // Used outside edit mode, or in edit mode when neither context is set.
            SectionLayoutBox sectionBox = Document.CaretPosition.GetCurrentSectionBox();
            if (sectionBox != null)
            {
                return sectionBox.AssociatedSection;
            }

            return null;
        }

        /// <summary>
        /// In header/footer edit mode exactly one element is returned, even if the selection spans
        /// more sections. That element may be null when GetCurrentSection found nothing. Outside
        /// edit mode the document's selected sections are returned.
        /// </summary>
        internal IEnumerable<Section> GetCurrentSections()
        {
            if (this.IsInHeaderFooterEditMode)
            {
                Section currentSection = this.GetCurrentSection();
                return Enumerable.Repeat<Section>(currentSection, 1);
            }

            return this.Document.GetSelectedSections();
        }

        /// <summary>
        /// Changes the value of the IsStrictLineBreakingRuleEnabled property of the document.
        /// </summary>
        /// <param name="value">The new value.</param>
        public void ChangeDocumentIsStrictLineBreakingRuleEnabled(bool value)
        {
            // This and the three line-breaking methods below change document-level settings, so
            // they pass the value straight to the document editor without a section list.
            this.documentEditor.ChangeDocumentIsStrictLineBreakingRuleEnabled(value);
        }

        /// <summary>
        /// Changes the no line breaks before rule of the document.
        /// </summary>
        /// <param name="lineBreakingCharacterRule">The new value.</param>
        public void ChangeDocumentNoLineBreaksBeforeRule(LineBreakingRule lineBreakingCharacterRule)
        {
            this.documentEditor.ChangeDocumentNoLineBreaksBeforeRule(lineBreakingCharacterRule);
        }

        /// <summary>
        /// Changes the no line breaks after rule of the document.
        /// </summary>
        /// <param name="lineBreakingCharacterRule">The new value.</param>
        public void ChangeDocumentNoLineBreaksAfterRule(LineBreakingRule lineBreakingCharacterRule)
        {
            this.documentEditor.ChangeDocumentNoLineBreaksAfterRule(lineBreakingCharacterRule);
        }

        /// <summary>
        /// Changes the value of the LineBreakingRuleLanguage property of the document.
        /// </summary>
        public void ChangeDocumentLineBreakingRuleLanguage(LineBreakingRuleLanguage lineBreakingRuleLanguage)
        {
            this.documentEditor.ChangeDocumentLineBreakingRuleLanguage(lineBreakingRuleLanguage);
        }

        #region Dialogs

        /// <summary>
        /// Shows the paragraph properties dialog.
        /// </summary>
        public void ShowParagraphPropertiesDialog()
        {
            // Returns without showing anything when no dialog instance is assigned or no document
            // is loaded.
            if (this.ParagraphPropertiesDialog == null || this.Document == null)
            {
                return;
            }

            // The caret's paragraph box is cast to Paragraph; the dialog always opens for the
            // paragraph holding the caret, not for every selected paragraph.
            Paragraph paragraph = (Paragraph)this.Document.CaretPosition.GetCurrentParagraphBox().AssociatedDocumentElement;
            // The style definition is built from the paragraph's own properties, so the dialog
            // starts from that paragraph's current values.
            StyleDefinition styleDefinition = paragraph.ExtractStyleFromProperties();

            // For a paragraph in a list, the values read from the paragraph's LeftIndent and
            // FirstLineIndent properties are set on the style definition explicitly. These two
            // therefore reach the dialog whatever ExtractStyleFromProperties put into it.
            if (paragraph.IsInList)
            {
                styleDefinition.SetPropertyValue(Paragraph.LeftIndentProperty, paragraph.LeftIndent);
                styleDefinition.SetPropertyValue(Paragraph.FirstLineIndentProperty, paragraph.FirstLineIndent);
            }

            // Theme and right-to-left settings are synchronized before the dialog is shown, so the
            // form opens already styled.
            this.SynchronizeDialogFormSettings(this.ParagraphPropertiesDialog);
            // ChangeParagraphStyle receives the dialog's result. ShowTabStopsPropertiesDialog is
            // handed in so the tab stops dialog can be opened from inside this one.
            ParagraphPropertiesDialogContext context = new ParagraphPropertiesDialogContext(styleDefinition, this.ChangeParagraphStyle, this.ShowTabStopsPropertiesDialog, this);
            this.ParagraphPropertiesDialog.ShowDialog(context);
        }

        /// <summary>
        /// Shows the font settings dialog.
        /// </summary>
        public void ShowFontPropertiesDialog()
        {
            if (this.FontPropertiesDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.FontPropertiesDialog);
            // The document's Normal style is passed together with ChangeSpanStyle, which applies
            // the span style the dialog produces.
            this.FontPropertiesDialog.ShowDialog(new FontPropertiesDialogContext(this.ChangeSpanStyle, this.Document.StyleRepository[RadDocumentDefaultStyles.NormalStyleName], this));
        }

        /// <summary>
        /// Shows the table properties dialog.
        /// </summary>
        public void ShowTablePropertiesDialog()
        {
            if (this.TablePropertiesDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.TablePropertiesDialog);
            // Each time, the dialog gets a fresh TablePropertiesEditor bound to this control; the
            // borders dialog below does the same.
            this.TablePropertiesDialog.ShowDialog(new TablePropertiesEditor(this), this);
        }

        /// <summary>
        /// Shows the table borders dialog.
        /// </summary>
        public void ShowTableBordersDialog()
        {
            if (this.TableBordersDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.TableBordersDialog);
            this.TableBordersDialog.ShowDialog(new TablePropertiesEditor(this), this);
        }

        /// <summary>
        /// Shows the insert symbol window.
        /// </summary>
        public void ShowInsertSymbolWindow()
        {
            if (this.InsertSymbolWindow == null || this.Document == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.InsertSymbolWindow);
            // Opened with Show, not ShowDialog. The first argument is the callback the window
            // invokes with a chosen symbol and its font family; the current span's font family is
            // passed as the starting font.
            this.InsertSymbolWindow.Show(
                (char symbol, FontFamily fontFamily) =>
                {
                    // The symbol is inserted in the font family the window passes back.
                    DocumentSpan newSpan = DocumentSpan.Create(symbol.ToString(), document, fontFamily);
                    // With a non-empty selection the symbol replaces the selected content;
                    // otherwise it is inserted at the caret. Both paths run as commands through
                    // CommandProcessor.
                    if (!this.Document.Selection.IsEmpty)
                    {
                        CommandProcessor.ExecuteCommand(new ReplaceSelectionContentCommand(this.Document, newSpan));
                    }
                    else
                    {
                        CommandProcessor.ExecuteCommand(new InsertInlineCommand(this.Document, newSpan));
                    }
                },
                this.CurrentSpanStyle.FontFamily,
                this);
        }

        /// <summary>
        /// Shows the insert hyperlink dialog.
        /// </summary>
        public void ShowInsertHyperlinkDialog()
        {
            if (this.InsertHyperlinkDialog == null || this.Document == null)
            {
                return;
            }

            // A copy of the caret position taken before the dialog opens. The result action
            // compares against it, and the cancel action returns the selection to it.
            DocumentPosition initialCaretPosition = new DocumentPosition(this.Document.CaretPosition, false);
            // The dialog is pre-filled with the hyperlink info at the current position and with
            // text taken from the selection.
            HyperlinkInfo info = HyperlinkDialogSelectionHelper.GetCurrentHyperlinkInfo(this.Document);
            string text = HyperlinkDialogSelectionHelper.GetSelectedTextForHyperlinkDialog(this.Document);
            
            Action<string, HyperlinkInfo> resultAction = (displayText, hyperlinkInfo) =>
            {
                // When the dialog returns no display text, the link's NavigateUri becomes the
                // text. For a link to a site with no text typed, the address itself is shown.
                displayText = displayText ?? hyperlinkInfo.NavigateUri.ToString();

                // If the caret is no longer at, or just after, where it was when the dialog
                // opened, and something is selected, that selection is cleared.
                // UpdateDocumentHyperlinkSelectionDependant then works without it.
                if (!RadRichTextEditorHelper.IsSameOrNextPosition(Document.CaretPosition, initialCaretPosition) && !Document.Selection.IsEmpty)
                {
                    Document.Selection.Clear();
                }

                // The bookmark count is compared before and after the update. If it grew, for
                // example from 3 to 4, the bookmark at the last index (Bookmarks[3]) is scrolled
                // into view.
                int baseBookmarksCount = Document.Bookmarks.Count;
                this.UpdateDocumentHyperlinkSelectionDependant(hyperlinkInfo, displayText);

                if (baseBookmarksCount < Document.Bookmarks.Count)
                {
                    BookmarkRangeStart bookmark = Document.Bookmarks[Document.Bookmarks.Count - 1];
                    RadRichTextEditorHelper.ScrollToBookmark(this, bookmark);
                }
            };
            // Cancelling collapses the selection to the saved caret position, so any selection
            // present when cancelling is dropped.
            Action cancelAction = () => Document.Selection.SetSelection(initialCaretPosition, initialCaretPosition);

            IEnumerable<BookmarkRangeStart> bookmarkStarts = Document.GetAllBookmarks();
            // Only the names of all bookmarks are passed to the dialog; the BookmarkRangeStart
            // objects themselves are not.
            List<string> bookmarkNames = bookmarkStarts.Select<BookmarkRangeStart, string>(c => c.Name).ToList<string>();

            this.SynchronizeDialogFormSettings(this.InsertHyperlinkDialog);
            this.InsertHyperlinkDialog.ShowDialog(
                text,
                info,
                bookmarkNames,
                resultAction,
                cancelAction,
                this);
        }

        /// <summary>
        /// Shows the manage bookmarks dialog.
        /// </summary>
        public void ShowManageBookmarksDialog()
        {
            // Also refuses to open when the selection has more than one range, because the Go To
            // callback below saves and restores a single active range.
            if (this.ManageBookmarksDialog == null || this.Document == null || this.Document.Selection.Ranges.Count > 1)
            {
                return;
            }

            // The active range is captured once, when the dialog opens; every Go To uses this same
            // range to restore the selection.
            DocumentSelectionRange range = document.Selection.ActiveRange;
            Action<string> selectBookmarkCallBack =
                (string bookmarkName) =>
                {
                    // An unknown name gives null from GetBookmark, and the callback then does
                    // nothing.
                    BookmarkRangeStart bookmarkStart = this.Document.GetBookmark(bookmarkName);
                    if (bookmarkStart != null)
                    {
                        // The selection is collapsed to the range start before scrolling and the
                        // full range is re-selected afterwards. The view moves to the bookmark
                        // while the selection captured at opening is kept.
                        document.Selection.SetSelection(range.StartPosition, range.StartPosition);
                        RadRichTextEditorHelper.ScrollToBookmark(this, bookmarkStart);
                        document.Selection.SetSelection(range.StartPosition, range.EndPosition);
                    }
                };
            Func<BookmarksSortingType, IEnumerable<BookmarkRangeStart>> sortBookmarksCallback =
                (BookmarksSortingType sortingType) =>
                {
                    // Each call reads the bookmarks anew, so bookmarks added or deleted through
                    // the dialog appear the next time the list is sorted.
                    var sortedBookmarks = this.Document.GetAllBookmarks().ToList();
                    if (sortingType == BookmarksSortingType.SortByLocation) {
                        // The list itself is handed to SortByPosition and then returned. A sorting
                        // type other than the two handled here returns the list in GetAllBookmarks
                        // order.
                        this.Document.Bookmarks.SortByPosition(sortedBookmarks);
                    }
                    else if (sortingType == BookmarksSortingType.SortByName)
                    {
                        // string.Compare with two arguments is culture-sensitive and
                        // case-sensitive, so the name order follows the current culture.
                        sortedBookmarks.Sort((BookmarkRangeStart bookmark1, BookmarkRangeStart bookmark2) => string.Compare(bookmark1.Name, bookmark2.Name));
                    }
                    return sortedBookmarks;
                };

            this.SynchronizeDialogFormSettings(this.ManageBookmarksDialog);
            // The dialog takes the list, then the Add, Delete and Go To actions.
            this.ManageBookmarksDialog.ShowDialog(
                sortBookmarksCallback,
                this.InsertBookmark,
                this.DeleteBookmark,
                selectBookmarkCallBack,
                this);
        }

        /// <summary>
        /// Shows the find and replace dialog.
        /// </summary>
        public virtual void ShowFindReplaceDialog()
        {
            if (this.FindReplaceDialog == null || this.Document == null)
            {
                return;
            }

            // Also requires an active editor presenter; without one the dialog is not shown.
            if (this.ActiveEditorPresenter == null)
            {
                return;
            }

            string initialSearchQuery = null;
            if (!Document.Selection.IsEmpty)
            {
                // The selected text becomes the initial query, with outer whitespace trimmed and
                // every CRLF pair removed. For example, " foo\r\nbar " becomes "foo\r\nbar" after
                // Trim and "foobar" after Replace. With no selection the query stays null.
                initialSearchQuery = Document.Selection.GetSelectedText(false).Trim().Replace("\r\n", string.Empty);
            }

            this.SynchronizeDialogFormSettings(this.FindReplaceDialog);
            // The callback moves the document to the next match of the string the dialog passes.
            this.FindReplaceDialog.Show(this, (str) => RadRichTextEditorHelper.NavigateDocumentToString(this, str), initialSearchQuery);
        }

        /// <summary>
        /// Shows the insert table dialog.
        /// </summary>
        public void ShowInsertTableDialog()
        {
            if (this.InsertTableDialog == null || this.Document == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.InsertTableDialog);
            // InsertTable is the callback that receives the dialog's result.
            InsertTableDialogContext context = new InsertTableDialogContext(this.InsertTable, this);
            this.InsertTableDialog.ShowDialog(context);
        }

        /// <summary>
        /// Shows the spell checking dialog.
        /// </summary>
        public void ShowSpellCheckingDialog()
        {
            if (this.SpellCheckingDialog == null)
            {
                return;
            }
            this.SynchronizeDialogFormSettings(this.SpellCheckingDialog);
            // A new SpellCheckingUIManager bound to this control is created for each opening.
            this.SpellCheckingDialog.ShowDialog(new SpellCheckingUIManager(this), this);
        }

        /// <summary>
        /// Shows the edit custom dictionary dialog.
        /// </summary>
        public void ShowEditCustomDictionaryDialog()
        {
            if (this.EditCustomDictionaryDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.EditCustomDictionaryDialog);
            // The dialog edits the custom dictionary object returned by the spell checker.
            this.EditCustomDictionaryDialog.ShowDialog(this.SpellChecker.GetCustomDictionary(), this);
        }

        /// <summary>
        /// Shows the floating block properties dialog.
        /// </summary>
        public void ShowFloatingBlockPropertiesDialog()
        {
            if (this.FloatingBlockPropertiesDialog == null)
            {
                return;
            }

            // The same image-context check as the image editor dialog is applied first.
            if (!ImageContextCommandBase.CanExecuteImageContextCommand(this.Document))
            {
                return;
            }

            // Opens only when exactly one inline is selected and it is an ImageInline or a
            // FloatingImageBlock. Unlike ShowImageEditorDialog, there is no fallback to the inline
            // at the caret.
            Inline selectedInline = Document.Selection.GetSelectedSingleInline();
            if (selectedInline == null)
            {
                return;
            }
            if (selectedInline is ImageInline || selectedInline is FloatingImageBlock)
            {
                this.SynchronizeDialogFormSettings(this.FloatingBlockPropertiesDialog);
                // ReplaceCurrentImageOrFloatingBlock receives the edited element from the dialog.
                this.FloatingBlockPropertiesDialog.ShowDialog(selectedInline, this.ReplaceCurrentImageOrFloatingBlock, this);
            }
        }

        /// <summary>
        /// Shows the tab stops properties dialog.
        /// </summary>
        public void ShowTabStopsPropertiesDialog()
        {
            if (this.TabStopsPropertiesDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.TabStopsPropertiesDialog);

            // The dialog starts from the tab stops the selected paragraphs have in common and from
            // the document's DefaultTabWidth. ReplaceTabStopsAndDefaultTabWidth applies both
            // results.
            TabStopCollection tabStops = this.GetCommonTabStopsOfSelectedParagraphs();
            TabStopsPropertiesDialogContext context = new TabStopsPropertiesDialogContext(tabStops, this.ReplaceTabStopsAndDefaultTabWidth, this.Document.DefaultTabWidth, this);

            this.TabStopsPropertiesDialog.ShowDialog(context);
        }

        /// <summary>
        /// Shows the image editor dialog.
        /// </summary>
        public void ShowImageEditorDialog(string executeToolName)
        {
            // executeToolName is handed to the dialog unchanged; the parameterless overload passes
            // null.
            if (this.ImageEditorDialog == null)
            {
                return;
            }

            if (!ImageContextCommandBase.CanExecuteImageContextCommand(this.Document))
            {
                return;
            }

            // When no single inline is selected, the inline at the caret is used instead. If it is
            // an image or floating block, it becomes the only selected element, so the selection
            // matches what the dialog edits.
            Inline selectedInline = Document.Selection.GetSelectedSingleInline();
            if (selectedInline == null)
            {
                selectedInline = document.CaretPosition.GetCurrentInline();
                if (selectedInline != null)
                {
                    if (selectedInline is ImageInline || selectedInline is FloatingImageBlock)
                    {
                        document.Selection.Clear();
                        document.Selection.AddDocumentElementToSelection(selectedInline);
                    }
                }
            }

            // If neither the selection nor the caret yields an image, nothing is shown and the
            // selection is left as it was.
            if (selectedInline is ImageInline || selectedInline is FloatingImageBlock)
            {
                this.SynchronizeDialogFormSettings(this.ImageEditorDialog);
                // This registration happens only on the path where the dialog is actually shown.
                MiniToolBarManager.RegisterDisablingImageMiniToolBar();
                this.ImageEditorDialog.ShowDialog(
                    selectedInline, this.ReplaceCurrentImageOrFloatingBlock, executeToolName, this);
            }
        }

        /// <summary>
        /// Shows the style formatting properties dialog.
        /// </summary>
        public void ShowStyleFormattingPropertiesDialog()
        {
            // The parameterless overload and the StyleDefinition overload below only build a
            // settings object and defer to the settings overload.
            this.ShowStyleFormattingPropertiesDialog(new StyleFormattingPropertiesDialogSettings(true));
        }

        public void ShowStyleFormattingPropertiesDialog(StyleDefinition styleDefinition)
        {
            this.ShowStyleFormattingPropertiesDialog(new StyleFormattingPropertiesDialogSettings(styleDefinition));
        }

        public void ShowStyleFormattingPropertiesDialog(StyleFormattingPropertiesDialogSettings settings)
        {
            if (this.StyleFormattingPropertiesDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.StyleFormattingPropertiesDialog);
            // The insert symbol window is synchronized here as well, although only the style
            // formatting dialog is shown.
            this.SynchronizeDialogFormSettings(this.InsertSymbolWindow);

            StyleFormattingPropertiesDialogContext context;

            // Chooses the context. A list style or a Numbering style type takes the list branch:
            // with CreateNew it defines a new Numbering style, otherwise it modifies
            // settings.ListStyle. In the other branch, CreateNew with StyleType.Unknown creates a
            // style without a preset type. CreateNew with a known type creates that type, and
            // without CreateNew settings.StyleDefinition is modified.
            if (settings.IsListStyle || settings.StyleType == StyleType.Numbering)
            {
                if (settings.CreateNew)
                {
                    context = new StyleFormattingPropertiesDialogContext(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_DefineNewListStyle"), StyleType.Numbering, this);
                }
                else
                {
                    context = new StyleFormattingPropertiesDialogContext(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_ModifyStyleHeader"), settings.ListStyle, this);
                }
            }
            else
            {
                if (settings.CreateNew)
                {
                    if (settings.StyleType == StyleType.Unknown)
                    {
                        context = new StyleFormattingPropertiesDialogContext(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_CreateStyleHeader"), this);
                    }
                    else
                    {
                        context = new StyleFormattingPropertiesDialogContext(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_CreateStyleHeader"), settings.StyleType, this);
                    }
                }
                else
                {
                    context = new StyleFormattingPropertiesDialogContext(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_ModifyStyleHeader"), settings.StyleDefinition, this);
                }
            }

            this.StyleFormattingPropertiesDialog.ShowDialog(context);
        }

        public void ShowManageStylesDialog()
        {
            if (this.ManageStylesDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.ManageStylesDialog);
            // The first ShowStyleFormattingPropertiesDialog method group binds to whichever
            // overload the context's parameter type needs. The explicit Action<StyleDefinition>
            // wrapper selects the overload that edits an existing definition.
            // RemoveCustomStyleDefinition and ChangeStyleNameToActiveEditor let the dialog delete
            // a style and apply one.
            ManageStylesDialogContext context = new ManageStylesDialogContext(
                this.Document.StyleRepository,
                this.ShowStyleFormattingPropertiesDialog,
                new Action<StyleDefinition>(this.ShowStyleFormattingPropertiesDialog),
                this.RemoveCustomStyleDefinition,
                this.ChangeStyleNameToActiveEditor, 
                this);

            // This dialog is opened with Show rather than ShowDialog.
            this.ManageStylesDialog.Show(context);
        }

        public void ShowDefineNewListStyleDialog()
        {
            // A Numbering style type sends the settings overload into its list branch.
            this.ShowStyleFormattingPropertiesDialog(new StyleFormattingPropertiesDialogSettings(StyleType.Numbering));
        }

        /// <summary>
        /// Shows the insert cross reference window.
        /// </summary>
        public void ShowInsertCrossReferenceWindow()
        {
            if (this.InsertCrossReferenceWindow == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.InsertCrossReferenceWindow);
            // The context is built from the document alone; the table of contents dialog below
            // does the same.
            InsertCrossReferenceWindowContext context = new InsertCrossReferenceWindowContext(this.Document);
            this.InsertCrossReferenceWindow.Show(context, this);
        }

        /// <summary>
        /// Shows the insert table of contents dialog.
        /// </summary>
        public void ShowInsertTableOfContentsDialog()
        {
            if (this.InsertTableOfContentsDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.InsertTableOfContentsDialog);
            InsertTableOfContentsDialogContext context = new InsertTableOfContentsDialogContext(this.Document);
            this.InsertTableOfContentsDialog.Show(context, this);
        }

        /// <summary>
        /// Shows the add new bibliographic source dialog.
        /// </summary>
        /// <param name="sourceName">The initial source name.</param>
        /// <param name="insertFieldOnClose">Indicates weather to insert the SOURCE field after the dialog is closed.</param>
        /// <param name="callBackOnClosed">The action to be executed after the dialog is closed.</param>
        public void ShowAddNewBibliographicSourceDialog(string sourceName = null, bool insertFieldOnClose = true, Action<BibliographicSource> callBackOnClosed = null)
        {
            if (this.AddNewBibliographicSourceDialog == null)
            {
                return;
            }
            this.SynchronizeDialogFormSettings(this.AddNewBibliographicSourceDialog);
            // All three arguments are forwarded unchanged into the context. With the defaults,
            // there is no initial name, the SOURCE field is inserted on close and there is no
            // callback.
            AddNewBibliographicSourceDialogContext context = new AddNewBibliographicSourceDialogContext(this.Document, sourceName, insertFieldOnClose, callBackOnClosed);
            this.AddNewBibliographicSourceDialog.Show(context, this);
        }

        /// <summary>
        /// Shows the set numbering value dialog.
        /// </summary>
        public void ShowSetNumberingValueDialog()
        {
            if (this.SetNumberingValueDialog == null)
            {
                return;
            }
            this.SynchronizeDialogFormSettings(this.SetNumberingValueDialog);
            SetNumberingValueDialogContext context = new SetNumberingValueDialogContext(this);
            this.SetNumberingValueDialog.Show(context);
        }

        /// <summary>
        /// Shows the manage bibliographic sources dialog.
        /// </summary>
        public void ShowManageBibliographicSourcesDialog()
        {
            if (this.ManageBibliographicSourcesDialog == null)
            {
                return;
            }
            this.SynchronizeDialogFormSettings(this.ManageBibliographicSourcesDialog);
            ManageBibliographicSourcesDialogContext context = new ManageBibliographicSourcesDialogContext(this);
            this.ManageBibliographicSourcesDialog.Show(context);
        }

        /// <summary>
        /// Shows the insert caption dialog.
        /// </summary>
        public void ShowInsertCaptionDialog()
        {
            if (this.InsertCaptionDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.InsertCaptionDialog);

            bool isForTable = false;
            // When nothing is selected and the caret is inside a table, the whole table holding
            // the caret's cell is selected and the caption is marked as a table caption. With a
            // non-empty selection isForTable stays false, even inside a table.
            if (this.Document.Selection.IsEmpty && this.Document.CaretPosition.IsPositionInsideTable)
            {
                this.Document.Selection.AddDocumentElementToSelection(this.Document.CaretPosition.GetCurrentTableCellBox().AssociatedTableCell.Row.Table);
                isForTable = true;
            }
            
            InsertCaptionDialogContext context = new InsertCaptionDialogContext(this.Document, isForTable);
            this.InsertCaptionDialog.Show(context, this);
        }

        /// <summary>
        /// Shows the watermark settings dialog.
        /// </summary>
        public void ShowWatermarkSettingsDialog()
        {
            if (this.WatermarkSettingsDialog == null)
            {
                return;
            }
            this.SynchronizeDialogFormSettings(this.WatermarkSettingsDialog);

            // The current watermark is read from the header of the caret's section box, and
            // SetWatermark applies the dialog's result.
            this.WatermarkSettingsDialog.ShowDialog(this.document.CaretPosition.GetCurrentSectionBox().GetHeader().WatermarkSettings, this.SetWatermark, this);
        }

        /// <summary>
        /// Shows the notes dialog.
        /// </summary>
        public void ShowNotesDialog()
        {
            if (this.NotesDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.NotesDialog);
            NotesDialogContext context = new NotesDialogContext(this);
            this.NotesDialog.ShowDialog(context, this);
        }

        /// <summary>
        /// Shows the code formatting dialog.
        /// </summary>
        public void ShowCodeFormattingDialog()
        {
            if (this.CodeFormattingDialog == null || Document == null)
            {
                return;
            }

            // The context is created before the table check, so the dialog is always shown. It is
            // pre-filled only when the caret is inside a fixed-structure table that holds a code
            // annotation.
            CodeFormattingDialogContext context = new CodeFormattingDialogContext(this);
            if (this.Document.CaretPosition.IsPositionInsideTable)
            {
                TableLayoutBox tableBox = this.Document.CaretPosition.GetCurrentTableBox();
                if (tableBox != null && tableBox.AssociatedTable != null && tableBox.AssociatedTable.HasFixedStructure)
                {
                    // Only the first CodeAnnotationRangeStart among the table's children is used,
                    // and it must have an End for the code to be read.
                    CodeAnnotationRangeStart codeAnnotationRangeStart = tableBox.AssociatedTable.EnumerateChildrenOfType<CodeAnnotationRangeStart>().FirstOrDefault();
                    if (codeAnnotationRangeStart != null && codeAnnotationRangeStart.End != null)
                    {
                        DocumentPosition startPos = new DocumentPosition(this.Document);
                        DocumentPosition endPos = new DocumentPosition(this.Document);
                        startPos.MoveToInline(codeAnnotationRangeStart);
                        endPos.MoveToInline(codeAnnotationRangeStart.End);

                        // The selection is set across the annotated range only to read its text,
                        // and it is cleared further down. After the dialog opens nothing is
                        // selected, whatever was selected before.
                        this.Document.Selection.SetSelection(startPos, endPos);
                        string code = this.Document.Selection.GetSelectedText(false);
                        context.Code = code;
                        // The language is copied only when non-empty; otherwise the context keeps
                        // its own value.
                        if (!string.IsNullOrEmpty(codeAnnotationRangeStart.Language))
                        {
                            context.Language = codeAnnotationRangeStart.Language;
                        }
                    
                        context.IsAlternatingLinesEnabled = codeAnnotationRangeStart.IsAlternatingLinesEnabled;
                        context.IsLineNumberingEnabled = codeAnnotationRangeStart.IsLineNumberingEnabled;
                        this.Document.Selection.Clear();
                    }
                }
            }
            
            this.SynchronizeDialogFormSettings(this.CodeFormattingDialog);
            this.CodeFormattingDialog.ShowDialog(context);
        }

        /// <summary>
        /// Shows the style formatting properties dialog for the specified list style.
        /// </summary>
        public void EditListStyleInDialog(ListStyle listStyle)
        {
            // Builds settings from the given list style and goes through the settings overload,
            // where IsListStyle or a Numbering type picks the list branch.
            this.ShowStyleFormattingPropertiesDialog(new StyleFormattingPropertiesDialogSettings(listStyle));
        }

        /// <summary>
        /// Shows the insert date time dialog.
        /// </summary>
        public void ShowInsertDateTimeDialog()
        {
            if (this.InsertDateTimeDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.InsertDateTimeDialog);
            // The dialog is given two insert paths, InsertField and InsertInline, and calls
            // whichever fits its result.
            this.InsertDateTimeDialog.ShowDialog(
                this.InsertField,
                this.InsertInline, 
                this);
        }

        public void ShowProtectDocumentDialog()
        {
            if (this.ProtectDocumentDialog == null)
            {
                return;
            }   

            this.SynchronizeDialogFormSettings(this.ProtectDocumentDialog);
            // Document.ProtectDocument is passed as the callback that takes the chosen protection
            // mode and a string.
            var protectCallback = new Action<DocumentProtectionMode, string>(this.Document.ProtectDocument);

            this.ProtectDocumentDialog.ShowDialog(protectCallback, this);
        }

        public void ShowUnprotectDocumentDialog()
        {
            if (this.UnprotectDocumentDialog == null)
            {
                return;
            }

            this.SynchronizeDialogFormSettings(this.UnprotectDocumentDialog);
            // Document.UnprotectDocument is the callback. It takes a string and its bool result is
            // returned to the dialog.
            var unprotectCallback = new Func<string, bool>(this.Document.UnprotectDocument);

            this.UnprotectDocumentDialog.ShowDialog(unprotectCallback, this);
        }

        public void ShowChangeEditingPermissionsDialog()
        {
            if (this.ChangeEditingPermissionsDialog == null)
            {
                return;
            }

            // Permissions and the update callback come from ActiveEditor and its document rather
            // than from this.Document.
            var permissions = this.ActiveEditor.Document.GetCurrentPermissions();
            var users = this.Users;
            var context = new ChangeEditingPermissionsDialogContext(permissions, users, ((IDocumentEditor)this.ActiveEditor).UpdatePermissionRanges, this);
            this.SynchronizeDialogFormSettings(this.ChangeEditingPermissionsDialog);
            this.ChangeEditingPermissionsDialog.ShowDialog(context, this);
        }

        /// <summary>
        /// Shows the image editor dialog.
        /// </summary>
        public void ShowImageEditorDialog()
        {
            // Passes null as the tool name, so no particular tool is requested.
            this.ShowImageEditorDialog(null);
        }

        #region Dialogs Handlers
        /// <summary>
        /// The parameter is tried both as a StyleDefinition and as a ListStyle. A named
        /// StyleDefinition is marked custom and given UIPriority 99 for table styles or 0
        /// otherwise. It is then added to the repository and applied through
        /// ChangeStyleNameToActiveEditor. A StyleDefinition with an empty name, or a null
        /// parameter, adds nothing.
        /// </summary>
        internal void AddCustomStyleDefinition(object parameter)
        {
            StyleDefinition style = parameter as StyleDefinition;
            if (style != null && !string.IsNullOrEmpty(style.Name))
            {
                style.IsCustom = true;
                if (style.Type == StyleType.Table)
                {
                    style.UIPriority = 99;
                }
                else
                {
                    style.UIPriority = 0;
                }
                this.Document.StyleRepository.Add(style);
                this.ChangeStyleNameToActiveEditor(style.Name);
            }

            ListStyle listStyle = parameter as ListStyle;
            if (listStyle != null)
            {
                this.Document.AddCustomListStyle(listStyle);
            }
        }

        /// <summary>
        /// Copies an edited ListStyle onto the stored list style with the same ID; a non-list
        /// parameter or an unknown ID changes no style. The loop runs over the stored style's level
        /// count and reads the edited style at each index, so the edited style must have at least
        /// as many levels. The presentation change and layout update run in every case.
        /// </summary>
        internal void EditCustomStyleDefinition(object parameter)
        {
            ListStyle listStyle = parameter as ListStyle;
            if (listStyle != null)
            {
                ListStyle old = this.Document.ListManager.GetListStyleById(listStyle.ID);
                if (old != null)
                {
                    string styleLink = listStyle.StyleLink;
                    // The stripped link becomes the paragraph style's Name and the link values,
                    // while the unstripped text becomes its DisplayName.
                    string strippedStyleLink = TelerikUtils.StripString(styleLink);
                    // Both lookups use old.StyleLink before it is overwritten further down. Links
                    // are renamed only when the linked paragraph style and the list style with the
                    // matching NumStyleLink both exist.
                    StyleDefinition paragraphStyle = this.Document.StyleRepository.GetValueOrNull(old.StyleLink, true);
                    ListStyle numStyle = this.Document.ListManager.GetListSyleByNumStyleLink(old.StyleLink);
                    if (paragraphStyle != null && numStyle != null)
                    {
                        paragraphStyle.Name = strippedStyleLink;
                        paragraphStyle.DisplayName = styleLink;
                        numStyle.NumStyleLink = strippedStyleLink;
                        old.StyleLink = strippedStyleLink;
                        old.NumStyleLink = listStyle.NumStyleLink;
                    }

                    old.IsDefault = listStyle.IsDefault;
                    for (int i = 0; i < old.Levels.Count; i++)
                    {
                        old.Levels[i].HangingIndent = listStyle.Levels[i].HangingIndent;
                        old.Levels[i].Indent = listStyle.Levels[i].Indent;
                        old.Levels[i].LevelText = listStyle.Levels[i].LevelText;
                        old.Levels[i].NumberingFormat = listStyle.Levels[i].NumberingFormat;
                        old.Levels[i].StartingIndex = listStyle.Levels[i].StartingIndex;
                        old.Levels[i].StyleName = listStyle.Levels[i].StyleName;
                        old.Levels[i].SpanProperties.CopyPropertiesFrom(listStyle.Levels[i].SpanProperties);
                    }
                }
            }

            this.Document.RaisePresentationAndContentChange(true);
            this.UpdateEditorLayoutCommandCallback();
        }

        /// <summary>
        /// A character style with a linked style is never removed here. A paragraph style with a
        /// linked style is removed together with that linked style, whether custom or not. Any
        /// other style is removed only when it is custom and has no link. For example, a custom
        /// table style with no link is removed, while a built-in paragraph style with no link is
        /// kept.
        /// </summary>
        internal void RemoveCustomStyleDefinition(StyleDefinition styleDefinition)
        {
            if (styleDefinition.Type == StyleType.Character && !string.IsNullOrEmpty(styleDefinition.LinkedStyleName))
            {
                return;
            }

            if (styleDefinition.Type == StyleType.Paragraph && !string.IsNullOrEmpty(styleDefinition.LinkedStyleName))
            {
                this.Document.StyleRepository.Remove(styleDefinition.LinkedStyle);
                this.Document.StyleRepository.Remove(styleDefinition);
                return;
            }

            if (styleDefinition.IsCustom && string.IsNullOrEmpty(styleDefinition.LinkedStyleName))
            {
                this.Document.StyleRepository.Remove(styleDefinition);
            }
        }

        /// <summary>
        /// Elements that are not Forms are ignored. The control's own theme is applied only when no
        /// application-wide theme name is set.
        /// </summary>
        internal void SynchronizeDialogFormSettings(object uiElement)
        {
            Form form = uiElement as Form;
            if (form == null)
            {
                return;
            }

            if (string.IsNullOrEmpty(ThemeResolutionService.ApplicationThemeName))
            {
                ThemeResolutionService.ApplyThemeToControlTree(form, ((RadControl)this.ElementTree.Control).ThemeName);
            }

            // Right-to-left is copied only when it differs, and form_Shown is attached only then.
            // A form whose direction already matches gets no handler.
            if (form.RightToLeft != this.ElementTree.Control.RightToLeft)
            {
                form.RightToLeft = this.ElementTree.Control.RightToLeft;
                form.Shown += this.form_Shown;
            }
        }

        /// <summary>
        /// For a selected FloatingImageBlock, a new block is built from the current one with
        /// newImage as its image, inserted and selected. Otherwise the current image is taken from
        /// the selection, or from the inline box at the caret.
        /// </summary>
        internal void ReplaceCurrentImage(ImageInline newImage)
        {
            Inline currentImage = Document.Selection.GetSelectedSingleInline();
            if (currentImage is FloatingImageBlock)
            {
                FloatingImageBlock currentImageBlock = currentImage as FloatingImageBlock;
                FloatingImageBlock replacingImageBlock = new FloatingImageBlock(currentImageBlock);
                replacingImageBlock.ImageInline = newImage;
                this.InsertInline(replacingImageBlock);
                // The inline before the caret, which holds the inserted content when the caret
                // ends after it, is added to the selection.
                this.Document.Selection.AddDocumentElementToSelection(this.Document.CaretPosition.GetPreviousInline());
                return;
            }

            ImageInline currentImageInline = currentImage as ImageInline;
            if (currentImageInline == null)
            {
                // If the caret's inline box holds no image either, nothing is selected here and
                // newImage is inserted with whatever selection is current.
                currentImageInline = this.document.CaretPosition.GetCurrentInlineBox().AssociatedDocumentElement as ImageInline;
                if (currentImageInline != null)
                {
                    this.Document.Selection.Clear();
                    this.Document.Selection.AddDocumentElementToSelection(currentImageInline);
                }
            }

            this.InsertInline(newImage);
            this.Document.Selection.AddDocumentElementToSelection(this.Document.CaretPosition.GetPreviousInline());
        }
        #endregion 
        #endregion
    }
}
