/*
 * Implements the document's setup and its caret- and selection-driven editing. The constructor
 * builds the default state in a fixed order: collections, style repository and theme, history,
 * mail-merge and protection hooks, and an internal editor. Measure and Arrange hand layout to the
 * root layout box. Formatting, insertion and deletion wrap their changes in
 * BeginStructureChange/EndStructureChange, and most entry points first call
 * ClearStackIfDirectChange. Fragment insertion first imports missing styles and lists, recording
 * remapped list ids in ListManager only for the length of the insertion. The span-style queries
 * report the formatting at the caret, or the formatting shared by every selected span.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using Telerik.WinForms.Documents.Cache;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.Model.Code;
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using Telerik.WinForms.Documents.Lists;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents the root element in the document model. 
    /// Can be used when working with the document model in order to 
    /// invoke document-wide operations.
    /// </summary>
    public partial class RadDocument : DocumentElement, ISupportShouldSerialize, ISupportInitialize, INotifyPropertyChanged
    {
        /// <summary>
        /// Initializes a new instance of the RadDocument class.
        /// </summary>
        public RadDocument()
        {
            // The collections created here are empty, and later steps fill them: the style
            // repository and theme come before AddStyleDefinitions and
            // EnsureDocumentDefaultValues, which run after both exist.
            this.spellCheckSynchRoot = new object();
            this.generatedUnusedBookmarkNames = new HashSet<string>();
            this.ListStyles = new List<ListStyle>();
            this.ListStylesInUse = new Dictionary<int, ListStyle>();
            this.DocumentLists = new Dictionary<int, Telerik.WinForms.Documents.Lists.DocumentList>();
            this.BibliographicStyles = new Dictionary<string, BibliographicReferenceStyleBase>();
            this.properties = new Telerik.WinForms.Documents.Model.Styles.DocumentProperties(this);
            this.documentLayoutBox = new DocumentLayoutBox(this);
            this.cache = new RadDocumentChildrenCache(this);
            // The section collection is built over the document's own DocumentElements, so
            // sections are not held in a separate list.
            this.sections = new SectionCollection(this.DocumentElements);

            this.styleRepository = new StyleCollection(this);
            // The subscription happens before the theme and default style definitions are set up,
            // so changes to the repository made after this point reach the handler.
            this.styleRepository.CollectionChanged += this.StyleRepository_CollectionChanged;

            this.Theme = new Theme("Office Theme");
            this.AddStyleDefinitions();
            this.EnsureDocumentDefaultValues();

            this.history = new DocumentHistory(this);
            this.FlowModePadding = DocumentDefaultSettings.FLOW_MODE_PAGE_MARGIN;

            this.HyperlinkNavigationMode = HyperlinkNavigationMode.CtrlClick;
            this.HyperlinkToolTipFormatString = RichTextEditor.LocalizationManager.GetString("Documents_RadRichTextBox_HyperlinkToolTipFormatString");
            // The content-changed interval starts at defaultContentChangedInterval, read as
            // milliseconds.
            this.documentContentChangedInterval = TimeSpan.FromMilliseconds(defaultContentChangedInterval);
            this.bookmarksCache = new Dictionary<string, BookmarkRangeStart>();
            this.revisionsCache = new RevisionCollection(this);
            this.notesCache = new NotesCache(this);
            this.Lists = new List<ListSerializationData>();
            this.Styles = new List<StyleDefinition>();

            this.Captions = new List<CaptionDefinition>();

            this.mailMergeDataSource = new MailMergeDataSource();
            // Changing the current mail-merge record triggers a refresh of the headers and footers
            // (see MailMergeDataSource_CurrentItemChanged).
            this.mailMergeDataSource.CurrentItemChanged += this.MailMergeDataSource_CurrentItemChanged;
            this.ProtectionSettings = new DocumentProtectionSettings();
            // Any property change on the protection settings is forwarded to
            // OnProtectionSettingsChanged.
            this.ProtectionSettings.PropertyChanged += this.ProtectionSettings_PropertyChanged;
            this.documentVariables = new DocumentVariableCollection(this);
            this.DocumentVariableList = new List<DocumentVariableInfo>();

            this.InitializeCaptionDefinitions();

            this.BibliographicSources = new NotifiableCollection<BibliographicSource>();
            this.AddBibliographicReferenceStyles();

            this.CodeFormatter = new CodeFormatter();

            // The internal editor ignores document protection and read-only ranges, so edits the
            // document makes through it are not blocked by its own protection settings.
            this.documentEditor = new RadDocumentEditor(this);
            this.documentEditor.RespectDocumentProtection = false;
            this.documentEditor.RespectReadOnlyRanges = false;
        }

        /// <summary>
        /// The property name in the event args is not checked, so every change to any protection
        /// property raises OnProtectionSettingsChanged.
        /// </summary>
        private void ProtectionSettings_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.OnProtectionSettingsChanged();
        }

        /// <summary>
        /// Each time the current mail-merge record changes, every section is told its headers and
        /// footers changed, so they are processed again for the new record.
        /// </summary>
        private void MailMergeDataSource_CurrentItemChanged(object sender, EventArgs e)
        {
            foreach (Section section in this.Sections)
            {
                section.DoOnHeadersFootersChanged();
            }
        }


        /// <summary>
        /// Measures all children of the current document with the specified constraint size.
        /// </summary>
        /// <param name="measureSize"></param>
        public void Measure(SizeF measureSize)
        {
            // The measuring flag is true only while this call runs; the finally block resets it
            // even if layout throws.
            this.measuring = true;
            try
            {
                // Measuring holds the children cache's SyncRoot, so other code that locks the same
                // object cannot change the cache during layout.
                lock (this.cache.SyncRoot)
                {
                    // Whether layout boxes existed before this call decides if this is the first
                    // measure. If this call created them, spans with identical styles are merged.
                    // The document is then measured again, because merging changes the inlines the
                    // boxes were built from, and the caret is reset so it does not point at
                    // replaced boxes.
                    bool createdLayoutBoxes = this.documentLayoutBox.AreLayoutBoxesCreatedFromContent;
                    this.documentLayoutBox.Measure(measureSize);
                    if (!createdLayoutBoxes)
                    {
                        this.MergeSpansWithSameStyles();
                        this.documentLayoutBox.Measure(measureSize);
                        this.CaretPosition.Reset();
                    }
                }
            }
            finally
            {
                this.measuring = false;
            }
        }

        /// <summary>
        /// Arranges all children of the current document into the specified bounds.
        /// </summary>
        /// <param name="arrangeRect"></param>
        public void Arrange(RectangleF arrangeRect)
        {
            // Arrange only forwards the bounds to the root layout box; it does not measure.
            this.documentLayoutBox.Arrange(arrangeRect);
        }

        public void UpdateLayout()
        {
            this.DocumentLayoutBox.UpdateLayout();
        }

        /// <summary>
        /// Applies the updateSpan delegate to the text at the caret or in the selection. With an
        /// empty selection it formats the whole word around the caret, or only the paragraph mark
        /// when the caret sits at a word start at paragraph end. With a selection it first updates
        /// the paragraph-mark properties of each paragraph in each range, then splits spans at the
        /// range edges through CreateNewSpan. All changes happen inside a single structure change.
        /// </summary>
        internal void UpdateSelectedSpansStylePublicSubstitute(UpdateDocumentElementDelegate<Span> updateSpan)
        {
            this.ClearStackIfDirectChange(false);
            InlineLayoutBox wordStartBox = null;
            InlineLayoutBox wordEndBox = null;
            if (this.Selection.IsEmpty)
            {
                InlineLayoutBox currentInlineBox = this.CaretPosition.GetCurrentInlineBox();
                if (currentInlineBox == null)
                {
                    return;
                }
                // A formatting-symbol box, such as a paragraph mark, counts as a word of its own;
                // otherwise the word's first and last boxes are searched.
                if (currentInlineBox is FormattingSymbolLayoutBox)
                {
                    wordStartBox = currentInlineBox;
                    wordEndBox = currentInlineBox;
                }
                else
                {
                    wordStartBox = DocumentPosition.FindFirstBoxForWord(currentInlineBox);
                    wordEndBox = DocumentPosition.FindLastBoxForWord(currentInlineBox);
                }
                // Offset 0 in the word's first box means the caret is before the word, so there is
                // no word to format. The only exception is paragraph end, where the span at the
                // caret is updated. Its properties are also copied to the paragraph mark unless
                // the paragraph is in a list.
                if (currentInlineBox == wordStartBox && this.CaretPosition.GetCurrentPositionInSpan() == 0)
                {
                    if (!DocumentPosition.IsAtParagraphEnd(this.CaretPosition))
                    {
                        return;
                    }
                    this.BeginStructureChange();
                    Span span = currentInlineBox.AssociatedDocumentElement as Span;
                    if (span != null)
                    {
                        updateSpan(span);
                        Paragraph paragraph = this.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;
                        if (paragraph.IsInList == false)
                        {
                            paragraph.ParagraphProperties.CopyParagraphSymbolProperties(span.Properties);
                        }
                    }
                    this.EndStructureChange(false);
                    return;
                }
                this.BeginStructureChange();
                // Merging long words can remove boxes. If the end box was removed, the merged
                // start box now covers the word, so it becomes the end box as well.
                wordStartBox.DocumentCollection.MergeLongWordsFromBox(wordStartBox, wordStartBox.AssociatedDocumentElement);
                if (wordEndBox.IsRemoved)
                {
                    wordEndBox = wordStartBox;
                }
                // The range runs from offset 0 of the first box to the full text length of the
                // last box, so the entire word gets the new formatting.
                this.CreateNewSpan(updateSpan, wordStartBox, 0, wordEndBox, wordEndBox.Text.Length);
                this.EndStructureChange(false);
                return;
            }
            else
            {
                this.BeginStructureChange();
                foreach (SelectionRange selectionRange in this.Selection.Ranges)
                {
                    // Empty ranges are skipped; only ranges with content are formatted.
                    if (selectionRange.IsEmpty)
                    {
                        continue;
                    }
                    DocumentPosition startPosition = selectionRange.StartPosition;
                    DocumentPosition endPosition = selectionRange.EndPosition;
                    DocumentPosition firstDocumentPosition = new DocumentPosition(startPosition);
                    DocumentPosition lastDocumentPosition = new DocumentPosition(endPosition);
                    // When a range selects a whole element, the positions are widened from the
                    // element's start to one step past its end, so the element itself is included.
                    if (selectionRange.SelectedElement != null)
                    {
                        firstDocumentPosition.MoveToStartOfDocumentElement(selectionRange.SelectedElement);
                        lastDocumentPosition.MoveToEndOfDocumentElement(selectionRange.SelectedElement);
                        lastDocumentPosition.MoveToNext();
                    }
                    Paragraph lastUsedParagraph = null;
                    // handle the paragraph symbol differently. The CreateNewSpan method does not update the paragraph properties.
                    firstDocumentPosition.MoveToLastPositionInParagraph();
                    // Each pass jumps from one paragraph's last position to the next one's.
                    // Because of lastUsedParagraph, each paragraph mark is processed once even if
                    // it is reached twice.
                    while (firstDocumentPosition < lastDocumentPosition)
                    {
                        SpanLayoutBox currentSpanBox = firstDocumentPosition.GetCurrentSpanBox();
                        if (currentSpanBox != null && currentSpanBox.IsParagraphSymbol)
                        {
                            Paragraph paragraph = (Paragraph)currentSpanBox.AssociatedSpan.Parent;
                            if (paragraph != null && lastUsedParagraph != paragraph)
                            {
                                Span span = new Span();
                                SpanProperties paragraphSymbolProperties = paragraph.ParagraphProperties.ParagraphSymbolProperties;
                                // The delegate runs on a blank span so that only the properties it
                                // sets are captured. If it set a font size locally, it runs again
                                // on a span that starts with the paragraph mark's current size. A
                                // delegate that derives the size from the current value then
                                // starts from the mark's real size.
                                updateSpan(span);
                                if (span.SpanProperties.fontSizeProperty.ValueSource == RadValueSource.Local)
                                {
                                    span = new Span();
                                    span.FontSize = paragraphSymbolProperties.FontSize;
                                    updateSpan(span);
                                }
                                // When the delegate left no properties set, the paragraph mark
                                // loses all its span properties and its style name, instead of
                                // being merged.
                                if (span.Properties.IsEmpty)
                                {
                                    paragraphSymbolProperties.ClearProperties();
                                    paragraphSymbolProperties.StyleName = null;
                                }
                                else
                                {
                                    paragraph.ParagraphProperties.CopyParagraphSymbolProperties(span.Properties);
                                }
                            }
                            lastUsedParagraph = paragraph;
                        }
                        DocumentPosition prevPosition = new DocumentPosition(firstDocumentPosition);
                        firstDocumentPosition.MoveToNext();
                        firstDocumentPosition.MoveToLastPositionInParagraph();
                        // If moving does not advance the position, as at the document's end, the
                        // loop stops; without this check it would never end.
                        if (prevPosition == firstDocumentPosition)
                        {
                            break;
                        }
                    }
                    // Both positions are anchored to the next formatting symbol before the spans
                    // are split, and each anchor is removed once CreateNewSpan has finished.
                    startPosition.AnchorToNextFormattingSymbol();
                    endPosition.AnchorToNextFormattingSymbol();
                    wordStartBox = startPosition.GetCurrentInlineBox();
                    wordStartBox.DocumentCollection.MergeLongWordsFromBox(wordStartBox, wordStartBox.AssociatedDocumentElement);
                    wordEndBox = endPosition.GetCurrentInlineBox();
                    // The start and end offsets are measured within their own spans, so a range
                    // can begin and end partway through a span.
                    int startPositionInBox = startPosition.GetCurrentPositionInSpan();
                    int endPositionInBox = endPosition.GetCurrentPositionInSpan();
                    this.CreateNewSpan(updateSpan, wordStartBox, startPositionInBox, wordEndBox, endPositionInBox);
                    startPosition.RemoveAnchorFromNextFormattingSymbol();
                    endPosition.RemoveAnchorFromNextFormattingSymbol();
                }
                this.EndStructureChange(false);
            }
        }

        /// <summary>
        /// The hit test starts from the root layout box, so a point is resolved against the whole
        /// document.
        /// </summary>
        public LayoutBox GetLayoutBoxByPosition(PointF position)
        {
            return this.GetLayoutBoxByPosition(position, this.documentLayoutBox);
        }

        public BibliographicSource GetBibliographicSource(string tagName)
        {
            // The string comparison is exact and case-sensitive. The first matching source is
            // returned, or null if no Tag matches.
            return this.BibliographicSources.Where(source => source.Tag == tagName).FirstOrDefault();
        }

        /// <summary>
        /// A new statistics object is built from the document on every call.
        /// </summary>
        public DocumentStatisticsInfo GetStatisticsInfo()
        {
            return new DocumentStatisticsInfo(this);
        }

        internal void InsertPublicSubstitute(string text, StyleDefinition style)
        {
            this.ClearStackIfDirectChange(false);
            this.InsertInternal(text, style, this.CaretPosition);
        }

        /// <summary>
        /// Inserts text at the given position with the formatting of the given style. The style is
        /// copied and its BasedOn cleared on the copy, so the caller's style is not changed and
        /// only the style's own values reach the new span.
        /// </summary>
        private void InsertInternal(string text, Telerik.WinForms.Documents.Model.Styles.StyleDefinition style, DocumentPosition position)
        {
            this.ClearStackIfDirectChange(false);
            style = new Telerik.WinForms.Documents.Model.Styles.StyleDefinition(style);
            style.BasedOn = null;
            Span span = new Span();
            span.CopyPropertiesFromStyle(style);
            this.BeginStructureChange();
            // Hyperlink formatting is kept at offset 0 only when the caret's span belongs to the
            // same hyperlink (same URL and target) and has a previous sibling. Otherwise the link
            // style is removed, so text typed just before a link does not become part of it.
            if (position.GetCurrentPositionInSpan() == 0 && span.IsHyperlinkInternal)
            {
                SpanLayoutBox currentBox = position.GetCurrentInlineBox() as SpanLayoutBox;
                SpanLayoutBox previous = DocumentStructureCollection.GetPreviousSiblingForDocumentElement(position.GetCurrentInlineBox(), position.GetCurrentParagraphBox().AssociatedParagraph) as SpanLayoutBox;
                if (currentBox == null || currentBox.AssociatedSpan == null
                    || !currentBox.AssociatedSpan.IsHyperlinkInternal || currentBox.AssociatedSpan.URLInternal != span.URLInternal 
                    || currentBox.AssociatedSpan.TargetInternal != span.TargetInternal || previous == null)
                {
                    span.RemoveHyperlinkStyle();
                }
            }

            this.InsertInernal(text, span, position, true);
            this.EndStructureChange(true);
        }

        /// <summary>
        /// A single inline is wrapped in a fragment so it goes through the same style and list
        /// import as fragment insertion.
        /// </summary>
        internal void InsertInlinePublicSubstitute(Inline inline)
        {
            this.ClearStackIfDirectChange(false);
            DocumentFragment fragment = new DocumentFragment();
            fragment.Add(inline);
            this.InsertFragmentPublicSubstitute(fragment);
        }

        /// <summary>
        /// Inserts a fragment at the caret after importing its list styles and then its style
        /// definitions. The id map on ListManager is created here for FixListStyles to fill and is
        /// set back to null when insertion ends.
        /// </summary>
        internal void InsertFragmentPublicSubstitute(DocumentFragment fragment)
        {
            this.ClearStackIfDirectChange(false);

            this.ListManager.UsedDocumentListIdToNewDocumentListIds = new Dictionary<int, int>();
            this.FixListStyles(fragment);
            this.FixStyleDefinitions(fragment);
            this.ClearStackIfDirectChange(false);
            this.BeginStructureChange();
            this.InsertFragmentInternal(this.CaretPosition, fragment);
            this.EndStructureChange(true);
            // The caret is placed again at its current box and offset, so its position matches the
            // content after insertion.
            this.CaretPosition.MoveToInline(this.CaretPosition.GetCurrentInlineBox(), this.CaretPosition.GetCurrentPositionInSpan(), true);
            this.ListManager.UsedDocumentListIdToNewDocumentListIds = null;
        }

        /// <summary>
        /// Only fragment styles whose names are missing from the repository are added, as copies;
        /// where a name already exists, the document's definition wins. The additions are batched
        /// between BeginStylesUpdate and EndStylesUpdate.
        /// </summary>
        internal void FixStyleDefinitions(DocumentFragment fragment)
        {
            this.BeginStylesUpdate();
            foreach (StyleDefinition fragmentStyle in fragment.Styles.Values)
            {
                StyleDefinition existingStyleWithName = this.StyleRepository.GetValueOrNull(fragmentStyle.Name, /* supressException */ true);
                if (existingStyleWithName == null)
                {
                    this.StyleRepository.Add(new StyleDefinition(fragmentStyle));
                }
            }
            this.EndStylesUpdate();
        }

        /// <summary>
        /// Works in three passes. It adds missing numbering styles, then creates lists for the
        /// fragment's lists, then points numbering styles at any remapped list ids.
        /// UsedDocumentListIdToNewDocumentListIds must already exist, since the second pass adds to
        /// it.
        /// </summary>
        internal void FixListStyles(DocumentFragment fragment)
        {
            foreach (StyleDefinition fragmentListStyle in fragment.NumberingStyles.Values)
            {
                StyleDefinition existingListStyletWithName = this.StyleRepository.GetValueOrNull(fragmentListStyle.Name, /* supressException */ true);
                if (existingListStyletWithName == null)
                {
                    this.StyleRepository.Add(new StyleDefinition(fragmentListStyle));
                }
            }
            foreach (DocumentList fragmentList in fragment.DocumentLists.Values)
            {
                ListStyle fragmentListStyle = fragment.ListStyles[fragmentList.StyleId];
                // A list marked NewListOnInsert always gets a new list with a copy of its style,
                // and the old-to-new id pair is recorded. For example, fragment list 5 might map
                // to a new id 12.
                if (fragmentList.NewListOnInsert)
                {
                    ListStyle newListStyle = new ListStyle(fragmentListStyle.ID, fragmentListStyle);
                    DocumentList newList = new DocumentList(newListStyle, this, null, true);
                    this.ListManager.UsedDocumentListIdToNewDocumentListIds.Add(fragmentList.ID, newList.ID);
                }
                else if (!this.DocumentLists.ContainsKey(fragmentList.ID) || (this.DocumentLists.ContainsKey(fragmentList.ID) && !this.DocumentLists[fragmentList.ID].Style.Equals(fragmentList.Style)))
                {
                    // A list without NewListOnInsert keeps its id. A DocumentList is built under
                    // that id only when the document has no list with it, or has one whose style
                    // is different.
                    new DocumentList(new ListStyle(fragmentListStyle.ID, fragmentListStyle), this, fragmentList.ID);
                }
            }
            // This pass runs after the id map is filled. A numbering style whose ListId was
            // remapped is changed to the new id; in the example above, ListId 5 becomes 12.
            foreach (StyleDefinition fragmentListStyle in fragment.NumberingStyles.Values)
            {
                StyleDefinition existingListStyletWithName = this.StyleRepository.GetValueOrNull(fragmentListStyle.Name, /* supressException */ true);
                if (existingListStyletWithName != null && this.ListManager.UsedDocumentListIdToNewDocumentListIds.ContainsKey(existingListStyletWithName.ParagraphProperties.ListId))
                {
                    existingListStyletWithName.ParagraphProperties.ListId = this.ListManager.UsedDocumentListIdToNewDocumentListIds[existingListStyletWithName.ParagraphProperties.ListId];
                }
            }
        }

        /// <summary>
        /// Deletes the previous or next element at the caret, depending on deletePrevious, as one
        /// structure change.
        /// </summary>
        internal void DeletePublicSubstitute(bool deletePrevious)
        {
            this.ClearStackIfDirectChange(false);
            this.BeginStructureChange();
            this.DeleteInternal(deletePrevious);
            this.EndStructureChange(true);
        }

        internal void DeleteRangePublicSubstitute(SelectionRange range)
        {
            this.ClearStackIfDirectChange(false);
            this.BeginStructureChange();
            this.DeleteRangeInternal(range);
            this.EndStructureChange(true);
        }

        /// <summary>
        /// Builds a temporary selection between the two positions and deletes each of its ranges
        /// through the range overload, so each range is its own structure change. If the last range
        /// has a parent range, that parent's start and end positions are unsubscribed from document
        /// change events first.
        /// </summary>
        internal void DeleteRangePublicSubstitute(DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            DocumentSelection selectionFromRange = new DocumentSelection(this);
            selectionFromRange.AddSelectionStart(fromPosition);
            selectionFromRange.AddSelectionEnd(toPosition);
            if (selectionFromRange.Ranges.Last != null && selectionFromRange.Ranges.Last.ParentRange != null)
            {
                selectionFromRange.Ranges.Last.ParentRange.StartPosition.UnsubscribeFromDocumentChangeEvents();
                selectionFromRange.Ranges.Last.ParentRange.EndPosition.UnsubscribeFromDocumentChangeEvents();
            }

            // A copy of the ranges is sorted in descending order, so the ranges nearer the end are
            // deleted first and the positions of earlier ranges are not shifted by deletions after
            // them.
            System.Collections.Generic.IEnumerator<SelectionRange> selectionRangeEnumerator = selectionFromRange.Ranges.GetCopy().SortDescending().GetEnumerator();
            try
            {
                while (selectionRangeEnumerator.MoveNext())
                {
                    SelectionRange selectionRange = selectionRangeEnumerator.Current;
                    this.DeleteRangePublicSubstitute(selectionRange);
                }
            }
            finally
            {
                if (selectionRangeEnumerator != null)
                    selectionRangeEnumerator.Dispose();
            }
        }

        /// <summary>
        /// Finds the inline whose formatting the caret reflects. Annotation markers are skipped,
        /// first backward and, if none is found, forward, and the span reached is returned. For a
        /// span box at offset 0, when the selection is empty or ends at the caret, the previous
        /// span sibling (again skipping markers) is used, so formatting comes from the text just
        /// before the caret.
        /// </summary>
        private Inline GetCaretInline()
        {
            InlineLayoutBox currentInlineBox = this.CaretPosition.GetCurrentInlineBox();
            if (currentInlineBox is AnnotationMarkerLayoutBox)
            {
                for (; (currentInlineBox is AnnotationMarkerLayoutBox); currentInlineBox = (InlineLayoutBox)DocumentStructureCollection.GetPreviousSiblingForDocumentElement(currentInlineBox, currentInlineBox.Parent.AssociatedDocumentElement))
                {
                }
                if (currentInlineBox == null)
                {
                    currentInlineBox = this.CaretPosition.GetCurrentInlineBox();
                    for (; (currentInlineBox is AnnotationMarkerLayoutBox); currentInlineBox = (InlineLayoutBox)DocumentStructureCollection.GetNextSiblingForDocumentElement(currentInlineBox, currentInlineBox.Parent.AssociatedDocumentElement))
                    {
                    }
                }

                if (currentInlineBox is SpanLayoutBox)
                    return currentInlineBox.AssociatedInline;
            }

            // When the caret box is not a span, such as an inline object, its own inline is
            // returned without looking at siblings.
            SpanLayoutBox spanBox = currentInlineBox as SpanLayoutBox;
            if (spanBox == null)
            {
                InlineLayoutBox box = this.CaretPosition.GetCurrentInlineBox();
                return box.AssociatedInline;
            }
            Span resultSpan = (Span)spanBox.AssociatedDocumentElement;
            if (this.Selection.IsEmpty || this.Selection.Ranges.Last.EndPosition == this.CaretPosition)
            {
                if (this.CaretPosition.GetCurrentPositionInSpan() == 0)
                {
                    DocumentElement parent = spanBox.Parent.AssociatedDocumentElement;
                    InlineLayoutBox sibling = DocumentStructureCollection.GetPreviousSiblingForDocumentElement(spanBox, parent) as InlineLayoutBox;
                    while (sibling is AnnotationMarkerLayoutBox)
                    {
                        sibling = (InlineLayoutBox)DocumentStructureCollection.GetPreviousSiblingForDocumentElement(sibling, parent);
                    }
                    if (sibling != null && sibling is SpanLayoutBox)
                        resultSpan = (Span)sibling.AssociatedDocumentElement;
                }

            }
            return resultSpan;
        }

        /// <summary>
        /// The stored name replaces CurrentStyleName in the result of
        /// GetCurrentSpanStyleSingleInline until it is set again; null turns this off.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void SetCurrentEditingSpanStyleName(string styleName)
        {
            this.currentEditingStyleName = styleName;
        }

        /// <summary>
        /// Reports the formatting at the caret or across the selection. The document is measured
        /// and arranged first because the answer depends on layout boxes. If every range starts and
        /// ends in the same inline, the single-inline path is used; otherwise properties are
        /// compared across all selected spans.
        /// </summary>
        internal Span GetCurrentSpanStyle()
        {
            this.EnsureDocumentMeasuredAndArranged();
            bool noMultipleInlinesSelected;
            if (this.Selection.IsEmpty)
            {
                noMultipleInlinesSelected = true;
            }
            else
            {
                noMultipleInlinesSelected = true;
                System.Collections.Generic.IEnumerator<SelectionRange> selectionRangeEnumerator = this.Selection.Ranges.GetEnumerator();
                try
                {
                    while (selectionRangeEnumerator.MoveNext())
                    {
                        SelectionRange selectionRange = selectionRangeEnumerator.Current;
                        noMultipleInlinesSelected &= selectionRange.StartPosition.GetCurrentInline() == selectionRange.EndPosition.GetCurrentInline();
                    }
                }
                finally
                {
                    if (selectionRangeEnumerator != null)
                        selectionRangeEnumerator.Dispose();
                }
            }

            if (noMultipleInlinesSelected)
            {
                return this.GetCurrentSpanStyleSingleInline();
            }
            else
            {
                return this.GetCurrentSpanStyleMultipleInlines();
            }
        }

        /// <summary>
        /// Returns a copy of the caret span (a blank span if there is none) whose Style reflects
        /// its effective formatting. In an empty paragraph or on a break, the paragraph mark's
        /// properties and style name are used, since no text span carries them.
        /// </summary>
        private Span GetCurrentSpanStyleSingleInline()
        {
            Span caretSpan = this.GetCaretInline() as Span;
            if (caretSpan == null)
            {
                caretSpan = new Span();
            }
            Span responseSpan = caretSpan;
            Span result = new Span(responseSpan);
            Paragraph paragraph = responseSpan.Parent as Paragraph;
            Telerik.WinForms.Documents.Model.Styles.StyleDefinition styleDefinition;
            if (paragraph != null)
            {
                if (paragraph.IsEmpty || responseSpan is Break)
                {
                    styleDefinition = new Telerik.WinForms.Documents.Model.Styles.StyleDefinition(responseSpan);
                    styleDefinition.SpanProperties.CopyAllPropertiesFrom(
                        paragraph.ParagraphProperties.ParagraphSymbolProperties,
                        null);
                    styleDefinition.CurrentStyleName = paragraph.ParagraphProperties.ParagraphSymbolProperties.StyleName;
                    result.Properties.CopyPropertiesFrom(paragraph.ParagraphProperties.ParagraphSymbolProperties);
                }
                else
                {
                    styleDefinition = responseSpan.ExtractStyleFromProperties();
                }
            }
            else
            {
                styleDefinition = responseSpan.ExtractStyleFromProperties();
            }
            result.Style = styleDefinition;

            if (this.currentEditingStyleName != null)
            {
                result.Style.CurrentStyleName = this.currentEditingStyleName;
            }

            // At the start of a hyperlink range, or just after a hyperlink range end, the style
            // and hyperlink formatting are removed, so text typed at the link's edge is not a
            // link.
            DocumentPosition position = this.CaretPosition;
            if (position.GetCurrentPositionInSpan() == 0 && position.GetCurrentInline() is HyperlinkRangeStart)
            {
                result.Style = null;
                result.RemoveHyperlinkStyle();
            }
            InlineLayoutBox previousBox = position.GetPreviousInlineBox();
            if (previousBox != null && previousBox.AssociatedInline is HyperlinkRangeEnd)
            {
                result.Style = null;
                result.RemoveHyperlinkStyle();
            }
            // This is the same rule as in InsertInternal: at offset 0, the hyperlink formatting is
            // kept only when the caret's span is in the same hyperlink and has a previous sibling.
            if (position.GetCurrentPositionInSpan() == 0 && result.IsHyperlinkInternal)
            {
                SpanLayoutBox currentBox = position.GetCurrentInlineBox() as SpanLayoutBox;
                SpanLayoutBox previous = DocumentStructureCollection.GetPreviousSiblingForDocumentElement(position.GetCurrentInlineBox(), position.GetCurrentParagraphBox().AssociatedParagraph) as SpanLayoutBox;
                if (currentBox == null || currentBox.AssociatedSpan == null
                    || !currentBox.AssociatedSpan.IsHyperlinkInternal || currentBox.AssociatedSpan.URLInternal != result.URLInternal
                    || currentBox.AssociatedSpan.TargetInternal != result.TargetInternal || previous == null)
                {
                    result.RemoveHyperlinkStyle();
                }
            }

            return result;
        }

        /// <summary>
        /// Finds the properties that all selected spans share. A property's first value is
        /// recorded, and a later value that differs marks it as mixed. Values differ when only one
        /// is null, or when they are not Equal and not close doubles. For example, font sizes 12
        /// and 14 differ, while 12 and a nearly equal double do not. Mixed properties are cleared
        /// in the result and shared ones are set.
        /// </summary>
        private Span GetCurrentSpanStyleMultipleInlines()
        {
            DocumentSelection selection = this.Selection;
            int rangeCounter = 0;
            bool isOverload = false;
            Span result = new Span();
            Dictionary<Telerik.WinForms.Documents.Model.Styles.IStylePropertyDefinition, object> foundDefinitions = new Dictionary<Telerik.WinForms.Documents.Model.Styles.IStylePropertyDefinition, object>();
            HashSet<Telerik.WinForms.Documents.Model.Styles.IStylePropertyDefinition> definitionsWithDifferentValues = new HashSet<Telerik.WinForms.Documents.Model.Styles.IStylePropertyDefinition>();
            Span lastSpan = null;

            foreach (InlineLayoutBox selectedBox in selection.GetSelectedBoxes())
            {
                rangeCounter++;
                // After 1000 boxes the scan stops. Every property of the result is then cleared,
                // so a large selection reports no common formatting.
                if (rangeCounter > 1000)
                {
                    isOverload = true;
                    break;
                }
                Span span = selectedBox.AssociatedDocumentElement as Span;
                // Consecutive boxes of the same span are compared once, because a span can be laid
                // out in several boxes.
                if (span != null && (object)span != (object)lastSpan)
                {
                    foreach (Telerik.WinForms.Documents.Model.Styles.StylePropertyBase styleProperty in span.Properties.StyleProperties)
                    {
                        Telerik.WinForms.Documents.Model.Styles.IStylePropertyDefinition definition = styleProperty.PropertyDefinition;
                        if (!definitionsWithDifferentValues.Contains(definition))
                        {
                            object value = styleProperty.GetValueAsObject(null);
                            object foundValue;
                            if (foundDefinitions.TryGetValue(definition, out foundValue))
                            {
                                bool flag = false;
                                if (foundValue == null ^ value == null)
                                {
                                    flag = true;
                                }
                                if (!flag && foundValue != null && (!foundValue.Equals(value) && (!(foundValue is double) || !DoubleUtil.AreClose((double)foundValue, (double)value))))
                                {
                                    flag = true;
                                }
                                if (flag)
                                {
                                    definitionsWithDifferentValues.Add(definition);
                                }
                            }
                            else
                            {
                                foundDefinitions.Add(definition, value);
                            }
                        }
                    }
                }
                lastSpan = span;
            }
            // When no selected box belonged to a span, the blank result span is returned
            // unchanged.
            if (foundDefinitions.Count > 0)
            {
                foreach (Telerik.WinForms.Documents.Model.Styles.StylePropertyBase property in result.Properties.StyleProperties)
                {
                    if (!isOverload && !definitionsWithDifferentValues.Contains(property.PropertyDefinition))
                    {
                        // at this point the foundDefinitions contains a value for each property that the Span has.
                        property.SetValue(foundDefinitions[property.PropertyDefinition]);
                    }
                    else
                    {
                        property.ClearValue();
                    }
                }
            }
            return result;
        }
    }
}
