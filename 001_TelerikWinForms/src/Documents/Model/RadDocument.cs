namespace Telerik.WinForms.Documents.Model
{
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinForms.Documents.Cache;
    using Telerik.WinForms.Documents.History;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Lists;
    using Telerik.WinForms.Documents.Model.BibliographicReferences;
    using Telerik.WinForms.Documents.Model.Notes;
    using Telerik.WinForms.Documents.Model.Revisions;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.Selection;
    using Telerik.WinForms.Documents.Utils;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Text.RegularExpressions;
    using System.Windows.Markup;

    /// <summary>
    /// Represents the main document model class representing a word-processing document.
    /// </summary>
    [ContentProperty("Sections")]
    public partial class RadDocument : DocumentElement, ISupportShouldSerialize, ISupportInitialize, INotifyPropertyChanged
    {
        private PageLayoutSettings pageLayoutSettings;



        private Telerik.WinForms.Documents.Layout.DocumentLayoutBox documentLayoutBox;
        private SectionCollection sections;
        private DocumentPosition caretPosition;
        private DocumentSelection documentSelection;
        private DocumentLayoutMode layoutMode;
        private DocumentHistory history;
        private TimeSpan documentContentChangedInterval = TimeSpan.FromMilliseconds(defaultContentChangedInterval);
        private DelayedExecution contentChangedExecutor;
        private int suspendLayoutCount;
        private int suspendedCurrentSpanStyleUpdateCount;
        private int structureChangeInProgressCount;
        private int commandsInProgressCount;
        private int modifyingDocumentCounter;
        private bool isPagenationSuspended;
        private Padding flowModePadding;
        private bool presentationChangeSuspended;
        private bool isUpdatingHeaderFooters;
        private DocumentProtectionSettings protectionSettings;
        private readonly RadDocumentChildrenCache cache;
        private readonly RevisionCollection revisionsCache;
        private string selectedBibliographicStyleName;
        private BibliographicReferenceStyleBase selectedBibliographicStyle;
        private DocumentVariableCollection documentVariables;
        private FieldDisplayMode fieldsDisplayMode;
        private RadDocument mainDocument;
        internal object spellCheckSynchRoot = new object();
        private Dictionary<string, BookmarkRangeStart> bookmarksCache;
        private NotesCache notesCache;
        private LineBreakingRuleLanguage lineBreakingRuleLanguage;
        private bool isStrictLineBreakingRuleEnabled;
        private LineBreakingRule noLineBreaksBeforeRule;
        private LineBreakingRule noLineBreaksAfterRule;

        private bool isInitializing;
        private bool shouldUseMainDocumentStyleProperties;
        private bool measuring;

        private bool hasDifferentEvenAndOddHeadersFooters;
        private readonly DocumentProperties properties;
        private StyleCollection styleRepository;
        private int stylesUpdateSuspended;
        private int suspendInvalidatePermissions;
        private readonly RadDocumentEditor documentEditor;
        private string currentEditingStyleName;
        private HashSet<string> generatedUnusedBookmarkNames = new HashSet<string>();
        private Telerik.WinForms.Documents.Lists.ListManager listManager;
        private bool isInHeaderFooterEditMode;
        private readonly MailMergeDataSource mailMergeDataSource;



        /// <summary>
        /// Occurs when the content of the document is changed.
        /// </summary>
        public event EventHandler ContentChanged;


        /// <summary>
        /// Occurs when the document selection has been changed.
        /// </summary>
        public event EventHandler SelectionChanged;

        /// <summary>
        /// Occurs when the bibliographic references have been modified.
        /// </summary>
        public event EventHandler BibliographicReferencesChanged;

        /// <summary>
        /// Occurs after the document has been fully layouted.
        /// </summary>
        public event EventHandler Layouted;

        /// <summary>
        /// Occurs when a document command is about to get executed.
        /// </summary>
        public event EventHandler<DocumentCommandExecutingEventArgs> DocumentCommandExecuting;

        /// <summary>
        /// Occurs after a document command has been executed.
        /// </summary>
        public event EventHandler<DocumentCommandExecutedEventArgs> DocumentCommandExecuted;

        /// <summary>
        /// Occurs when an error has been thrown during the execution of a document command.
        /// </summary>
        public event EventHandler<DocumentCommandErrorEventArgs> DocumentCommandError;







        /// <summary>
        /// Occurs when the <see cref="MailMergeDataSource"/> has been changed.
        /// </summary>
        public event EventHandler MailMergeDataSourceChanged;


        /// <summary>
        /// Inserts the specified string at the current caret position. This method is deprecated.
        /// </summary>
        /// <param name="text">The text.</param>
        /// <param name="selectedSpanStyle">The <see cref="Span"/> whose local properties provide the style of the inserted text.</param>
        [Obsolete("Use Insert(string text, StyleDefinition style) of RadDocument.")]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal void InsertAtCaretPosition(string text, Span selectedSpanStyle)
        {
            // Only the span's local properties become the style; properties inherited from its
            // paragraph or style are not carried over.
            this.InsertPublicSubstitute(text, selectedSpanStyle.ExtractStyleFromLocalProperties());
        }

        /// <summary>
        /// Deletes the document element at the specified <see cref="DocumentPosition">document position</see>. This method is obsoleted!
        /// </summary>
        /// <param name="documentPosition">The document position.</param>
        /// <param name="deletePrevious">if set to <c>true</c> the element before the position will be deleted. Otherwise, the element after the position will be deleted.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Delete method of RadDocument.")]
        [Browsable(false)]
        public void DeleteAtDocumentPosition(DocumentPosition documentPosition, bool deletePrevious)
        {
            // The parameter order is swapped here: Delete takes the direction flag first and the
            // position second.
            this.Delete(deletePrevious, documentPosition);
        }

        /// <summary>
        /// Gets or sets a <see cref="SizeF"/> structure defining the page margin setting for this <see cref="RadDocument"/>.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Obsolete("Use Section.PageMargin property of the corresponding document section.")]
        public SizeF PageViewMargin
        {
            // Auto-property with no effect on layout; page margins are read from each Section, so
            // setting this changes nothing shown.
            get;
            set;
        }
        
        /// <summary>
        /// Inserts the specified <see cref="Inline">inline</see> at a specific <see cref="DocumentPosition"/>.
        /// </summary>
        /// <param name="inline">The <see cref="Inline"/> to be inserted.</param>
        /// <param name="position">The <see cref="DocumentPosition"/> where the inline will be inserted.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Obsolete("This method is deprecated.")]
        public void InsertInline(Inline inline, DocumentPosition position)
        {
            // Wrapping a single inline in a fragment lets it go through the same style merging,
            // list fixing and caret handling as a full fragment insertion.
            this.ClearStackIfDirectChange(false);

            DocumentFragment fragment = new DocumentFragment();
            fragment.Add(inline);

            this.InsertFragment(fragment, position);
        }

        /// <summary>
        /// Inserts the specified <see cref="DocumentFragment">fragment</see> at a specific <see cref="DocumentPosition"/>.
        /// </summary>
        /// <param name="fragment">The <see cref="DocumentFragment">fragment</see> to be inserted.</param>
        /// <param name="position">The <see cref="DocumentPosition"/> where the new <see cref="DocumentFragment">Fragment</see> would be inserted.</param>
        [Obsolete("Use RadDocumentEditor.InsertFramgment(DocumentFragment, DocumentPosition) method instead.")]
        public void InsertFragment(DocumentFragment fragment, DocumentPosition position)
        {
            // A fresh map from the fragment's list ids to the ids they receive in this document is
            // created for each call; FixListStyles fills it, and it is cleared again at the end so
            // a later insertion never reuses stale list ids.
            this.ListManager.UsedDocumentListIdToNewDocumentListIds = new Dictionary<int, int>();
            // List styles must be remapped before the fragment's styles are copied and before its
            // content is inserted, otherwise paragraphs in the fragment would still point at list
            // ids from the source document.
            this.FixListStyles(fragment);

            // Style additions are batched between BeginStylesUpdate and EndStylesUpdate so the
            // repository is updated once for all copied styles instead of once per style.
            this.BeginStylesUpdate();

            foreach (var styleDefinition in fragment.Styles.Values)
            {
                // A style is copied only when no style of the same name exists here; on a name
                // clash the document's own definition wins and the fragment's version is dropped,
                // so inserted text takes on the local look.
                var existingStyle = this.styleRepository.GetValueOrNull(styleDefinition.Name, true);
                if (existingStyle == null)
                {
                    // The definition is wrapped in a new StyleDefinition rather than added
                    // directly, so the fragment and the document do not share one style object in
                    // their collections.
                    this.styleRepository.Add(new StyleDefinition(styleDefinition));
                }
            }

            this.EndStylesUpdate();
            // The direct change is handled only after styles are merged and before the structure
            // change opens, so the inserted content is covered by the same history handling as the
            // other obsolete calls.
            this.ClearStackIfDirectChange(false);

            // Insertion runs inside a structure change; EndStructureChange(true) closes it, and
            // the begin and end calls must stay paired or the nesting counter is left raised.
            this.BeginStructureChange();

            this.InsertFragmentInternal(position, fragment);

            this.EndStructureChange(true);

            // The caret is moved after the structure change has ended, because the position's
            // inline box and offset are read from the updated layout; moving earlier could point
            // into boxes that no longer exist.
            this.CaretPosition.MoveToInline(position.GetCurrentInlineBox(), position.GetCurrentPositionInSpan(), true);

            // Resetting the map to null marks that no fragment insertion is in progress; an
            // exception thrown earlier in this method skips this line and leaves the map set.
            this.ListManager.UsedDocumentListIdToNewDocumentListIds = null;
        }

        /// <summary>
        /// Gets or sets the default page layout settings. This property is deprecated.
        /// </summary>
        [Browsable(false)]
        [Obsolete("This property is deprecated. Please use RadDocument.SectionDefaultPageSize instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public PageLayoutSettings DefaultPageLayoutSettings
        {
            get
            {
                // Settings are created lazily on first read and tied to this document, so the
                // getter never returns null unless null was assigned.
                if (pageLayoutSettings == null)
                {
                    pageLayoutSettings = new PageLayoutSettings(this);
                }

                return pageLayoutSettings;
            }

            set
            {
                // Assigning the same instance again returns early, so SetOwnerDocument is not
                // called twice for it.
                if (this.pageLayoutSettings == value)
                {
                    return;
                }

                this.pageLayoutSettings = value;

                // Null may be assigned; the next read then creates fresh default settings.
                if (this.pageLayoutSettings != null)
                {
                    // The new settings are pointed back at this document so their changes apply
                    // here.
                    this.pageLayoutSettings.SetOwnerDocument(this);
                }
            }
        }

        /// <summary>
        /// Updates the selected spans' style.
        /// </summary>
        /// <param name="updateSpan">The update span.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor methods instead.")]
        public void UpdateSelectedSpansStyle(UpdateDocumentElementDelegate<Span> updateSpan)
        {
            this.UpdateSelectedSpansStylePublicSubstitute(updateSpan);
        }

        /// <summary>
        /// Updates the selected paragraphs' style.
        /// </summary>
        /// <param name="updateParagraph">The update paragraph.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor methods instead.")]
        public void UpdateSelectedParagraphsStyle(UpdateDocumentElementDelegate<Paragraph> updateParagraph)
        {
            this.ClearStackIfDirectChange(false);

            if (this.Selection.IsEmpty)
            {
                InlineLayoutBox caretLayoutBox = this.CaretPosition.GetCurrentInlineBox();
                // With an empty selection only the paragraph that owns the caret's inline box is
                // updated; the cast assumes the box's parent is associated with a Paragraph and
                // throws otherwise.
                Paragraph paragraph = (Paragraph)caretLayoutBox.Parent.AssociatedDocumentElement;

                // Each branch wraps its updates in its own structure change, passing false, unlike
                // insertion and deletion, which pass true to EndStructureChange.
                this.BeginStructureChange();
                updateParagraph(paragraph);
                this.EndStructureChange(false);

                // Return early so the caret paragraph is not also handled by the selection loop
                // below, which would yield nothing for an empty selection.
                return;
            }

            this.BeginStructureChange();
            // Every paragraph touched by the selection is updated, including ones only partly
            // selected, all within one structure change so layout refreshes once.
            foreach (var paragraph in this.Selection.GetSelectedParagraphs())
            {
                updateParagraph(paragraph);
            }
            this.EndStructureChange(false);
        }

        /// <summary>
        /// Updates the sections' style.
        /// </summary>
        /// <param name="sections">The sections.</param>
        /// <param name="updateSection">The update section.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor methods instead.")]
        public void UpdateSectionsStyle(IEnumerable<Section> sections, UpdateDocumentElementDelegate<Section> updateSection)
        {
            // The direct change is handled before the structure change opens, matching the order
            // used by the other obsolete update methods.
            this.ClearStackIfDirectChange(false);

            this.BeginStructureChange();
            // An empty sequence still opens and closes a structure change, with no section
            // updated.
            foreach (Section section in sections)
            {
                updateSection(section);
            }
            this.EndStructureChange(false);
        }

        /// <summary>
        /// Updates the selected sections' style.
        /// </summary>
        /// <param name="updateSection">The update section.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor methods instead.")]
        public void UpdateSelectedSectionsStyle(UpdateDocumentElementDelegate<Section> updateSection)
        {
            // Delegates to UpdateSectionsStyle, so the sections come from the current selection at
            // the moment of the call.
            UpdateSectionsStyle(this.GetSelectedSections(), updateSection);
        }

        /// <summary>
        /// Inserts a page break at the caret position.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor methods instead.")]
        public void InsertPageBreak()
        {
            // Page and line breaks are inserted as Break inlines at the caret, with the direct
            // change handled first.
            this.ClearStackIfDirectChange(false);
            this.InsertInlinePublicSubstitute(new Break(BreakType.PageBreak));
        }

        /// <summary>
        /// Inserts a line break at the caret position.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor methods instead.")]
        public void InsertLineBreak()
        {
            this.ClearStackIfDirectChange(false);
            this.InsertInlinePublicSubstitute(new Break(BreakType.LineBreak));
        }

        /// <summary>
        /// Inserts a <see cref="ReadOnlyRangeStart"/> from the specified <see cref="DocumentPosition"/> to the specified <see cref="DocumentPosition"/>.
        /// </summary>
        /// <param name="startPosition">The start <see cref="DocumentPosition"/> for the range to be inserted.</param>
        /// <param name="endPosition">The end <see cref="DocumentPosition"/> for the range to be inserted.</param>
        /// <returns>The <see cref="ReadOnlyRangeStart"/> of the inserted range.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertReadOnlyRange method instead.")]
        public ReadOnlyRangeStart InsertReadOnlyRange(DocumentPosition startPosition, DocumentPosition endPosition)
        {
            // A new start and end pair is created per call; the returned start element identifies
            // the range for DeleteReadOnlyRange later.
            ReadOnlyRangeStart rangeStart = new ReadOnlyRangeStart();
            ReadOnlyRangeEnd rangeEnd = new ReadOnlyRangeEnd();

            this.InsertAnnotationRange(startPosition, endPosition, rangeStart, rangeEnd);

            return rangeStart;
        }

        /// <summary>
        /// Deletes the readonly range defined by the specified <see cref="ReadOnlyRangeStart"/> element.
        /// </summary>
        /// <param name="readOnlyRangeStart">The readonly range start.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.DeleteReadOnlyRange method instead.")]
        public void DeleteReadOnlyRange(ReadOnlyRangeStart readOnlyRangeStart)
        {
            this.DeleteAnnotationRangePublicSubstitute(readOnlyRangeStart);
        }

        /// <summary>
        /// Deletes the range defined by the specified <see cref="CommentRangeStart"/> element.
        /// </summary>
        /// <param name="commentStart">The comment range start.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.DeleteComment method instead.")]
        public void DeleteComment(CommentRangeStart commentStart)
        {
            this.DeleteAnnotationRangePublicSubstitute(commentStart);
        }


        /// <summary>
        /// Inserts a <see cref="Comment"/>.
        /// </summary>
        /// <param name="comment">The comment to be inserted.</param>
        /// <returns>The <see cref="CommentRangeStart"/> of the inserted <see cref="Comment"/>.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertComment method instead.")]
        public CommentRangeStart InsertComment(Comment comment)
        {
            DocumentPosition startPosition;
            DocumentPosition endPosition;
            // Start and end come from the current state, through GetCommentStartEndPosition,
            // before the explicit-position overload is called.
            this.GetCommentStartEndPosition(out startPosition, out endPosition);
            return this.InsertComment(startPosition, endPosition, comment);
        }

        /// <summary>
        /// Inserts a <see cref="Comment"/> from the specified <see cref="DocumentPosition"/> to the specified <see cref="DocumentPosition"/>.
        /// </summary>
        /// <param name="startPosition">The start <see cref="DocumentPosition"/> for the comment to be inserted.</param>
        /// <param name="endPosition">The end <see cref="DocumentPosition"/> for the comment to be inserted.</param>
        /// <param name="comment">The comment to be inserted.</param>
        /// <returns>The <see cref="CommentRangeStart"/> of the inserted <see cref="Comment"/>.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertComment method instead.")]
        public CommentRangeStart InsertComment(DocumentPosition startPosition, DocumentPosition endPosition, Comment comment)
        {
            return this.InsertCommentPublicSubstitute(startPosition, endPosition, comment);
        }

        /// <summary>
        /// Deletes at the specified document position.
        /// </summary>
        /// <param name="deletePrevious">if set to <c>true</c> the element before the position will be deleted. Otherwise, the element after the position will be deleted.</param>
        /// <param name="documentPosition">The <see cref="DocumentPosition"/> of the document element to delete.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.Delete method instead.")]
        public void Delete(bool deletePrevious, DocumentPosition documentPosition)
        {
            // Deletion at a given position uses its own structure change ending with true, while
            // Delete(bool) without a position goes through the caret-based substitute.
            this.ClearStackIfDirectChange(false);

            this.BeginStructureChange();

            this.DeleteInternal(documentPosition, deletePrevious);

            this.EndStructureChange(true);
        }

        /// <summary>
        /// Deletes the element at the caret position.
        /// </summary>
        /// <param name="deletePrevious">if set to <c>true</c> the element before the caret will be deleted. Otherwise, the element after the caret will be deleted.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.Delete method instead.")]
        public void Delete(bool deletePrevious)
        {
            this.DeletePublicSubstitute(deletePrevious);
        }

        /// <summary>
        /// Deletes the document elements from the specified <see cref="DocumentPosition">start position</see> to the specified <see cref="DocumentPosition">end position</see>.
        /// </summary>
        /// <param name="fromPosition">The start <see cref="DocumentPosition"/>.</param>
        /// <param name="toPosition">The end <see cref="DocumentPosition"/>.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.Delete method with appropriate document selection instead.")]
        public void DeleteRange(DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            this.DeleteRangePublicSubstitute(fromPosition, toPosition);
        }

        /// <summary>
        /// Inserts a <see cref="DocumentFragment">document fragment</see> at the caret position.
        /// </summary>
        /// <param name="fragment">The document fragment to insert.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertFragment method instead.")]
        public void InsertFragment(DocumentFragment fragment)
        {
            this.InsertFragmentPublicSubstitute(fragment);
        }

        /// <summary>
        /// Inserts an inline document element at the caret position.
        /// </summary>
        /// <param name="inline">The inline document element to insert.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertInline method instead.")]
        public void InsertInline(Inline inline)
        {
            this.InsertInlinePublicSubstitute(inline);
        }

        /// <summary>
        /// Inserts a <see cref="string"/> at the specified <see cref="DocumentPosition">document position</see>.
        /// </summary>
        /// <param name="text">The text to insert.</param>
        /// <param name="style">The style of the inserted text.</param>
        /// <param name="position">The position in the <see cref="RadDocument"/> at which the text is inserted.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertInline method instead.")]
        public void Insert(string text, StyleDefinition style, DocumentPosition position)
        {
            this.InsertInternal(text, style, position);
        }

        /// <summary>
        /// Inserts a <see cref="string"/> with the specified style at the caret position.
        /// </summary>
        /// <param name="text">The text that will be inserted at the caret position.</param>
        /// <param name="style">The style of the inserted text.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertInline method instead.")]
        public void Insert(string text, StyleDefinition style)
        {
            this.InsertPublicSubstitute(text, style);
        }

        /// <summary>
        /// Inserts a footnote.
        /// </summary>
        [Obsolete("Use RadDocumentEditor.InsertFootnote method instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void InsertFootnote()
        {
            this.InsertFootnotePublicSubstitute();
        }

        /// <summary>
        /// Inserts the specified footnote.
        /// </summary>
        /// <param name="footnote">The footnote to insert.</param>
        [Obsolete("Use RadDocumentEditor.InsertFootnote method instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void InsertFootnote(Note footnote)
        {
            if (footnote == null)
            {
                throw new ArgumentNullException("footnote");
            }

            if (!footnote.IsFootnote)
            {
                throw new ArgumentException("Cannot insert str footnote with str FootnoteType different from Footnote.");
            }

            // Reference comparison: a note that stands in another RadDocument instance is rejected
            // even if its content is identical; a note not yet inserted stands in none.
            if (footnote.Document != null && footnote.Document != this)
            {
                throw new ArgumentException("Cannot insert the specified footnote because the document of the footnote is different from this document.");
            }

            this.InsertFootnotePublicSubstitute(footnote);
        }

        /// <summary>
        /// Inserts an endnote.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertEndnote method instead.")]
        public void InsertEndnote()
        {
            this.InsertEndnotePublicSubstitute();
        }

        /// <summary>
        /// Inserts the specified endnote.
        /// </summary>
        /// <param name="endnote">The endnote to insert.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertEndnote method instead.")]
        public void InsertEndnote(Note endnote)
        {
            if (endnote == null)
            {
                throw new ArgumentNullException("endnote");
            }

            if (endnote.IsFootnote)
            {
                throw new ArgumentException("Cannot insert str footnote with str FootnoteType different from Endnote.");
            }

            if (endnote.Document != null && endnote.Document != this)
            {
                throw new ArgumentException("Cannot insert the specified footnote because the document of the footnote is different from this document.");
            }

            this.InsertEndnotePublicSubstitute(endnote);
        }

        /// <summary>
        /// Inserts the specified permission range.
        /// </summary>
        /// <param name="startPosition">The start position.</param>
        /// <param name="endPosition">The end position.</param>
        /// <param name="permissionInfo">The permission info.</param>
        /// <returns>The <see cref="PermissionRangeStart"/> element that defines the permission range.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertPermissionRange method instead.")]
        public PermissionRangeStart InsertPermissionRange(DocumentPosition startPosition, DocumentPosition endPosition, PermissionRangeInfo permissionInfo)
        {
            return this.InsertPermissionRangePublicSubstitute(startPosition, endPosition, permissionInfo);
        }

        /// <summary>
        /// Deletes the permission range defined by the specified <see cref="PermissionRangeStart"/> element.
        /// </summary>
        /// <param name="permissionRangeStart">The <see cref="PermissionRangeStart"/>.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.DeletePermissionRange method instead.")]
        public void DeletePermissionRange(PermissionRangeStart permissionRangeStart)
        {
            this.DeleteAnnotationRangePublicSubstitute(permissionRangeStart);
        }

        /// <summary>
        /// Deletes the annotation range defined by the specified <see cref="AnnotationRangeStart"/> element.
        /// </summary>
        /// <param name="rangeStart">The <see cref="AnnotationRangeStart"/>.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.DeleteAnnotationRange method instead.")]
        public void DeleteCustomAnnotationRange(AnnotationRangeStart rangeStart)
        {
            this.DeleteAnnotationRangePublicSubstitute(rangeStart);
        }

        /// <summary>
        /// Inserts the annotation range defined by the specified <see cref="AnnotationRangeStart"/> and <see cref="AnnotationRangeEnd"/>.
        /// </summary>
        /// <param name="startPosition">The start position.</param>
        /// <param name="endPosition">The end position.</param>
        /// <param name="rangeStart">The AnnotationRangeStart element to insert.</param>
        /// <param name="rangeEnd">The AnnotationRangeEnd element to insert.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertAnnotationRange method instead.")]
        public void InsertCustomAnnotationRange(DocumentPosition startPosition, DocumentPosition endPosition, AnnotationRangeStart rangeStart, AnnotationRangeEnd rangeEnd)
        {
            this.InsertAnnotationRange(startPosition, endPosition, rangeStart, rangeEnd);
        }

        /// <summary>
        /// Updates the permission ranges by adding and removing the specified permissions.
        /// </summary>
        /// <param name="permissionsToAdd">The permissions to be added.</param>
        /// <param name="permissionsToRemove">The permissions to be removed.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.UpdatePermissionRanges method instead.")]
        public void UpdatePermissionRanges(IEnumerable<PermissionRangeInfo> permissionsToAdd, IEnumerable<PermissionRangeInfo> permissionsToRemove)
        {
            if (permissionsToAdd == null)
            {
                throw new ArgumentNullException("permissionsToAdd");
            }
            if (permissionsToRemove == null)
            {
                throw new ArgumentNullException("permissionsToRemove");
            }
            // The permission change runs as a command through ExecuteChange inside
            // ExecuteDirectChange; the lambda returns true so the change is treated as done.
            this.ExecuteDirectChange(() =>
            {
                this.ExecuteChange(new PermissionsCommand(this, permissionsToAdd, permissionsToRemove));
                return true;
            });
        }

        /// <summary>
        /// Inserts a bookmark range with the specified name in the document.
        /// </summary>
        /// <param name="startPosition">The start position.</param>
        /// <param name="endPosition">The end position.</param>
        /// <param name="bookmarkName">The bookmark name.</param>
        /// <returns> The inserted <see cref="BookmarkRangeStart"/> element.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertBookmark method instead.")]
        public BookmarkRangeStart InsertBookmark(DocumentPosition startPosition, DocumentPosition endPosition, string bookmarkName)
        {
            return this.InsertBookmarkPublicSubstitute(startPosition, endPosition, bookmarkName);
        }

        /// <summary>
        /// Deletes the bookmark with the specified name.
        /// </summary>
        /// <param name="bookmarkName">Name of the bookmark.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.DeleteBookmark method instead.")]
        public void DeleteBookmark(string bookmarkName)
        {
            // The lookup result is passed on unchecked, so a name that matches no bookmark is
            // handed to DeleteBookmark as whatever GetBookmarkByName returns.
            BookmarkRangeStart bookmarkRangeStart = this.GetBookmarkByName(bookmarkName);
            this.DeleteBookmark(bookmarkRangeStart);
        }

        /// <summary>
        /// Deletes the specified bookmark range element.
        /// </summary>
        /// <param name="bookmarkRangeStart">The bookmark range element to delete.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.DeleteBookmark method instead.")]
        public void DeleteBookmark(BookmarkRangeStart bookmarkRangeStart)
        {
            this.DeleteAnnotationRangePublicSubstitute(bookmarkRangeStart);
        }

        /// <summary>
        /// Inserts a hyperlink range in the document.
        /// </summary>
        /// <param name="startPosition">The start position.</param>
        /// <param name="endPosition">The end position.</param>
        /// <param name="hyperlinkInfo">The hyperlink info.</param>
        /// <returns> The inserted <see cref="HyperlinkRangeStart"/> element.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertHyperlink method instead.")]
        public HyperlinkRangeStart InsertHyperlink(DocumentPosition startPosition, DocumentPosition endPosition, HyperlinkInfo hyperlinkInfo)
        {
            return this.InsertHyperlinkPublicSubstitute(startPosition, endPosition, hyperlinkInfo); 
        }

        /// <summary>
        /// Inserts a hyperlink with the specified info and inlines.
        /// </summary>
        /// <param name="hyperlinkInfo">The new <see cref="HyperlinkInfo"/> element.</param>
        /// <param name="hyperlinkInlines">The inlines of the hyperlink.</param>
        /// <returns>the inserted <see cref="HyperlinkRangeStart"/> element.</returns>
        [Obsolete("Use RadDocumentEditor.InsertHyperlink method instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public HyperlinkRangeStart InsertHyperlink(HyperlinkInfo hyperlinkInfo, IEnumerable<Inline> hyperlinkInlines)
        {
            return this.InsertHyperlinkPublicSubstitute(hyperlinkInfo, hyperlinkInlines);
        }
    }
}
