/*
 * Holds the RadDocument members that change fields, hyperlinks, protection, styles and layout
 * state. Field and hyperlink edits go through ExecuteDirectChange or a structure-change bracket,
 * then reach the layout-side DocumentCollection so the layout follows the model. Mail merge
 * deep-copies the document for each data-source record, replaces every field with its computed
 * result, and moves the resulting sections into one new document with remapped lists. Style
 * resolution matches each element's StyleName to a StyleDefinition in StyleRepository and falls
 * back to per-type default styles. Several features keep integer suspend counters, and each
 * Begin/Suspend call must be balanced by its End/Resume partner.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections.Specialized;
using System.Collections;
using System.Drawing;
using System.Linq;
using System.Windows.Markup;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls.RichTextEditor.UI;
using FontFamily = Telerik.WinControls.RichTextEditor.UI.FontFamily;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents a single document.
    /// </summary>
    public partial class RadDocument : DocumentElement, ISupportShouldSerialize, ISupportInitialize, INotifyPropertyChanged
    {
        /// <summary>
        /// Builds one fragment of a start marker, the given inlines and an end marker, then inserts
        /// it at the current position. The returned start marker carries the HyperlinkInfo, and its
        /// paired end closes the range.
        /// </summary>
        internal HyperlinkRangeStart InsertHyperlinkPublicSubstitute(HyperlinkInfo hyperlinkInfo, IEnumerable<Inline> hyperlinkInlines)
        {
            HyperlinkRangeStart start = new HyperlinkRangeStart();
            HyperlinkRangeEnd end = new HyperlinkRangeEnd();

            start.HyperlinkInfo = hyperlinkInfo;

            // The end is paired with the start before either is inserted, so the range is complete
            // when the fragment lands in the document.
            end.PairWithStart(start);

            DocumentFragment hypelinkFragment = new DocumentFragment();
            hypelinkFragment.Add(start);

            foreach (Inline inline in hyperlinkInlines)
            {
                // Hyperlink start or end markers already among the inlines are dropped, so the new
                // range never contains markers from another hyperlink.
                if (inline is IHyperlinkRangeMarker)
                {
                    continue;
                }

                if (inline is Span)
                {
                    Span span = (Span)inline;
                    // Spans take the hyperlink style. Their local fore color and underline values
                    // are cleared so they cannot override the color and underline that the style
                    // provides.
                    span.StyleName = RadDocumentDefaultStyles.HyperlinkStyleName;
                    span.ClearValue(Span.ForeColorProperty);
                    span.ClearValue(Span.UnderlineDecorationProperty);
                }

                hypelinkFragment.Add(inline);
            }

            hypelinkFragment.Add(end);

            // The insertion is bracketed as a single structure change. The bracket must be closed
            // even though only one fragment is inserted.
            this.BeginStructureChange();
            this.InsertFragmentPublicSubstitute(hypelinkFragment);
            this.EndStructureChange(true);

            return start;
        }

        internal bool InsertFieldPublicSubstitute(Field field)
        {
            // Uses the document-wide FieldsDisplayMode when no mode is passed.
            return this.InsertFieldPublicSubstitute(field, this.FieldsDisplayMode);
        }

        internal bool InsertFieldPublicSubstitute(Field field, FieldDisplayMode displayMode)
        {
            // The display mode is set before the layout collection inserts the field, so the field
            // goes in already showing the requested mode. InsertField's result is passed back
            // through ExecuteDirectChange.
            return this.ExecuteDirectChange(() =>
            {
                field.DisplayMode = displayMode;
                return this.DocumentLayoutBox.DocumentCollection.InsertField(field);
            });
        }

        internal void UpdateFieldPublicSubstitute(FieldRangeStart fieldStart)
        {
            Guard.ThrowExceptionIfNull(fieldStart, "fieldStart");
            ExecuteDirectChange(() =>
            {
                // Update runs first so that ResultContainers holds the new result. The field's old
                // containers are then removed from the layout collection and the result containers
                // are inserted in their place.
                fieldStart.Field.Update();
                this.DocumentLayoutBox.DocumentCollection.RemoveContainers(fieldStart.Field.RangeContainers);
                this.DocumentLayoutBox.DocumentCollection.Insert(fieldStart.Field.ResultContainers);
                return true;
            });
        }

        internal void UpdateAllFieldsPublicSubstitute()
        {
            // Recomputes every field through the layout-side collection as one direct change.
            this.ExecuteDirectChange(() => this.DocumentLayoutBox.DocumentCollection.UpdateAllFields());
        }
        
        internal void UpdateAllFieldsPublicSubstitute(FieldDisplayMode displayMode)
        {
            // Same as the parameterless overload, except the collection is told which display mode
            // to use while updating.
            this.ExecuteDirectChange(() => this.DocumentLayoutBox.DocumentCollection.UpdateAllFields(displayMode));
        }

        internal void UpdateAllFieldsOnHeaderFooterShowing()
        {
            // Runs the header/footer-specific field update. PrepareAsHeaderFooter calls it after
            // it has set the page number and the associated section layout box.
            this.ExecuteDirectChange(() => this.DocumentLayoutBox.DocumentCollection.UpdateAllFieldsOnHeaderFooterShowing());
        }

        internal void ChangeFieldDisplayModePublicSubstitute(FieldRangeStart fieldStart, FieldDisplayMode displayMode)
        {
            Guard.ThrowExceptionIfNull(fieldStart, "fieldStart");

            this.ExecuteDirectChange(() =>
            {
                // After the mode switch, the field's containers are removed and reinserted so the
                // layout collection rebuilds them in the new mode.
                fieldStart.Field.ChangeDisplayMode(displayMode);
                this.DocumentLayoutBox.DocumentCollection.Remove(fieldStart.Field.Range.DocumentElementContainers);
                this.DocumentLayoutBox.DocumentCollection.Insert(fieldStart.Field.Range.DocumentElementContainers);
                return true;
            });
        }

        internal void ChangeAllFieldsDisplayModePublicSubstitute(FieldDisplayMode displayMode)
        {
            this.ExecuteDirectChange(() =>
            {
                // Switches every field's display mode in one pass. The lambda always reports
                // success.
                this.DocumentLayoutBox.DocumentCollection.UpdateAllFieldsDisplayMode(displayMode);
                return true;
            });
        }

        /// <summary>
        /// Merges all the records of the mail merge data source into a single document.
        /// </summary>
        /// <returns>Returns a document holding the merged content of every record of the mail merge data source.</returns>
        public RadDocument MailMerge(bool startEachRecordOnNewPage = true)
        {
            // The data source's current index is saved so it can be restored after the loop walks
            // every record.
            int initialDataSourceIndex = this.MailMergeDataSource.CurrentItemIndex;
            List<RadDocument> documentList = new List<RadDocument>();
            this.MailMergeDataSource.MoveToFirst();
            // A do/while loop merges the first record before MoveToNext is consulted. A
            // single-record source therefore still yields one merged document.
            do
            {
                documentList.Add(this.MailMergeCurrentRecord());
            } while (this.MailMergeDataSource.MoveToNext());

            this.MailMergeDataSource.MoveToIndex(initialDataSourceIndex);

            // The combined document starts with this document's properties, styles and list
            // definitions, so content moved in later finds matching styles and lists.
            RadDocument document = new RadDocument();
            document.CopyPropertiesFrom(this);
            document.CloneStylesFrom(this);
            DocumentList.CopyExactLists(this, document);

            for (int i = 0; i < documentList.Count; i++)
            {
                var mailMergeDoc = documentList[i];

                // Each record gets a fresh DocumentList per list of this document, and the mapping
                // records old ID to new ID. For example, with lists 1 and 2 and three records, six
                // new lists are created, and each record's sections are visited with their own
                // mapping.
                Dictionary<int, int> listMapping = new Dictionary<int, int>();
                foreach (var list in this.DocumentLists.Values)
                {
                    var clonedListStyle = new ListStyle(list.Style);
                    var newList = new DocumentList(clonedListStyle, document);
                    listMapping.Add(list.ID, newList.ID);
                }

                // The record's layout containers are merged before its sections are detached and
                // moved.
                mailMergeDoc.DocumentLayoutBox.DocumentCollection.MergeContainers();

                // The sections are copied into an array first because Detach changes the
                // collection being iterated.
                var sections = mailMergeDoc.Sections.ToArray();
                for (int j = 0; j < sections.Length; j++)
                {
                    var section = sections[j];
                    mailMergeDoc.Sections.Detach(section);
                    document.Sections.Add(section);

                    // Style references from the record's own document are dropped and the elements
                    // keep only the style name. The lists in the moved section are then remapped
                    // to this record's new list IDs.
                    ClearSectionStyles(section);
                    DocumentList.VisitElement(section, listMapping);
                }
            }

            return document;
        }

        void ClearSectionStyles(Section section)
        {
            // Only paragraphs, spans and tables that have a resolved Style are touched. Setting
            // Style to null and then restoring the real name leaves the element pointing at its
            // style by name alone, to be resolved by whichever document now holds it.
            foreach (var child in section.EnumerateChildrenOfType<DocumentElement>())
            {
                if (child is Paragraph || child is Span || child is Table)
                {
                    if (child.Style != null)
                    {
                        var styleName = child.RealStyleName;
                        child.Style = null;
                        child.StyleName = styleName;
                    }
                }
            }
        }

        public RadDocument MailMergeCurrentRecord()
        {
            // Merges only the data source's current item into a deep copy of this document. The
            // source document is left unchanged.
            return MailMergeCurrentRecordInternal();
        }

        private RadDocument MailMergeCurrentRecordInternal(bool isHeaderFooter = false)
        {
            // For headers and footers the document merges itself in place. Otherwise a deep copy
            // is merged. History is switched off for the whole merge and turned back on at the
            // end.
            RadDocument result = isHeaderFooter ? this : this.CreateDeepCopy(true);
            result.History.IsEnabled = false;

            if (!isHeaderFooter)
            {
                // Stream-from-URI requests from the copy are forwarded to this document's
                // handlers. The handler is detached again before returning.
                result.StreamFromUriResolving += Result_StreamFromUriResolving;
            }
            // The copy is measured and arranged so it has layout boxes. The DocumentPosition and
            // selection work below relies on them.
            result.MeasureAndArrangeInDefaultSize();

            // The copy's data source becomes a one-item array holding the current record, so its
            // merge fields evaluate against exactly that record.
            result.MailMergeDataSource.ItemsSource = new object[] { this.MailMergeDataSource.CurrentItem };

            Action<HeaderFooterBase> mergeFieldAndRollback = null;
            if (!isHeaderFooter)
            {
                // Each header and footer variant that the section actually uses has its
                // first-section type reset. The default variant is always reset, the first-page
                // variant only with a different first page, and the even variant only when even
                // and odd pages differ.
                mergeFieldAndRollback = new Action<HeaderFooterBase>(hf => hf.ResetFirstHeaderFooterSectionType());
                foreach (var section in result.Sections)
                {
                    mergeFieldAndRollback(section.Headers.Default);
                    mergeFieldAndRollback(section.Footers.Default);
                    if (section.HasDifferentFirstPageHeaderFooter)
                    {
                        mergeFieldAndRollback(section.Headers.First);
                        mergeFieldAndRollback(section.Footers.First);
                    }
                    if (result.HasDifferentEvenAndOddHeadersFooters)
                    {
                        mergeFieldAndRollback(section.Headers.Even);
                        mergeFieldAndRollback(section.Footers.Even);
                    }
                }
            }
            // Field starts are processed in reverse document order. Any field located after a
            // given field's start, including fields nested in its code, has therefore already been
            // replaced by its result when that field's content is copied.
            List<FieldRangeStart> mergeFieldStarts = new List<FieldRangeStart>(result.EnumerateChildrenOfType<FieldRangeStart>());
            mergeFieldStarts.Reverse();

            // Layout updates, structure change notifications, caret validation and caret events
            // are all suspended for the loop. They are resumed afterwards in the reverse order.
            result.BeginUpdate();
            result.BeginStructureChange();
            result.CaretPosition.SuspendPositionValidation();
            result.CaretPosition.SuspendChangeEvents();

            foreach (var mergeFieldStart in mergeFieldStarts)
            {
                // The span from just after the start marker to the start of the end marker is the
                // field's inner content. It is selected and copied into the field as the fragment
                // for its current display mode.
                DocumentPosition start = new DocumentPosition(result);
                start.MoveToStartOfNextDocumentElement(mergeFieldStart);

                DocumentPosition end = new DocumentPosition(result);
                end.MoveToStartOfDocumentElement(mergeFieldStart.End);

                result.Selection.Clear();
                result.Selection.AddSelectionStart(start);
                result.Selection.AddSelectionEnd(end);
                mergeFieldStart.Field.SetFragmentByDisplayMode(mergeFieldStart.Field.DisplayMode, result.Selection.CopySelectedDocumentElements(false));
                // The caret is parked at the field start before the update. After the whole
                // annotation range is deleted, the caret marks where the computed result is
                // inserted.
                result.CaretPosition.MoveToStartOfDocumentElement(mergeFieldStart);
                mergeFieldStart.Field.Update();
                var runsCollection = mergeFieldStart.Field.ResultFragment;

                // The entire field range, markers included, is selected and deleted with undo-less
                // deletion. The result fragment captured after Update is then inserted at the
                // caret in its place.
                result.Selection.SelectAnnotationRange(mergeFieldStart);

                RadDocumentEditor editor = new RadDocumentEditor(result);
                editor.Delete(false);

                result.InsertFragmentPublicSubstitute(runsCollection);
            }

            result.CaretPosition.ResumeChangeEvents(false);
            result.CaretPosition.ResumePositionValidation();
            result.EndStructureChange(false);
            result.EndUpdate();

            if (!isHeaderFooter)
            {
                result.StreamFromUriResolving -= Result_StreamFromUriResolving;
            }
            result.History.IsEnabled = true;

            return result;
        }

        private void Result_StreamFromUriResolving(object sender, StreamFromUriResolvingEventArgs e)
        {
            // Raises this document's StreamFromUriResolving with the same arguments the merged
            // copy received.
            this.OnStreamFromUriResolving(e);
        }

        /// <summary>
        /// Instantiates a new <see cref="RadDocument" /> and returns the new instance.
        /// </summary>
        protected override DocumentElement CreateNewElementInstance()
        {
            // Used by the base class when it needs a blank instance of the same element type, for
            // example while copying.
            return new RadDocument();
        }

        /// <summary>
        /// Returns the document layout box.
        /// </summary>
        /// <param name="documentCollection">The current document collection.</param>
        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            // Returns the document's existing layout box rather than creating a new one, so every
            // caller shares the same box.
            return this.documentLayoutBox;
        }

        /// <summary>
        /// Copies the properties from another document element.
        /// </summary>
        /// <param name="element">The element.</param>
        protected override void CopyPropertiesFromOverride(DocumentElement element)
        {
            // Any direct-change stack is cleared before the properties are overwritten.
            this.ClearStackIfDirectChange(true);

            RadDocument element2 = (RadDocument)element;
            this.MainDocument = element2.MainDocument;
            this.ShouldUseMainDocumentStyleProperties = element2.ShouldUseMainDocumentStyleProperties;
            this.AssociatedLayoutBoxInMainDocument = element2.AssociatedLayoutBoxInMainDocument;
            this.Properties.CopyPropertiesFrom(element2.Properties);
            this.ParagraphDefaultSpacingBefore = element2.ParagraphDefaultSpacingBefore;
            this.ParagraphDefaultSpacingAfter = element2.ParagraphDefaultSpacingAfter;
            this.HasDifferentEvenAndOddHeadersFooters = element2.HasDifferentEvenAndOddHeadersFooters;
            this.DocumentContentChangedInterval = element2.DocumentContentChangedInterval;
            this.FieldsDisplayMode = element2.FieldsDisplayMode;
            this.FlowModePadding = element2.FlowModePadding;
            this.HyperlinkNavigationMode = element2.HyperlinkNavigationMode;
            this.HyperlinkToolTipFormatString = element2.HyperlinkToolTipFormatString;
            this.LayoutMode = element2.LayoutMode;
            this.LineSpacing = element2.LineSpacing;
            this.LineSpacingType = element2.LineSpacingType;
            // Protection settings and document variables are built through constructors that take
            // the source's instance, rather than sharing the reference. All other members are
            // assigned directly.
            this.ProtectionSettings = new DocumentProtectionSettings(element2.ProtectionSettings);
            this.documentVariables = new DocumentVariableCollection(element2, element2.documentVariables);
            this.ShowBookmarks = element2.ShowBookmarks;
            this.ShowFormattingSymbols = element2.ShowFormattingSymbols;
            this.ShowMergeFieldsHighlight = element2.ShowMergeFieldsHighlight;
            this.ShowReadOnlyRangesHighlight = element2.ShowReadOnlyRangesHighlight;

            this.IsStrictLineBreakingRuleEnabled = element2.IsStrictLineBreakingRuleEnabled;
            this.LineBreakingRuleLanguage = element2.LineBreakingRuleLanguage;
            this.NoLineBreaksAfterRule = element2.NoLineBreaksAfterRule;
            this.NoLineBreaksBeforeRule = element2.NoLineBreaksBeforeRule;
        }

        internal void HeadersFootersChanged()
        {
            this.ClearStackIfDirectChange(true);
        }

        internal void PrepareAsHeaderFooter(SectionLayoutBox sectionLayoutBox)
        {
            // The page number and the section layout box are set before the fields are updated, so
            // the header/footer field update runs with both in place.
            this.Sections.First.FirstPageNumber = sectionLayoutBox.PageNumber;
            this.AssociatedLayoutBoxInMainDocument = sectionLayoutBox;
            this.UpdateAllFieldsOnHeaderFooterShowing();
        }

        /// <summary>
        /// Protects the document, so that only the allowed types of editing will be possible without entering the provided password. Pass null for no password needed.
        /// </summary>
        /// <param name="protectionMode">A <see cref="DocumentProtectionMode"/> describing the protection mode to use.</param>
        /// <param name="password">The password which will be required to remove the document protection.</param>
        public void ProtectDocument(DocumentProtectionMode protectionMode, string password)
        {
            // Protecting throws only when protection is both enabled and enforced. A document with
            // protection enabled but not enforced can be protected again, which overwrites its
            // settings.
            if (this.ProtectionSettings.EnableDocumentProtection && this.ProtectionSettings.Enforce)
            {
                throw new InvalidOperationException("Cannot protect a document that is already protected.");
            }

            this.ProtectionSettings.EnableDocumentProtection = true;
            // New protection always uses SHA1 with the default spin count. Verification reads the
            // algorithm and spin count stored in the settings, so documents loaded with other
            // values still verify with their own.
            this.ProtectionSettings.HashingAlgorithm = HashingAlgorithm.SHA1;
            this.ProtectionSettings.HashingSpinCount = DocumentDefaultSettings.PROTECTION_HASH_SPIN_COUNT;
            this.ProtectionSettings.ProtectionMode = protectionMode;
            this.ProtectionSettings.Enforce = true;

            // A null password stores no salt and no hash. The unprotect methods treat that state
            // as "no password", so any password, null included, removes the protection. An empty
            // string is not null and is hashed like any other password.
            if (password == null)
            {
                this.ProtectionSettings.Salt = null;
                this.ProtectionSettings.PasswordHash = null;
            }
            else
            {
                // A new salt is generated on each call, so protecting twice with the same password
                // stores different hashes.
                this.ProtectionSettings.Salt = ProtectionHelper.GenerateSaltBase64();
                this.ProtectionSettings.PasswordHash = ProtectionHelper.GeneratePasswordHashBase64(this.ProtectionSettings.Salt, password, HashingAlgorithm.SHA1, this.ProtectionSettings.HashingSpinCount);
            }
        }

        /// <summary>
        /// Determines whether the document can be unprotected by a given password.
        /// </summary>
        /// <param name="password">The given password.</param>
        public bool CanUnprotectDocument(string password)
        {
            // Returns false when the document is not both enabled and enforced, or when the stored
            // hashing algorithm is unsupported. Returns true when no hash or salt is stored.
            // Otherwise the result is whether hashing the given password with the stored salt,
            // algorithm and spin count reproduces the stored hash. Nothing is changed.
            if (!this.ProtectionSettings.EnableDocumentProtection || !this.ProtectionSettings.Enforce)
            {
                return false;
            }
            if (!this.ProtectionSettings.IsHashingAlgorithmSupported)
            {
                return false;
            }

            if (this.ProtectionSettings.PasswordHash == null || this.ProtectionSettings.Salt == null)
            {
                return true;
            }

            string calculatedPasswordHash = ProtectionHelper.GeneratePasswordHashBase64(this.ProtectionSettings.Salt, password, this.ProtectionSettings.HashingAlgorithm, this.ProtectionSettings.HashingSpinCount);
            if (this.ProtectionSettings.PasswordHash == calculatedPasswordHash)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Removes the document protection. If the document had no password, it is removed silently along with the protection. Otherwise, you have to provide the correct password. Returns a boolean value determining whether the protection has been successfully removed.
        /// </summary>
        /// <param name="password">The password set in method ProtectDocument. Or null if no password is set as the second argument of this method.</param>
        public bool UnprotectDocument(string password)
        {
            // Throws when the document is not both enabled and enforced. On success, protection,
            // enforcement, salt and hash are all cleared together. A wrong password returns false
            // and leaves the settings as they were.
            if (!this.ProtectionSettings.EnableDocumentProtection || !this.ProtectionSettings.Enforce)
            {
                throw new InvalidOperationException("Cannot unprotect a document that is not protected.");
            }
            if (this.ProtectionSettings.PasswordHash == null || this.ProtectionSettings.Salt == null)
            {
                this.ProtectionSettings.EnableDocumentProtection = false;
                this.ProtectionSettings.Enforce = false;
                this.ProtectionSettings.Salt = null;
                this.ProtectionSettings.PasswordHash = null;
                return true;
            }

            string calculatedPasswordHash = ProtectionHelper.GeneratePasswordHashBase64(this.ProtectionSettings.Salt, password, this.ProtectionSettings.HashingAlgorithm, this.ProtectionSettings.HashingSpinCount);
            if (this.ProtectionSettings.PasswordHash == calculatedPasswordHash)
            {
                this.ProtectionSettings.EnableDocumentProtection = false;
                this.ProtectionSettings.Enforce = false;
                this.ProtectionSettings.Salt = null;
                this.ProtectionSettings.PasswordHash = null;
                return true;
            }

            return false;
        }

        internal void SuspendInvalidatePermissions()
        {
            // A counter rather than a flag, so nested suspends need an equal number of resumes
            // before InvalidatePermissions raises change events again.
            this.suspendInvalidatePermissions++;
        }

        internal void ResumeInvalidatePermissions()
        {
            this.suspendInvalidatePermissions--;
        }

        internal void SetProtectionSettingsSilently(DocumentProtectionSettings documentProtectionSettings)
        {
            this.SuspendInvalidatePermissions();
            // try/finally keeps the suspend counter balanced even if the ProtectionSettings setter
            // throws.
            try
            {
                this.ProtectionSettings = documentProtectionSettings;
            }
            finally
            {
                this.ResumeInvalidatePermissions();
            }
        }

        internal void InvalidatePermissions()
        {
            // Selection caches are always invalidated. The presentation and content change is
            // raised only once layout boxes exist and no suspend is active.
            this.Selection.InvalidateCaches();

            if (this.DocumentLayoutBox.AreLayoutBoxesCreatedFromContent && this.suspendInvalidatePermissions == 0)
            {
                this.documentLayoutBox.OwnerDocument.RaisePresentationAndContentChange(true);
            }
        }

        private void InitializeCaptionDefinitions()
        {
            // Caption definitions are keyed by label. Figure and Table are added with Arabic
            // numbering and marked as defaults, so adding either label again would throw.
            this.CaptionDefinitions = new Dictionary<string, CaptionDefinition>();
            CaptionDefinition figureDefinition = new CaptionDefinition("Figure", NumberingFormat.Arabic);
            figureDefinition.IsDefault = true;
            this.CaptionDefinitions.Add(figureDefinition.Label, figureDefinition);

            CaptionDefinition tableDefinition = new CaptionDefinition("Table", NumberingFormat.Arabic);
            tableDefinition.IsDefault = true;
            this.CaptionDefinitions.Add(tableDefinition.Label, tableDefinition);
        }

        private void AddStyleDefinitions()
        {
            // The document's own Style is a Default-type definition with 12 points of spacing
            // after paragraphs. The Normal paragraph style and the default table style are then
            // registered in the repository.
            StyleDefinition defaultStyle = new StyleDefinition(StyleType.Default);
            defaultStyle.IsCustom = false;
            defaultStyle.Name = RadDocumentDefaultStyles.DefaultDocumentStyleName;
            defaultStyle.ParagraphProperties.SpacingAfter = 12d;
            this.Style = defaultStyle;

            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.NormalStyleName);
            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.DefaultNormalTableStyleName);
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public void RegisterDefaultHeadingStyles()
        {
            // Registers the nine built-in heading styles, indexes 1 through 9.
            AddHeadingStyles();
        }

        private void AddHeadingStyles()
        {
            // Each call only ensures registration, so calling this again does not duplicate
            // styles.
            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(1));
            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(2));
            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(3));
            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(4));
            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(5));
            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(6));
            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(7));
            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(8));
            this.StyleRepository.EnsureBuiltInStyleRegistered(RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(9));
        }

        internal void BeginInitialization()
        {
            // A plain flag, not a counter, so nested Begin/End calls are not tracked and the first
            // End clears it.
            this.isInitializing = true;
        }

        internal void EndInitialization()
        {
            this.isInitializing = false;
        }

        /// <summary>
        /// Suspends the style update process for the document.
        /// </summary>
        public void BeginStylesUpdate()
        {
            // Nesting is counted. While the count is positive, style-name changes are ignored by
            // OnDocumentElementStyleNameChanged, and each EndStylesUpdate catches up through
            // UpdateStyles.
            this.stylesUpdateSuspended++;
        }

        /// <summary>
        /// Ends the suspended style update process for the document.
        /// </summary>
        public void EndStylesUpdate()
        {
            // The count is clamped at zero so extra End calls cannot make it negative. Whether
            // UpdateStyles then runs is decided by StylesUpdateSuspended.
            this.stylesUpdateSuspended--;
            if (this.stylesUpdateSuspended <= 0)
            {
                this.stylesUpdateSuspended = 0;
            }

            this.UpdateStyleIfNotSuspended();
        }

        internal void UpdateStyleIfNotSuspended()
        {
            if (!this.StylesUpdateSuspended)
            {
                this.UpdateStyles();
            }
        }

        internal static void OnElementStyleChanged(RadDocument document, IElementWithStyle element, StyleDefinition oldElementStyle)
        {
            // The element is unhooked from its old style first. Then, with a document present, an
            // element left without a style gets its type's default and its style is ensured in the
            // document. Finally the element is registered with whatever style it now has.
            if (oldElementStyle != null)
            {
                oldElementStyle.RemoveReferencedElement(element);
            }

            if (document != null)
            {
                if (element.Style == null)
                {
                    // Default-style assignment only applies when the element is a
                    // DocumentElementPropertiesBase. The default is set on its owning document
                    // element.
                    var elementWithStyleProperties = element as DocumentElementPropertiesBase;
                    if (elementWithStyleProperties != null)
                    {
                        document.UpdateElementDefaultStyle(elementWithStyleProperties.OwnerDocumentElement);
                    }
                }

                document.EnsureElementStyleInDocument(element);
            }

            if (element.Style != null)
            {
                element.Style.EnsureElementReferenced(element);
            }
        }

        /// <summary>
        /// Invoked when style name of the element is changed
        /// </summary>
        internal void OnDocumentElementStyleNameChanged(IElementWithStyle element)
        {
            // Name changes made while style updates are suspended are not resolved here. The full
            // pass triggered by EndStylesUpdate resolves them later.
            if (StylesUpdateSuspended)
            {
                return;
            }

            UpdateStyleOfElement(element);

            var documentElement = element as DocumentElement;
            if (documentElement != null)
            {
                UpdateElementDefaultStyle(documentElement);
            }
        }

        internal void OnDocumentElementStyleNameChanging(IElementWithStyle element)
        {
            // Before the name changes, the element is removed from the list of elements waiting
            // for a style, so it no longer waits on the old name.
            this.StyleRepository.UnregisterElementWaitingForStyle(element);
        }

        /// <summary>
        /// Goes through all elements in the document and updates their Style property
        /// according to the document's Styles collection.
        /// </summary>
        public void UpdateStyles()
        {
            // Styles are resolved first, both their linked wrappers and the definitions
            // themselves. Then every element's properties, the default style for unnamed elements,
            // and each paragraph's paragraph-symbol properties are resolved.
            foreach (StyleDefinition style in this.StyleRepository)
            {
                UpdateStyleOfElement(style.LinkedStyleWrapper);
                UpdateStyleOfElement(style);
            }

            foreach (DocumentElement element in this.EnumerateChildrenOfType<DocumentElement>())
            {
                UpdateStyleOfElement(element.Properties);
                UpdateElementDefaultStyle(element);

                var paragraphProperties = element.Properties as ParagraphProperties;
                if (paragraphProperties != null)
                {
                    UpdateStyleOfElement(paragraphProperties.ParagraphSymbolProperties);
                }
            }
        }

        private void UpdateStyleOfElement(IElementWithStyle styleElement)
        {
            // Does nothing when the element's Style already matches its StyleName. Otherwise it
            // looks up the name, or uses null when the name is empty.
            if (ShouldUpdateStyle(styleElement))
            {
                StyleDefinition style = string.IsNullOrEmpty(styleElement.StyleName) ? null : this.StyleRepository.GetValueOrNull(styleElement.StyleName, true);
                StyleType? possibleStylesType = StyleDefinition.GetStyleTypeForElement(styleElement);

                // An element that cannot hold any style type has its name cleared, as does one
                // whose named style is of the wrong type. For example, a paragraph named after a
                // character style ends up with a null StyleName, and no style is assigned.
                if (!possibleStylesType.HasValue || (style != null && possibleStylesType.Value != style.Type))
                {
                    styleElement.StyleName = null;
                    return;
                }

                // A name that is not yet in the repository leaves Style null. The element is
                // registered as waiting so it can be resolved when that style appears.
                styleElement.Style = style;

                if (styleElement.Style == null)
                {
                    this.StyleRepository.RegisterElementWaitingForStyle(styleElement);
                }
            }
        }

        internal void UpdateElementDefaultStyle(DocumentElement documentElement)
        {
            // Only elements without a style name get a default. Elements whose type is unknown or
            // is StyleType.Default are skipped, as are types with no registered default style.
            if (!string.IsNullOrEmpty(documentElement.StyleName))
            {
                return;
            }

            var documentElementType = StyleDefinition.GetStyleTypeForElement(documentElement.Properties);
            if (documentElementType == null || documentElementType.Value == StyleType.Default)
            {
                return;
            }

            StyleDefinition defaultStyleForType = this.StyleRepository.DefaultStyles.GetValueOrNull(documentElementType.Value);
            if (defaultStyleForType != null)
            {
                documentElement.Style = defaultStyleForType;
            }
        }

        private static bool ShouldUpdateStyle(IElementWithStyle styleElement)
        {
            // Returns true when exactly one of Style and StyleName is present, or when both are
            // present but the style's Name differs from StyleName. It returns false when both are
            // absent or both match.
            if ((styleElement.Style == null) != string.IsNullOrEmpty(styleElement.StyleName))
            {
                return true;
            }

            if (!string.IsNullOrEmpty(styleElement.StyleName))
            {
                if (styleElement.Style != null)
                {
                    return styleElement.Style.Name != styleElement.StyleName;
                }
                else
                {
                    return true;
                }
            }

            return false;
        }

        internal void StyleRepository_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Added styles need no handling here. Each removed style is told it left the document.
            // Other collection actions, such as Reset or Replace, are ignored.
            if (e.Action == NotifyCollectionChangedAction.Add)
            {
                return;
            }

            if (e.Action == NotifyCollectionChangedAction.Remove)
            {
                foreach (StyleDefinition style in e.OldItems)
                {
                    style.OnStyleRemovedFromDocument();
                }
            }
        }

        internal void EnsureValidPositionCallback(DocumentPosition p, Func<bool> isMoveForwardFunc)
        {
            // Nothing is done until layout boxes exist or when the position is already valid. The
            // position's change events are suspended while it moves and resumed in finally without
            // raising them.
            if (p.DocumentBox == null || !p.DocumentBox.AreLayoutBoxesCreatedFromContent)
            {
                return;
            }

            if (DocumentPosition.IsValidPosition(p))
            {
                return;
            }

            p.SuspendChangeEvents();
            try
            {
                bool lastDirectionWasForward = false;
                bool isMoveForward = isMoveForwardFunc();

                while (!DocumentPosition.IsValidPosition(p))
                {
                    // Inside a skip range the position jumps past it: to its end plus one step
                    // when moving forward, or to its start when moving backward.
                    if (DocumentPosition.IsPositionInSkipPositionRange(p))
                    {
                        if (isMoveForward)
                        {
                            p.MoveToSkipPositionsRangeEnd();
                            p.MoveToNext();
                        }
                        else
                        {
                            p.MoveToSkipPositionsRangeStart();
                        }
                    }
                    else if (isMoveForward)
                    {
                        // When a step fails at a document boundary, the direction reverses once.
                        // The flag is set on that first reversal, so a second failed step breaks
                        // the loop and may leave the position invalid.
                        if (!p.MoveToNext())
                        {
                            isMoveForward = false;

                            if (lastDirectionWasForward)
                            {
                                break;
                            }

                            lastDirectionWasForward = true;
                        }
                    }
                    else
                    {
                        if (!p.MoveToPrevious())
                        {
                            isMoveForward = true;

                            if (lastDirectionWasForward)
                            {
                                break;
                            }

                            lastDirectionWasForward = true;
                        }
                    }
                }
            }
            finally
            {
                p.ResumeChangeEvents(false);
            }
        }

        internal void EnsureDocumentDefaultValues()
        {
            // Only properties not already set on the document style are filled in: line spacing
            // 1.15, spacing after 0, font size 16, Verdana, and normal weight and style. Values
            // already set are left alone.
            if (!this.Style.IsPropertySet(Paragraph.LineSpacingProperty))
            {
                this.Style.SetPropertyValue(Paragraph.LineSpacingProperty, 1.15);
            }
            if (!this.Style.IsPropertySet(Paragraph.SpacingAfterProperty))
            {
                this.Style.SetPropertyValue(Paragraph.SpacingAfterProperty, 0d);
            }
            if (!this.Style.IsPropertySet(Span.FontSizeProperty))
            {
                this.Style.SetPropertyValue(Span.FontSizeProperty, 16d);
            }
            if (!this.Style.IsPropertySet(Span.FontFamilyProperty))
            {
                this.Style.SetPropertyValue(Span.FontFamilyProperty, new FontFamily("Verdana"));
            }
            if (!this.Style.IsPropertySet(Span.FontWeightProperty))
            {
                this.Style.SetPropertyValue(Span.FontWeightProperty, FontWeights.Normal);
            }
            if (!this.Style.IsPropertySet(Span.FontStyleProperty))
            {
                this.Style.SetPropertyValue(Span.FontStyleProperty, FontStyles.Normal);
            }
        }

        /// <summary>
        /// Measures and arranges the current document in the default document size.
        /// </summary>
        public void MeasureAndArrangeInDefaultSize()
        {
            // Header and footer documents are laid out before the main document. No child
            // documents are returned until the main layout box exists and is non-empty.
            foreach (RadDocument childDocument in this.GetAllChildDocuments())
            {
                childDocument.MeasureAndArrangeInDefaultSize();
            }

            // Measures against the maximum document size, then arranges at the origin with the
            // size the measure produced.
            this.Measure(RadDocument.MAX_DOCUMENT_SIZE);
            this.Arrange(new RectangleF(PointF.Empty, this.DesiredSize));
        }

        /// <summary>
        /// Prevents updating the document layout until <see cref="EndUpdate()"/> is called. Can be called multiple times, in which case the <see cref="EndUpdate()"/> method should be called the same number of times.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void BeginUpdate()
        {
            this.suspendLayoutCount++;
        }

        /// <summary>
        /// Ends the suspend layout state. Can be called multiple times, in which case the <see cref="BeginUpdate()"/> method should be called the same number of times.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void EndUpdate()
        {
            // Layout is updated only when the count returns to exactly zero. A PresentationChanged
            // event deferred during the suspension is raised then. An unbalanced call from zero is
            // clamped back to zero without updating.
            this.suspendLayoutCount--;

            if (suspendLayoutCount == 0)
            {
                this.DocumentLayoutBox.UpdateLayout();

                if (this.presentationChangeSuspended)
                {
                    this.presentationChangeSuspended = false;
                    this.OnPresentationChanged(new PresentationChangedEventArgs());
                }
            }
            else if (suspendLayoutCount < 0)
            {
                suspendLayoutCount = 0;
            }
        }

        internal void BeginModifyingDocument()
        {
            this.modifyingDocumentCounter++;
        }

        internal void EndModifyingDocument()
        {
            // The counter never goes below zero, so extra End calls are ignored.
            if (this.modifyingDocumentCounter > 0)
            {
                this.modifyingDocumentCounter--;
            }
        }

        internal void SuspendCurrentSpanStyleUpdate()
        {
            // Nesting counter with no clamp, so each Suspend needs exactly one Resume.
            this.suspendedCurrentSpanStyleUpdateCount++;
        }

        internal void ResumeCurrentSpanStyleUpdate()
        {
            this.suspendedCurrentSpanStyleUpdateCount--;
        }

        internal void BeginUpdateHeaderFooters()
        {
            this.isUpdatingHeaderFooters = true;
        }

        internal void EndUpdateHeaderFooters()
        {
            // The header/footer update flag is not cleared immediately. Clearing is scheduled
            // through DelayedExecution using DocumentContentChangedInterval in milliseconds, for
            // example 500 for an interval of half a second.
            new DelayedExecution(() =>
            {
                this.isUpdatingHeaderFooters = false;
            }, (long)this.DocumentContentChangedInterval.TotalMilliseconds).Execute();
        }

        internal IEnumerable<RadDocument> GetAllHeaderFooterDocuments()
        {
            // Returns an empty sequence when there is no layout box or it is empty. Otherwise it
            // collects the document of every header and footer in every section layout box. A
            // document shared by several sections appears once.
            if (this.documentLayoutBox == null || this.documentLayoutBox.IsEmpty)
            {
                return Enumerable.Empty<RadDocument>();
            }

            return this.documentLayoutBox.EnumerateChildrenOfType<SectionLayoutBox>()
                                    .SelectMany(sb => sb.GetAllHeaderFooters())
                                    .Select(hf => hf.HeaderFooter.Document)
                                    .Distinct();
        }

        /// <summary>
        /// Uses the same query as GetAllHeaderFooterDocuments. MeasureAndArrangeInDefaultSize and
        /// ExecuteActionOnAllChildDocuments depend on it.
        /// </summary>
        IEnumerable<RadDocument> GetAllChildDocuments()
        {
            if (this.documentLayoutBox == null || this.documentLayoutBox.IsEmpty)
            {
                return Enumerable.Empty<RadDocument>();
            }

            // Header and footer documents are returned without duplicates. Nothing is returned
            // before layout boxes exist.
            return this.documentLayoutBox.EnumerateChildrenOfType<SectionLayoutBox>()
                                    .SelectMany(sb => sb.GetAllHeaderFooters())
                                    .Select(hf => hf.HeaderFooter.Document)
                                    .Distinct();
        }

        internal void ExecuteActionOnAllChildDocuments(Action<RadDocument> actionOnChildDocument)
        {
            // Runs the action once per distinct header or footer document. It does nothing before
            // the layout box has content.
            foreach (RadDocument childDocument in this.GetAllChildDocuments())
            {
                actionOnChildDocument(childDocument);
            }
        }
    }
}
