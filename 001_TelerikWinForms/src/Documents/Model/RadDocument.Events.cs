/*
 * Raises the document's public and internal events and answers questions about which annotation
 * ranges contain a given inline. When an element is added or removed, the matching event fires
 * first; the code then walks the element's descendants to fit their styles to the StyleRepository
 * and to attach or detach child documents. Range queries go through the shared cache, which
 * UpdateGlobalProperties refreshes in a fixed order: child indexes, range pairing, tree rebuild,
 * bookmark cache. ISupportInitialize.EndInit rebuilds captions, styles, lists and variables and
 * pairs ranges before it ends initialization. Line breaking rules prefer a custom rule for the
 * document language and otherwise fall back to the defaults.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.Utils;
using System.Collections;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms;
using System.Windows.Markup;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Model.Revisions;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents the main. The entry point for the complete document API.
    /// </summary>
    public partial class RadDocument : DocumentElement, ISupportShouldSerialize, ISupportInitialize, INotifyPropertyChanged
    {
        #region Internal Event

        /// <summary>
        /// Internal notification for command failures, raised with the document as sender by
        /// OnCommandError.
        /// </summary>
        internal event EventHandler<DocumentCommandErrorEventArgs> CommandError;

        internal void OnCommandError(DocumentCommandErrorEventArgs args)
        {
            if (this.CommandError != null)
            {
                this.CommandError(this, args);
            }
        }
        #endregion		
        #region Events

        public event EventHandler<HyperlinkClickedEventArgs> HyperlinkClicked;
        /// <summary>
        /// Passes on the caller's sender rather than this document, so handlers see the element
        /// that reported the click.
        /// </summary>
        internal void OnHyperlinkClicked(object sender, HyperlinkClickedEventArgs eventArgs)
        {
            if (this.HyperlinkClicked != null)
            {
                this.HyperlinkClicked(sender, eventArgs);
            }
        }

        public event EventHandler<DocumentElementAddedEventArgs> DocumentElementAdded;
        private void OnDocumentElementAdded(DocumentElement documentElement)
        {
            if (this.DocumentElementAdded != null)
            {
                this.DocumentElementAdded(this, new DocumentElementAddedEventArgs(documentElement));
            }
        }
        /// <summary>
        /// Raises the public event for the element first, then handles each element that
        /// EnumerateChildrenOfType yields: it registers or resolves its style, updates the
        /// paragraph symbol style, and gives any child-document holder this document as its main
        /// document.
        /// </summary>
        internal void RaiseDocumentElementAdded(DocumentElement documentElement)
        {
            this.OnDocumentElementAdded(documentElement);
            foreach (DocumentElement element in documentElement.EnumerateChildrenOfType<DocumentElement>())
            {
                this.CheckForNotRegisteredStyles(element);
                ParagraphProperties properties = element.Properties as ParagraphProperties;
                if (properties != null)
                {
                    // Paragraph symbol properties carry a style of their own, separate from the
                    // element's Style, so they are updated on their own.
                    UpdateStyleOfElement(properties.ParagraphSymbolProperties);
                }

                IContainChildDocument containChildDocument = element as IContainChildDocument;
                if (containChildDocument != null)
                {
                    containChildDocument.SetMainDocument(this);
                }
            }
        }

        /// <summary>
        /// Three cases: a style object is set, so check that it belongs here and is registered;
        /// only a name is set, so resolve it through the repository; neither is set, so apply the
        /// element's default style.
        /// </summary>
        private void CheckForNotRegisteredStyles(DocumentElement documentElement)
        {
            if (documentElement.Style != null)
            {
                this.EnsureElementStyleInDocument(documentElement.Properties);
            }
            else if (!string.IsNullOrEmpty(documentElement.StyleName))
            {
                // The lookup can return null when no style of that name is registered yet.
                StyleDefinition styleToApply = string.IsNullOrEmpty(documentElement.StyleName) ? null : this.StyleRepository.GetValueOrNull(documentElement.StyleName, true);
                StyleType? styleType = StyleDefinition.GetStyleTypeForElement(documentElement.Properties);
                // The name is dropped when the element's properties have no style type, or when a
                // style was found but its type differs, for example a paragraph-only style named
                // on an element of another kind. A name that resolves to nothing passes this check
                // and waits.
                if (!styleType.HasValue || (styleToApply != null && styleType.Value != styleToApply.Type))
                {
                    documentElement.StyleName = null;
                }
                else
                {
                    documentElement.Style = styleToApply;
                    if (documentElement.Style == null)
                    {
                        // Keeps the properties in the repository's waiting list;
                        // RaiseDocumentElementRemoved takes them out again when the element leaves
                        // the document.
                        this.StyleRepository.RegisterElementWaitingForStyle(documentElement.Properties);
                    }
                }
            }
            else
            {
                this.UpdateElementDefaultStyle(documentElement); 
            }
        }

        /// <summary>
        /// A style object owned by another document is kept only if that document is this one's
        /// MainDocument. Otherwise the object is dropped and just its name is kept. A style with no
        /// owning document, or one owned here, is registered if it has a name.
        /// </summary>
        private void EnsureElementStyleInDocument(IElementWithStyle documentElement)
        {
            if (documentElement.Style != null)
            {
                if (documentElement.Style.Document != null && this != documentElement.Style.Document)
                {
                    if (this.MainDocument == null || (this.MainDocument != null && this.MainDocument != documentElement.Style.Document))
                    {
                        // The name is saved before Style is cleared and assigned back afterwards,
                        // so the element keeps naming the style even if clearing Style changes
                        // StyleName.
                        string styleName = documentElement.StyleName;
                        documentElement.Style = null;
                        documentElement.StyleName = styleName;
                        return;
                    }
                }

                if (!string.IsNullOrEmpty(documentElement.Style.Name))
                {
                    this.StyleRepository.EnsureStyleRegistered(documentElement.Style);
                }
            }
        }

        /// <summary>
        /// Creates the delayed action once, which sets IsContentChanged after
        /// DocumentContentChangedInterval in milliseconds. The interval is read only at creation,
        /// so later changes to it do not affect an executor that already exists.
        /// </summary>
        private void EnsureContentChangedExecutorInitialized()
        {
            if (this.contentChangedExecutor == null)
            {
                this.contentChangedExecutor = new DelayedExecution(delegate { this.IsContentChanged = true; }, (long)this.DocumentContentChangedInterval.TotalMilliseconds);
            }
        }

        public event EventHandler<DocumentElementRemovedEventArgs> DocumentElementRemoved;
        /// <summary>
        /// Handlers run while child documents still reference this document; each one is detached
        /// from its main document only after the event has fired.
        /// </summary>
        private void OnDocumentElementRemoved(DocumentElement documentElement)
        {
            if (this.DocumentElementRemoved != null)
            {
                this.DocumentElementRemoved(this, new DocumentElementRemovedEventArgs(documentElement));
            }

            foreach (DocumentElement element in documentElement.EnumerateChildrenOfType<DocumentElement>())
            {
                IContainChildDocument containChildDocument = element as IContainChildDocument;
                if (containChildDocument != null)
                {
                    containChildDocument.SetMainDocument(null);
                }
            }
        }
        /// <summary>
        /// After the event, a removed element that holds a style object gives up the object but
        /// keeps the name, so it no longer references this document's style instance. An element
        /// with only a pending name is taken off the waiting list instead.
        /// </summary>
        internal void RaiseDocumentElementRemoved(DocumentElement documentElement)
        {
            this.OnDocumentElementRemoved(documentElement);

            if (documentElement.Style != null)
            {
                string styleName = documentElement.StyleName;
                documentElement.Style = null;
                documentElement.StyleName = styleName;
            }
            else if (documentElement.StyleName != null)
            {
                this.StyleRepository.UnregisterElementWaitingForStyle(documentElement.Properties);
            }
        }

        public event EventHandler<MergeFieldToStringConvertingEventArgs> MergeFieldToStringConverting;
        /// <summary>
        /// Virtual hook that raises the conversion event with the document as sender; handlers may
        /// change the event args to alter the result.
        /// </summary>
        protected internal virtual void OnMergeFieldToStringConverting(MergeFieldToStringConvertingEventArgs e)
        {
            if (this.MergeFieldToStringConverting != null)
            {
                this.MergeFieldToStringConverting(this, e);
            }
        }

        public event EventHandler<StreamFromUriResolvingEventArgs> StreamFromUriResolving;
        /// <summary>
        /// Virtual hook for handlers that resolve a stream for a URI; the document is the sender.
        /// </summary>
        protected internal virtual void OnStreamFromUriResolving(StreamFromUriResolvingEventArgs e)
        {
            if (this.StreamFromUriResolving != null)
            {
                this.StreamFromUriResolving(this, e);
            }
        }

        public event EventHandler<UserAuthenticationRequestEventArgs> UserAuthenticationRequest;
        /// <summary>
        /// Virtual hook that asks handlers for user credentials through the event args.
        /// </summary>
        protected internal virtual void OnUserAuthenticationRequest(UserAuthenticationRequestEventArgs e)
        {
            if (this.UserAuthenticationRequest != null)
            {
                this.UserAuthenticationRequest(this, e);
            }
        }

        /// <summary>
        /// Fired when the document enforce protection options are changed after the document is protected.
        /// </summary>
        public event EventHandler ProtectionSettingsChanged;
        /// <summary>
        /// Clears undo history first, so earlier actions cannot be undone across the protection
        /// change, and recomputes permissions before subscribers are told.
        /// </summary>
        protected virtual void OnProtectionSettingsChanged()
        {
            this.History.Clear();
            this.InvalidatePermissions();      

            if (this.ProtectionSettingsChanged != null)
            {
                this.ProtectionSettingsChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Raised when information for the current document user should be retrieved.
        /// </summary>
        public event EventHandler<RequestCurrentUserInfoEventArgs> RequestCurrentUserInfo;
        /// <summary>
        /// Virtual hook that lets handlers fill in the current user's details through the event
        /// args.
        /// </summary>
        protected virtual void OnRequestCurrentUserInfo(RequestCurrentUserInfoEventArgs e)
        {
            if (this.RequestCurrentUserInfo != null)
            {
                this.RequestCurrentUserInfo(this, e);
            }
        }
        #endregion

        #region ISupportShouldSerialize Members

        /// <summary>
        /// A document is serialized only when it is not empty.
        /// </summary>
        bool ISupportShouldSerialize.ShouldSerialize()
        {
            return !IsEmpty;
        }

        #endregion

        #region ISupportInitialize Members

        void ISupportInitialize.BeginInit()
        {
            this.BeginInitialization();
        }

        /// <summary>
        /// The repositories are rebuilt from the loaded content before ranges are paired, and
        /// EndInitialization runs last, after all derived data is in place.
        /// </summary>
        void ISupportInitialize.EndInit()
        {
            RebuildCaptionDefinitions(this);
            RebuildStyleRepository(this);
            RebuildListsData(this);
            RebuildDocumentVariables(this);
            this.PairAnnotationRanges();
            this.EndInitialization();
        }
        #endregion

        /// <summary>
        /// A measure invalidation also drops the annotation cache and the revisions cache, so later
        /// range queries rebuild from the current tree.
        /// </summary>
        internal override void OnInvalidateMeasure()
        {
            base.OnInvalidateMeasure();
            this.cache.Invalidate();
            this.InvalidateRevisionsCache();
        }

        /// <summary>
        /// The bookmark cache is filled last because it reads bookmark starts from the tree that
        /// the cache rebuilt in the step before.
        /// </summary>
        internal void UpdateGlobalProperties()
        {
            this.UpdateChildIndexes();
            this.PairAnnotationRanges();
            this.cache.RebuildTree();
            this.UpdateBookmarksCache();
        }

        /// <summary>
        /// Maps bookmark names to range starts. When two starts share a name, the first one the
        /// cache yields is kept and later ones are skipped.
        /// </summary>
        private void UpdateBookmarksCache()
        {
            this.bookmarksCache.Clear();
            foreach (BookmarkRangeStart bookmarkRangeStart in this.cache.GetAnnotationMarkersOfType<BookmarkRangeStart>())
            {
                if (!bookmarksCache.ContainsKey(bookmarkRangeStart.Name))
                {
                    bookmarksCache.Add(bookmarkRangeStart.Name, bookmarkRangeStart);
                }
            }
        }

        /// <summary>
        /// Updates the notes cache after the document has been measured.
        /// </summary>
        /// <returns>True if the footnote/endnote cache is invalidated, false otherwise.</returns>
        internal bool UpdateNotesCacheAfterMeasure()
        {
            return this.notesCache.Update();
        }

        /// <summary>
        /// Pairs every annotation marker the cache holds, of any range type, with its partner.
        /// </summary>
        internal void PairAnnotationRanges()
        {
            RadDocument.PairAnnotationRanges(this.cache.GetAnnotationMarkersOfType<AnnotationRangeMarkerBase>());
        }

        /// <summary>
        /// Throws if inline is null or belongs to another root document. A null filter keeps every
        /// range, and the result is copied into a list.
        /// </summary>
        public IEnumerable<TRangeStart> GetContainingAnnotationRanges<TRangeStart>(Inline inline, Predicate<TRangeStart> filter, bool inclusive = false) where TRangeStart : AnnotationRangeStart
        {
            Guard.ThrowExceptionIfNull(inline, "inline");
            if (inline.GetRootDocument() != this)
            {
                throw new InvalidOperationException("inline does not belong to this document.");
            }

            IEnumerable<TRangeStart> result = this.cache.GetContainingAnnotationRanges<TRangeStart>(inline, inclusive);
            List<TRangeStart> filteredResult = new List<TRangeStart>();
            foreach (TRangeStart item in result)
            {
                if (filter == null || filter(item))
                {
                    filteredResult.Add(item);
                }
            }
            return filteredResult;
        }

        public IEnumerable<TRangeStart> GetContainingAnnotationRanges<TRangeStart>(Inline inline, bool inclusive = false) where TRangeStart : AnnotationRangeStart
        {
            return this.GetContainingAnnotationRanges<TRangeStart>(inline, null, inclusive);
        }

        /// <summary>
        /// This index-range overload checks nothing and passes the bounds straight to the cache.
        /// </summary>
        public IEnumerable<TRangeStart> GetContainingAnnotationRanges<TRangeStart>(HierarchicalIndex start, HierarchicalIndex end) where TRangeStart : AnnotationRangeStart
        {
            return this.cache.GetContainingAnnotationRanges<TRangeStart>(start, end);
        }

        /// <summary>
        /// True when at least one containing range passes the filter.
        /// </summary>
        public bool IsInAnnotationRange<TRangeStart>(Inline inline, Predicate<TRangeStart> filter, bool inclusive = false) where TRangeStart : AnnotationRangeStart
        {
            IEnumerable<TRangeStart> filteredResult = this.GetContainingAnnotationRanges<TRangeStart>(inline, filter, inclusive);
            return filteredResult.Any();
        }

        public bool IsInAnnotationRange<TRangeStart>(Inline inline, bool inclusive = false) where TRangeStart : AnnotationRangeStart
        {
            return this.IsInAnnotationRange<TRangeStart>(inline, null, inclusive);
        }

        /// <summary>
        /// Returns the first matching range in cache order, or null when none contains the inline.
        /// </summary>
        internal T GetCurrentRevisionRange<T>(Inline inline, bool inclusive) where T : RevisionRangeStart
        {
            IEnumerable<T> filteredResult = this.GetContainingAnnotationRanges<T>(inline, inclusive);
            return filteredResult.FirstOrDefault();
        }

        internal T GetCurrentRevisionRangeInBlockContainer<T>(Inline inline, bool inclusive = false) where T : RevisionRangeStart
        {
            // Only revision ranges whose start lies in the same paragraph as the inline count.
            IEnumerable<T> filteredResult = this.GetContainingAnnotationRanges<T>(inline, (r) => r.Paragraph == inline.Paragraph, inclusive);
            return filteredResult.FirstOrDefault();
        }

        internal bool IsInHyperlink(Inline inline)
        {
            Guard.ThrowExceptionIfNull(inline, "inline");
            return this.IsInAnnotationRange<HyperlinkRangeStart>(inline);
        }

        /// <summary>
        /// Inclusive, so an inline that is a comment's own start or end marker counts as inside it.
        /// </summary>
        internal bool IsInComment(Inline inline)
        {
            return this.IsInAnnotationRange<CommentRangeStart>(inline, true);
        }

        /// <summary>
        /// A range whose start comes strictly before the inline and contains it makes the inline
        /// non-editable. Otherwise ranges that start at or after the inline are queried
        /// inclusively; none means editable. At that point the first list is empty, so Except
        /// removes nothing, and Single throws InvalidOperationException if more than one range
        /// remains.
        /// </summary>
        internal bool IsInNonEditableRange(Inline inline)
        {
            List<AnnotationRangeStart> containsInlineRanges = this.GetContainingAnnotationRanges<AnnotationRangeStart>(inline, (s) => s.Position.CompareTo(inline) < 0).ToList();
            if (containsInlineRanges.Count > 0)
            {
                return true;
            }

            List<AnnotationRangeStart> startsOrAfterStartRanges = this.GetContainingAnnotationRanges<AnnotationRangeStart>(inline, (s) => s.Position.CompareTo(inline) >= 0, true).ToList();
            if (startsOrAfterStartRanges.Count == 0)
            {
                return false;
            }

            AnnotationRangeStart intermediateRanges = startsOrAfterStartRanges.Except(containsInlineRanges).Single();

            // If the inline is that range's start marker, the marker's SkipPositionBefore flag
            // gives the answer.
            AnnotationRangeStart start = inline as AnnotationRangeStart;
            if (start != null && start == intermediateRanges)
            {
                return start.SkipPositionBefore;
            }

            // If the inline is that range's end marker, the answer is the inverse of the end's
            // flag: true when SkipPositionBefore is false.
            AnnotationRangeEnd end = inline as AnnotationRangeEnd;
            if (end != null && end == intermediateRanges.End)
            {
                return !end.SkipPositionBefore;
            }

            return false;
        }

        /// <summary>
        /// Every range counts as blocking except a PermissionRangeStart whose SkipPositionBefore is
        /// true. For example, a comment range inside the span gives true, while a span that holds
        /// only such permission ranges gives false.
        /// </summary>
        internal bool ContainsNonEditableRange(HierarchicalIndex start, HierarchicalIndex end)
        {
            var ranges = this.GetContainingAnnotationRanges<AnnotationRangeStart>(start, end);
            return ranges.Any(range => !(range is PermissionRangeStart) || !((PermissionRangeStart)range).SkipPositionBefore);
        }

        /// <summary>
        /// Uses the same blocking rule as ContainsNonEditableRange but returns the ranges instead
        /// of a yes or no.
        /// </summary>
        internal IEnumerable<AnnotationRangeStart> GetContainingNonDeletableRanges(HierarchicalIndex start, HierarchicalIndex end)
        {
            var ranges = this.GetContainingAnnotationRanges<AnnotationRangeStart>(start, end);
            return ranges.Where(range => !(range is PermissionRangeStart) || !((PermissionRangeStart)range).SkipPositionBefore);
        }

        /// <summary>
        /// Non-inclusive query, so the inline's own boundary markers do not count as containing it.
        /// </summary>
        internal IEnumerable<AnnotationRangeStart> GetContainingNonDeletableRanges(Inline inline)
        {
            IEnumerable<AnnotationRangeStart> annotationRanges = this.GetContainingAnnotationRanges<AnnotationRangeStart>(inline, false);
            return annotationRanges.Where(range => !(range is PermissionRangeStart) || !((PermissionRangeStart)range).SkipPositionBefore);
        }

        internal bool IsInMergeField(Inline inline)
        {
            // Only merge field ranges whose start comes strictly before the inline count, so the
            // field's own start marker is not inside it.
            return this.IsInAnnotationRange<FieldRangeStart>(inline, (s) => s.Field.Type == FieldTypes.MergeField && s.Position.CompareTo(inline) < 0, false);
        }

        internal bool IsInAnyField(Inline inline, bool inclusive = false)
        {
            // Invalid fields are ignored; every other field type counts.
            return this.IsInAnnotationRange<FieldRangeStart>(inline, (s) => s.Field.Type != FieldTypes.InvalidField, inclusive);
        }

        internal bool ShouldColorizePermissions(Inline inline)
        {
            // Under enforcement only ranges the current user may edit are colored; without it, any
            // permission range is colored.
            return this.ProtectionSettings.Enforce ? this.IsInEditablePermissionRange(inline) : this.IsInAnnotationRange<PermissionRangeStart>(inline);
        }

        internal Color GetPermissionRegionColor(Inline inline)
        {
            // Under enforcement every region gets the one fixed color, whatever ranges contain it.
            if (this.ProtectionSettings.Enforce)
            {
                return DocumentDefaultSettings.PERMISSION_RANGE_ENFORCED_COLOR;
            }

            Color result = Colors.Transparent;
            bool assigned = false;
            // With no enforcement, colors of all containing ranges are mixed, boundaries included.
            // No range gives Transparent, one range gives its own color, and two ranges A then B
            // give A.BlendWith(B).
            foreach (PermissionRangeStart start in this.cache.GetContainingAnnotationRanges<PermissionRangeStart>(inline, true))
            {
                if (!assigned)
                {
                    result = start.Info.Color;
                    assigned = true;
                    continue;
                }

                result = result.BlendWith(start.Info.Color);
            }

            return result;
        }

        internal bool IsInEditablePermissionRange(Inline inline)
        {
            // With protection off or not enforced, every position is editable.
            if (!this.ProtectionSettings.EnableDocumentProtection || !this.ProtectionSettings.Enforce)
            {
                return true;
            }

            // Inclusive, so boundary markers of a permitted range are editable too; access is
            // checked against the user from GetCurrentUser.
            return this.IsInAnnotationRange<PermissionRangeStart>(inline, (r) => PermissionInfo.CurrentUserHasAccess(r.Info, this.GetCurrentUser()), true); 
        }

        /// <summary>
        /// Returns the last field range the cache yields for the inline, or null when no field
        /// contains it.
        /// </summary>
        internal FieldRangeStartBase GetFieldStart(Inline inline)
        {
            foreach (FieldRangeStartBase field in this.cache.GetContainingAnnotationRanges<FieldRangeStartBase>(inline).Reverse())
            {
                return field;
            }

            return null;
        }

        /// <summary>
        /// Delegates to the cache, so the results are only current after UpdateGlobalProperties.
        /// </summary>
        public IEnumerable<T> GetAnnotationMarkersOfType<T>() where T : AnnotationMarkerBase
        {
            return this.cache.GetAnnotationMarkersOfType<T>();
        }

        public bool ContainsAnnotationMarkersOfType<T>() where T : AnnotationMarkerBase
        {
            return this.cache.ContainsAnnotationMarkersOfType<T>();
        }

        /// <summary>
        /// Gets the line breaking rule with the specified type and for the specified language. If this rule is not set, the default document rule is returned.
        /// </summary>
        internal LineBreakingRule GetLineBreakingRule(LineBreakingRuleType lineBreakingRuleType)
        {
            // A custom rule takes precedence; otherwise the default for the document language and
            // strict mode is used.
            LineBreakingRule result = GetCustomLineBreakingRule(lineBreakingRuleType);
            if (result == null)
            {
                result = DefaultLineBreakingRules.GetLineBreakingRule(this.LineBreakingRuleLanguage, lineBreakingRuleType, this.IsStrictLineBreakingRuleEnabled);
            }
            return result;
        }

        /// <summary>
        /// A custom rule is used only when its language matches LineBreakingRuleLanguage.
        /// OverflowRule never has a custom rule, and any other type throws NotSupportedException.
        /// </summary>
        private LineBreakingRule GetCustomLineBreakingRule(LineBreakingRuleType lineBreakingRuleType)
        {
            switch (lineBreakingRuleType)
            {
                case LineBreakingRuleType.NoLineBreaksBefore:
                    if (this.RuleIsMatchingDocumentLanguage(this.NoLineBreaksBeforeRule))
                        return this.NoLineBreaksBeforeRule;
                    break;
                case LineBreakingRuleType.NoLineBreaksAfter:
                    if (this.RuleIsMatchingDocumentLanguage(this.NoLineBreaksAfterRule))
                        return this.NoLineBreaksAfterRule;
                    break;
                case LineBreakingRuleType.OverflowRule:
                    break;
                default:
                    throw new NotSupportedException("Unsupported line breaking characters rule type.");
            }
            return null;
        }

        private bool RuleIsMatchingDocumentLanguage(LineBreakingRule rule)
        {
            return rule != null && rule.Language == this.LineBreakingRuleLanguage;
        }

        /// <summary>
        /// Invalidates the associated boxes' layout of every paragraph in the document.
        /// </summary>
        private void InvalidateAllParagraphsLayout()
        {
            foreach (Paragraph paragraph in this.EnumerateChildrenOfType<Paragraph>())
            {
                paragraph.InvalidateAssociatedBoxesLayout();
            }
        }

        /// <summary>
        /// Runs the editor's footnote insertion and returns true every time.
        /// </summary>
        private bool InsertFootnoteCharacterCommandCanExecute()
        {
            this.documentEditor.InsertFootnote();
            return true;
        }

        /// <summary>
        /// Runs the editor's endnote insertion and returns true every time.
        /// </summary>
        private bool InsertEndnoteCharacterCommandCanExecute()
        {
            this.documentEditor.InsertEndnote();
            return true;
        }

        /// <summary>
        /// Key selectors that pull a PermissionRangeInfo out of a range start or out of a pair's
        /// key.
        /// </summary>
        private static PermissionRangeInfo KeySelector(PermissionRangeStart s) { return s.Info; }
        private static PermissionRangeInfo KeySelector(KeyValuePair<PermissionRangeInfo, int> p) { return p.Key; }

        /// <summary>
        /// Updates all fields through the editor and returns true every time.
        /// </summary>
        private bool UpdateAllFieldsCommandCanExecute()
        {
            this.documentEditor.UpdateAllFields();
            return true;
        }

        /// <summary>
        /// Runs the editor's header and footer field update and returns true every time.
        /// </summary>
        private bool UpdateAllFieldsOnHeaderFooterShowingCommandCanExecute()
        {
            this.documentEditor.UpdateAllFieldsOnHeaderFooterShowing();
            return true;
        }

        /// <summary>
        /// Clears the flag that marks header and footer updating as in progress.
        /// </summary>
        private void UnlockHeaderFooterRelationsActions()
        {
            this.isUpdatingHeaderFooters = false;
        }
    }
}
