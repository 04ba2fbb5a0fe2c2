namespace Telerik.WinForms.Documents.Model
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Windows;
    using System.Windows.Markup;
    using Telerik.WinForms.Documents.History;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Lists;
    using Telerik.WinForms.Documents.Model.BibliographicReferences;
    using Telerik.WinForms.Documents.Model.Code;
    using Telerik.WinForms.Documents.Model.Notes;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.Model.Themes;
    using Telerik.WinForms.Documents.Selection;
    using Telerik.WinForms.Documents.UI;
    using Telerik.WinForms.Documents.Utils;
    using Telerik.WinControls.RichTextEditor.UI;



    /// <summary>
    /// Represents the root container (DOM) for a RadDocument. Serves as a 'DocumentController'.
    /// </summary>
    public partial class RadDocument : DocumentElement, ISupportShouldSerialize, ISupportInitialize, INotifyPropertyChanged
    {
        #region Public API

        /// <summary>
        /// Toggles the display mode of a field using a specified field range start element for identification.
        /// If the field uses the default display mode, it will be changed to the document's field display mode,
        /// or to DisplayName when that mode is also the default. Otherwise it will be changed to show the field code.
        /// </summary>
        /// <param name="fieldStart">The start of the field to change.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.ToggleFieldCodes method instead.")]
        public void ToggleFieldCodes(FieldRangeStart fieldStart)
        {
            // Throws for a null start. The document read below is the field's own document, not
            // necessarily this one.
            Guard.ThrowExceptionIfNull(fieldStart, "fieldStart");

            FieldDisplayMode displayMode;

            // Mapping: Default becomes the document mode, or DisplayName if that mode is also
            // Default. Any explicit mode, including DisplayName or Result, becomes Code. So
            // repeated toggling does not cycle back to Default.
            if (fieldStart.Field.DisplayMode == FieldDisplayMode.Default)
            {
                displayMode = fieldStart.Field.Document.FieldsDisplayMode;
                if (displayMode == FieldDisplayMode.Default)
                {
                    displayMode = FieldDisplayMode.DisplayName;
                }
            }
            else
            {
                displayMode = FieldDisplayMode.Code;
            }

            this.ChangeFieldDisplayModePublicSubstitute(fieldStart, displayMode);
        }

        /// <summary>
        /// Inserts the <see cref="Field"/> in the document at the current insertion point with the specified field result.
        /// </summary>
        /// <param name="field">The field to be inserted.</param>
        /// <returns>True if the insertion was successful, otherwise false.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertField method instead.")]
        public bool InsertField(Field field)
        {
            return this.InsertFieldPublicSubstitute(field);
        }

        /// <summary>
        /// Inserts the <see cref="Field"/> in the document at the current insertion point with the specified field result.
        /// </summary>
        /// <param name="field">The field to be inserted.</param>
        /// /// <param name="displayMode">Determines the default DisplayMode of field. Setting <see cref="Field.DisplayMode"/> overwrites this value.</param>
        /// <returns>True if the insertion was successful, otherwise false.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertField method instead.")]
        public bool InsertField(Field field, FieldDisplayMode displayMode)
        {
            if (field == null)
            {
                throw new ArgumentNullException("field");
            }

            return this.InsertFieldPublicSubstitute(field, displayMode);
        }

        /// <summary>
        /// Updates the <see cref="Field"/> using a specified field range start element for identification. 
        /// This method will update the preview text based on the current field instruction code, and will also 
        /// update any nested fields.
        /// </summary>
        /// <param name="fieldStart">The beginning of the field to update.</param>
        [Obsolete("Use RadDocumentEditor.UpdateField method instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void UpdateField(FieldRangeStart fieldStart)
        {
            if (fieldStart == null)
            {
                throw new ArgumentNullException("fieldStart");
            }

            this.UpdateFieldPublicSubstitute(fieldStart);
        }

        /// <summary>
        /// Updates all <see cref="Field"/>s in the document using the current display modes which are not explicitly changed independently. 
        /// This method will update the preview text based on the current field instruction code, and will also 
        /// update any nested fields.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.UpdateAllFields method instead.")]
        public void UpdateAllFields()
        {
            this.UpdateAllFieldsPublicSubstitute();
        }

        /// <summary>
        /// Updates all <see cref="Field"/>s in the document. 
        /// This method will update the preview text based on the current field instruction code, and will also 
        /// update any nested fields.
        /// </summary>
        /// <param name="displayMode">Sets the display mode for all fields which are not currently explicitly changed independently. Changes do no outlive update.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.UpdateAllFields method instead.")]
        public void UpdateAllFields(FieldDisplayMode displayMode)
        {
            this.UpdateAllFieldsPublicSubstitute(displayMode);
        }

        /// <summary>
        /// Changes the display mode of the <see cref="Field"/> and all nested fields to the specified one using a specified field range start element for identification.
        /// </summary>
        /// <param name="fieldStart">The field start element to use for locatning the field.</param>
        /// <param name="displayMode">The display mode to which the fields will be changed.</param>
        [Obsolete("Use RadDocumentEditor.ChangeFieldDisplayMode method instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void ChangeFieldDisplayMode(FieldRangeStart fieldStart, FieldDisplayMode displayMode)
        {
            if (fieldStart == null)
            {
                throw new ArgumentNullException("fieldStart");
            }

            this.ChangeFieldDisplayModePublicSubstitute(fieldStart, displayMode);
        }

        /// <summary>
        /// Changes the display mode of all <see cref="Field"/>s in the document to the specified one and sets this mode as the document's FieldDisplayMode.
        /// </summary>
        /// <param name="displayMode">The display mode to use for all fields.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.ChangeAllFieldsDisplayMode method instead.")]
        public void ChangeAllFieldsDisplayMode(FieldDisplayMode displayMode)
        {
            this.ChangeAllFieldsDisplayModePublicSubstitute(displayMode);
        }

        /// <summary>
        /// Changes the currently used BibliographicReferencesStyle but does not change the format of the already added Bibliography fields.
        /// </summary>
        /// <param name="newBibliographicStyle">New style to be applied.</param>
        [Obsolete("Use RadDocumentEditor.ChangeBibliographicStyle method instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void ChangeBibliographicStyle(BibliographicReferenceStyleBase newBibliographicStyle)
        {
            if (newBibliographicStyle == null)
            {
                throw new ArgumentNullException("newBibliographicStyle");
            }

            // Runs as a direct change through ExecuteDirectChange, unlike the other obsolete
            // wrappers here, which call their substitutes directly.
            this.ExecuteDirectChange(() =>
            {
                return this.ChangeBibliographicStylePublicSubstitute(newBibliographicStyle);
            });
        }

        #region Document API

        /// <summary>
        /// Inserts the specified section break type with the specified style and at the specified position in the document.
        /// </summary>
        /// <param name="position">The position where the section break will be inserted.</param>
        /// <param name="style">The StyleDefinition of the new section.</param>
        /// <param name="sectionBreakType">The type of the section break that will be inserted.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use RadDocumentEditor.InsertSectionBreak method instead.")]
        public void InsertSectionBreak(DocumentPosition position, StyleDefinition style, SectionBreakType sectionBreakType)
        {
            this.InsertSectionPublicSubstitute(position, style, sectionBreakType);
        }

        #endregion
        #endregion

        #region Internal Properties

        /// <summary>
        /// Gets or sets the layout box from the main document which this document is associated with.
        /// </summary>
        internal Layout.LayoutBox AssociatedLayoutBoxInMainDocument { get; set; }

        internal RadDocument MainDocument
        {
            get
            {
                return this.mainDocument;
            }
            set
            {
                // The Changing and Changed hooks run only on an actual change. The old link is
                // torn down before the field moves, and the new link is built after it moves.
                if (this.mainDocument != value)
                {
                    this.OnMainDocumentChanging();
                    this.mainDocument = value;
                    this.OnMainDocumentChanged();
                }
            }
        }

        private void OnMainDocumentChanged()
        {
            // When the document is detached (set to null) there is nothing to register. Detaching
            // is fully handled by OnMainDocumentChanging.
            if (this.mainDocument == null)
            {
                return;
            }

            //register all styles here from all sections with the main document
            this.mainDocument.StyleRepository.CopyMissingStylesFrom(this.styleRepository);

            foreach (StyleDefinition style in this.styleRepository)
            {
                // A copy is taken because OnStyleRemovedFromDocument and the name-change handling
                // may change ReferencedElements during the loop.
                IElementWithStyle[] referencedElements = style.ReferencedElements.ToArray();
                for (int i = 0; i < referencedElements.Length; i++)
                {
                    IElementWithStyle element = referencedElements[i];
                    DocumentElementPropertiesBase elementProperties = element as DocumentElementPropertiesBase;
                    // Properties owned by the RadDocument itself are skipped. Only content
                    // elements are rebound by name to the main document's styles.
                    if (elementProperties != null && elementProperties.OwnerDocumentElement.GetType() != typeof(RadDocument))
                    {
                        element.OnStyleRemovedFromDocument();
                        this.OnDocumentElementStyleNameChanged(element);
                    }
                }
            }

            // Elements still waiting for a style name are handed to the main repository, which is
            // now the one StyleRepository returns.
            this.styleRepository.MoveElementsWaitingForStyleToCollection(this.mainDocument.StyleRepository);
        }

        private void OnMainDocumentChanging()
        {
            if (this.mainDocument == null)
            {
                return;
            }

            // Clears the field first so that the main-document-forwarding getters
            // (StyleRepository, Properties and the rest) resolve to this document's own values
            // while styles are detached. The field is restored at the end of the method.
            RadDocument mainDocument = this.mainDocument;
            this.mainDocument = null;

            //update all styles in the main document in order to get the effective properties for the elements
            mainDocument.BeginStylesUpdate();

            // Elements still waiting for a style name that the main repository never resolved are
            // moved to the local repository's waiting list. Otherwise they would stay registered
            // with a document they are leaving.
            foreach (var element in this.EnumerateChildrenOfType<DocumentElement>())
            {
                // The document itself and its sections are skipped. Only content elements carry
                // style names that need to be re-registered here.
                if (element is RadDocument || element is Section)
                {
                    continue;
                }

                if (element.Style == null && !string.IsNullOrEmpty(element.StyleName))
                {
                    mainDocument.StyleRepository.UnregisterElementWaitingForStyle(element.Properties);
                    this.styleRepository.RegisterElementWaitingForStyle(element.Properties);
                }
            }

            //all elements that are associated with a style use that style instead of the local one
            foreach (StyleDefinition style in mainDocument.styleRepository)
            {
                // The referenced elements are copied to an array because the loop removes entries
                // from style.ReferencedElements. Enumerating the live collection while removing
                // from it would fail.
                IElementWithStyle[] referencedElements = style.ReferencedElements.ToArray();
                for (int i = 0; i < referencedElements.Length; i++)
                {
                    IElementWithStyle element = referencedElements[i];
                    DocumentElementPropertiesBase elementProperties = element as DocumentElementPropertiesBase;
                    // Only elements whose root document is this sub-document are detached.
                    // Elements belonging to the main document or to other sub-documents keep their
                    // style.
                    if (elementProperties != null && elementProperties.OwnerDocumentElement != null && elementProperties.OwnerDocumentElement.GetRootDocument() == this)
                    {
                        style.ReferencedElements.Remove(elementProperties);
                        // The name must be read before Style is cleared, because it comes from the
                        // style object itself.
                        string styleName = elementProperties.Style.Name;
                        elementProperties.Style = null;
                        // Name-change notification is disabled around the reassignment, so
                        // restoring the same name does not trigger the style-name-changed
                        // handling. The element is then parked as waiting for a style with that
                        // name in the local repository.
                        elementProperties.DisableDocumentElementStyleNameChanged();
                        elementProperties.StyleName = styleName;
                        elementProperties.EnableDocumentElementStyleNameChanged();
                        this.styleRepository.RegisterElementWaitingForStyle(element);
                    }
                }
            }

            // Must pair with the BeginStylesUpdate call above, including when no element was
            // detached.
            mainDocument.EndStylesUpdate();
            // Restores the old main document, so the setter's own assignment of the new value
            // happens after both Changing and Changed logic run against the right targets.
            this.mainDocument = mainDocument;
        }

        internal StyleDefinition HyperlinkStyle
        {
            get
            {
                return this.StyleRepository.GetValueOrNull(RadDocumentDefaultStyles.HyperlinkStyleName, true);
            }
        }

        internal bool HasBeenMeasured
        {
            get
            {
                if (this.documentLayoutBox != null)
                {
                    return this.documentLayoutBox.AreLayoutBoxesCreatedFromContent;
                }
                return false;
            }
        }
        #endregion

        /// <summary>
        /// Gets or sets the collection of defined bibliographic sources.
        /// </summary>
        [XamlCompositePropertySerializable]
        public NotifiableCollection<BibliographicSource> BibliographicSources
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the list styles which are only defined in the ListManager but not used anywhere in the document.
        /// Because serialization is leveraging public properties and we don't want this collection to be serialized internals are not used.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [XamlCompositePropertySerializable]
        public List<ListStyle> ListStyles { get; set; }

        internal Dictionary<int, ListStyle> ListStylesInUse { get; private set; }

        internal Dictionary<int, Telerik.WinForms.Documents.Lists.DocumentList> DocumentLists { get; private set; }

        /// <summary>
        /// Gets the Bibliographic styles that will be used to format BibliographicSource objects.
        /// </summary>
        public Dictionary<string, BibliographicReferenceStyleBase> BibliographicStyles
        {
            get;
            set;
        }

        /// <summary>
        /// Gets and sets the selected bibliographic style.
        /// </summary>
        [XamlSerializable("")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public string SelectedBibliographicStyleName
        {
            get
            {
                return selectedBibliographicStyleName;
            }
            set
            {
                // A name with no matching registered style, or one mapped to null, is ignored
                // silently, so the selection stays unchanged. The name field is updated only
                // through the SelectedBibliographicStyle setter.
                if (selectedBibliographicStyleName != value)
                {
                    BibliographicReferenceStyleBase style;
                    if (value != null && this.BibliographicStyles.TryGetValue(value, out style) && style != null)
                    {
                        SelectedBibliographicStyle = style;
                    }
                }
            }
        }

        /// <summary>
        /// Gets and sets the selected bibliographic style.
        /// </summary>
        public BibliographicReferenceStyleBase SelectedBibliographicStyle
        {
            get
            {
                return this.selectedBibliographicStyle;
            }
            set
            {
                // Assigning null when a style is selected dereferences null when reading Key. The
                // name field is always kept in step with the style's Key.
                if (this.selectedBibliographicStyle != value)
                {
                    this.selectedBibliographicStyle = value;
                    this.selectedBibliographicStyleName = this.SelectedBibliographicStyle.Key;
                }
            }
        }

        private void AddBibliographicReferenceStyles()
        {
            // Dictionary.Add throws on a duplicate key, so calling this twice on the same
            // dictionary throws. APA is the style selected after this call.
            APAFifthEditionStyle apaFifth = new APAFifthEditionStyle();
            this.BibliographicStyles.Add(apaFifth.Key, apaFifth);

            HarvardAnglia2008Style harvard = new HarvardAnglia2008Style();
            this.BibliographicStyles.Add(harvard.Key, harvard);

            ISO690_FirstElementAndDateStyle iso690 = new ISO690_FirstElementAndDateStyle();
            this.BibliographicStyles.Add(iso690.Key, iso690);

            this.SelectedBibliographicStyle = apaFifth;
        }

        /// <summary>
        /// Gets the <see cref="ListManager"/> which is used to customize <see cref="DocumentList"/> instances.
        /// </summary>
        public ListManager ListManager
        {
            get
            {
                // Created lazily on first access and kept for the life of the document.
                if (this.listManager == null)
                {
                    this.listManager = new ListManager(this);
                }
                return this.listManager;
            }
        }

        /// <summary>
        /// Gets or sets the lists definitions which are only defined in the ListManager but not used anywhere in the document.
        /// Because serialization is leveraging public properties and we don't want this collection to be serialized internals are not used.
        /// </summary>
        [XamlCompositePropertySerializable]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public List<ListSerializationData> Lists { get; set; }

        /// <summary>
        /// Gets or sets the captions which are only defined in the capition manager but not used ancy where in the document.
        /// Because serialization is leveraging public properties and we don't want this colleaction to be serialized internals are not used.
        /// </summary>
        [XamlCompositePropertySerializable]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public List<CaptionDefinition> Captions { get; set; }

        /// <summary>
        /// Gets or sets the document protection settings.
        /// </summary>
        [XamlCompositePropertySerializable]
        public DocumentProtectionSettings ProtectionSettings
        {
            get
            {
                return this.protectionSettings;
            }
            set
            {
                // Null is rejected. The handler is moved from the old settings instance to the new
                // one, so only the current instance can raise changes here. Assigning the same
                // instance does nothing.
                Guard.ThrowExceptionIfNull(value, "value");
                if (this.protectionSettings == value)
                {
                    return;
                }

                if (this.protectionSettings != null)
                {
                    this.protectionSettings.PropertyChanged -= this.ProtectionSettings_PropertyChanged;
                }

                this.protectionSettings = value;
                this.protectionSettings.PropertyChanged += this.ProtectionSettings_PropertyChanged;
                this.OnProtectionSettingsChanged();
            }
        }

        /// <summary>
        /// Gets or sets the layout mode for the current document. 
        /// </summary>
        [XamlSerializable]
        public DocumentLayoutMode LayoutMode
        {
            get
            {
                return this.layoutMode;
            }
            set
            {
                // Reads documentLayoutBox without a null check, so this setter requires the layout
                // box to exist. The getter of HasBeenMeasured does check for null.
                if (this.layoutMode == value)
                {
                    return;
                }

                // This is read before the mode changes. The caret is anchored to a box index only
                // when boxes already exist, and then restored after re-layout. If the document was
                // never measured, there are no boxes to anchor to.
                bool layoutBoxesCreated = this.documentLayoutBox.AreLayoutBoxesCreatedFromContent;
                if (layoutBoxesCreated)
                {
                    this.CaretPosition.AnchorToCurrentBoxIndex();
                }

                this.layoutMode = value;
                // Measure and arrange are both invalidated before the change notification, so
                // handlers see a layout that is already marked dirty.
                this.documentLayoutBox.InvalidateMeasure();
                this.documentLayoutBox.InvalidateArrange();

                this.OnLayoutModeChanged();

                if (layoutBoxesCreated)
                {
                    // The argument true is passed to RestorePositionFromBoxIndex. Its effect is
                    // defined by DocumentPosition.
                    this.CaretPosition.RestorePositionFromBoxIndex(true);
                }
            }
        }

        #region Default style settings

        /// <inheritdoc/>
        [Browsable(false)]
        [Obsolete("Use RadDocument's Style property instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override StyleDefinition DefaultStyleSettings
        {
            get
            {
                return this.Style;
            }
            internal set
            {
                Guard.ThrowExceptionIfNull(value, "DefaultStyleSettings");
                this.Style = value;
            }
        }

        #endregion

        #region Symbols display

        /// <summary>
        /// Gets or sets a value indicating whether formatting symbols should be rendered.
        /// </summary>
        public bool ShowFormattingSymbols
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether bookmark symbols should be rendered.
        /// </summary>
        public bool ShowBookmarks
        {
            get;
            set;
        }

        #endregion

        #region Other properties

        /// <summary>
        /// Gets a value indicating whether this document (or one of its ancestor documents) has an opened set of nested change commands.
        /// </summary>
        public bool StructureChangeInProgress
        {
            get
            {
                return this.structureChangeInProgressCount > 0;
            }
        }

        /// <summary>
        /// Gets the <see cref="DocumentLayoutBox"/> associated with this <see cref="RadDocument"/>.
        /// </summary>
        public DocumentLayoutBox DocumentLayoutBox
        {
            get
            {
                return this.documentLayoutBox;
            }
        }

        /// <summary>
        /// Gets the sections of this <see cref="RadDocument"/>.
        /// </summary>
        public SectionCollection Sections
        {
            get
            {
                return this.sections;
            }
        }

        /// <summary>
        /// Gets the current caret position.
        /// </summary>
        public DocumentPosition CaretPosition
        {
            get
            {
                if (caretPosition == null)
                {
                    // Created lazily. It is bound to the current documentLayoutBox at the time of
                    // the first access.
                    this.caretPosition = new DocumentPosition(this.documentLayoutBox, true, this.EnsureValidPositionCallback);
                }
                return this.caretPosition;
            }
        }

        /// <summary>
        /// Gets the area that the document requested during the last layout cycle.
        /// </summary>
        public SizeF DesiredSize
        {
            get
            {
                return this.documentLayoutBox.DesiredSize;
            }
        }

        /// <summary>
        /// Gets the history service for this document.
        /// </summary>
        public DocumentHistory History
        {
            get
            {
                return this.history;
            }
        }

        /// <summary>
        /// Gets the document selection.
        /// </summary>
        public DocumentSelection Selection
        {
            get
            {
                if (this.documentSelection == null)
                {
                    this.documentSelection = new DocumentSelection(this);
                }
                return this.documentSelection;
            }
        }

        /// <summary>
        /// Gets document content changed interval - when the OnDocumentContentChanged method is called, 
        /// it waits this interval before actually triggering document changed event.
        /// </summary>
        public TimeSpan DocumentContentChangedInterval
        {
            get
            {
                return this.documentContentChangedInterval;
            }
            set
            {
                this.documentContentChangedInterval = value;
                // The executor may not exist yet. The stored interval is kept in the field for
                // when it is created, and applied immediately to an executor that already exists.
                if (this.contentChangedExecutor != null)
                {
                    this.contentChangedExecutor.WaitInterval = this.documentContentChangedInterval;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the headers and footers have different
        /// content on odd and even pages. If set to true, the ones which are applicable
        /// only when odd or even pages are used, otherwise they are not used.
        /// </summary>
        [XamlSerializable(false)]
        public bool HasDifferentEvenAndOddHeadersFooters
        {
            get
            {
                return this.hasDifferentEvenAndOddHeadersFooters;
            }
            set
            {
                if (this.hasDifferentEvenAndOddHeadersFooters == value)
                {
                    return;
                }
                // A header and footer change affects page layout, so every section's boxes are
                // invalidated. Nothing happens when the value is unchanged.
                this.hasDifferentEvenAndOddHeadersFooters = value;
                foreach (Section section in this.Sections)
                {
                    section.InvalidateAssociatedBoxesLayout();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the track changes feature is enabled.
        /// </summary>
        [XamlSerializable(false)]
        public bool IsTrackChangesEnabled { get; set; }

        internal bool IsModifyingDocument
        {
            get
            {
                return this.modifyingDocumentCounter > 0;
            }
        }

        internal bool IsCurrentSpanStyleUpdateSuspended
        {
            get
            {
                return this.suspendedCurrentSpanStyleUpdateCount > 0;
            }
        }

        internal bool IsPaginationSuspended
        {
            get
            {
                return this.isPagenationSuspended;
            }
            set
            {
                // Every section is invalidated only when the flag actually flips.
                if (isPagenationSuspended != value)
                {
                    isPagenationSuspended = value;
                    foreach (Section section in this.Sections)
                    {
                        section.InvalidateAssociatedBoxesLayout();
                    }
                }
            }
        }

        internal bool IsInHeaderFooterEditMode
        {
            get
            {
                return this.isInHeaderFooterEditMode;
            }
            set
            {
                if (isInHeaderFooterEditMode != value)
                {
                    // OnPresentationChanging is raised before the flag changes and
                    // OnPresentationChanged after the sections are invalidated, so listeners see
                    // the state before and after the change.
                    this.OnPresentationChanging();
                    this.isInHeaderFooterEditMode = value;

                    foreach (Section section in this.Sections)
                    {
                        section.InvalidateAssociatedBoxesLayout();
                    }

                    this.OnPresentationChanged(new PresentationChangedEventArgs());
                }
            }
        }

        internal string HyperlinkToolTipFormatString
        {
            get;
            set;
        }

        internal HyperlinkNavigationMode HyperlinkNavigationMode
        {
            get;
            set;
        }

        #endregion

        /// <summary>
        /// Gets or sets the padding for the <see cref="DocumentLayoutMode.FlowPage"/> mode.
        /// </summary>
        public Padding FlowModePadding
        {
            get
            {
                return this.flowModePadding;
            }
            set
            {
                // Every section is re-laid out only when the padding actually changes.
                if (this.flowModePadding != value)
                {
                    this.flowModePadding = value;

                    foreach (Section section in this.sections)
                    {
                        section.InvalidateAssociatedBoxesLayout();
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets a mode which determines what the fields should be displayed: the result or their code. 
        /// A field displayed with its instructions means that the caret position can be inserted inside it.
        /// Switching this mode to anything but <see cref="FieldDisplayMode.Default"/> will result in the newly inserted 
        /// fields not being to render text until <see cref="Field.UpdateField"/> or <see cref="RadDocument.UpdateAllFields()"/> 
        /// is explicitly called.
        /// </summary>
        public FieldDisplayMode FieldsDisplayMode
        {
            get
            {
                // A sub-document always reports its main document's mode. Values set on the
                // sub-document are stored but take effect only while it has no main document.
                if (this.MainDocument != null)
                {
                    return this.MainDocument.FieldsDisplayMode;
                }

                return this.fieldsDisplayMode;
            }
            set
            {
                this.fieldsDisplayMode = value;
            }
        }

        internal bool IsLayoutSuspended
        {
            get
            {
                return this.suspendLayoutCount > 0;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the <see cref="RadDocument"/> is empty.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                // A document with no children is empty. With two or more sections it is never
                // empty, even if every section has no content.
                if (this.Children.IsEmpty)
                {
                    return true;
                }

                Section firstSection = this.Sections.First;
                // First is null only when the children are not sections.
                if (firstSection == null || firstSection.NextSibling != null)
                {
                    return false;
                }
                return firstSection.IsEmpty;
            }
        }

        /// <summary>
        /// Gets the document's mail merge data source.
        /// </summary>
        public MailMergeDataSource MailMergeDataSource
        {
            get
            {
                if (this.MainDocument != null)
                {
                    return this.MainDocument.MailMergeDataSource;
                }

                return this.mailMergeDataSource;
            }
        }

        /// <summary>
        /// Gets or sets whether the read-only ranges should be highlighted.
        /// </summary>
        public bool ShowReadOnlyRangesHighlight
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets whether the MergeField ranges should be highlighted.
        /// </summary>
        public bool ShowMergeFieldsHighlight
        {
            get;
            set;
        }

        #region Properties

        internal override DocumentElementPropertiesBase Properties
        {
            get
            {
                // A sub-document uses the main document's properties only when linked and opted
                // in. ShouldUseMainDocumentStyleProperties is always false while there is no main
                // document.
                if (this.MainDocument != null && this.ShouldUseMainDocumentStyleProperties)
                {
                    return this.MainDocument.Properties;
                }

                return this.properties;
            }
        }

        internal bool ShouldUseMainDocumentStyleProperties
        {
            get
            {
                if (this.MainDocument == null)
                {
                    return false;
                }

                return this.shouldUseMainDocumentStyleProperties;
            }
            set
            {
                this.shouldUseMainDocumentStyleProperties = value;
            }
        }

        internal override bool UseStyleToEvaluateProperties
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Gets the style repository for this document.
        /// </summary>
        public StyleCollection StyleRepository
        {
            get
            {
                // Sub-documents share one style repository, the main one. The local repository is
                // used only by the attach and detach logic above.
                if (this.MainDocument != null)
                {
                    return this.MainDocument.StyleRepository;
                }

                return this.styleRepository;
            }
        }

        private bool StylesUpdateSuspended
        {
            get
            {
                return this.stylesUpdateSuspended > 0;
            }
        }

        /// <summary>
        /// Gets or sets the style definitions which are only defined in the StyleRepository but not used anywhere in the document.
        /// Because serialization is leveraging public properties and we don't want this colleaction to be serialized internals are not used.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [XamlCompositePropertySerializable]
        public List<StyleDefinition> Styles { get; set; }

        /// <summary>
        /// Gets or sets the <see cref="Theme"/> definition of the <see cref="RadDocument"/>.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [XamlCompositePropertySerializable]
        public Theme Theme { get; set; }



        #endregion

        /// <summary>
        /// Gets all defined captions.
        /// </summary>
        public Dictionary<string, CaptionDefinition> CaptionDefinitions { get; private set; }

        /// <summary>
        /// Gets the custom document variables collection.
        /// </summary>
        public DocumentVariableCollection DocumentVariables
        {
            get
            {
                if (this.MainDocument != null)
                {
                    return this.MainDocument.DocumentVariables;
                }

                return this.documentVariables;
            }
        }

        /// <summary>
        /// Used for serialization only. Do not use.
        /// </summary>
        [XamlCompositePropertySerializable]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public List<DocumentVariableInfo> DocumentVariableList { get; set; }

        /// <summary>
        /// Gets or sets a value specifying which line breaking rules to use.
        /// </summary>
        public LineBreakingRuleLanguage LineBreakingRuleLanguage
        {
            get
            {
                // The getter forwards to the main document, but the setter always writes the local
                // field and invalidates local paragraphs. On a linked sub-document, a set value
                // has no visible effect until the document is detached.
                if (this.MainDocument != null)
                {
                    return this.MainDocument.LineBreakingRuleLanguage;
                }
                return lineBreakingRuleLanguage;
            }
            set
            {
                if (this.lineBreakingRuleLanguage != value)
                {
                    this.lineBreakingRuleLanguage = value;
                    this.InvalidateAllParagraphsLayout();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value specifying whether strict line breaking rules should be used.
        /// </summary>
        [XamlSerializable(false)]
        public bool IsStrictLineBreakingRuleEnabled
        {
            get
            {
                if (this.MainDocument != null)
                {
                    return this.MainDocument.IsStrictLineBreakingRuleEnabled;
                }
                return this.isStrictLineBreakingRuleEnabled;
            }
            set
            {
                if (this.isStrictLineBreakingRuleEnabled != value)
                {
                    this.isStrictLineBreakingRuleEnabled = value;
                    this.InvalidateAllParagraphsLayout();
                }
            }
        }

        /// <summary>
        /// Gets or sets custom new line rule that forbids new lines to start with given set of characters.
        /// </summary>
        [XamlCompositePropertySerializable]
        public LineBreakingRule NoLineBreaksBeforeRule
        {
            get
            {
                if (this.MainDocument != null)
                {
                    return this.MainDocument.NoLineBreaksBeforeRule;
                }
                return this.noLineBreaksBeforeRule;
            }
            set
            {
                if (this.noLineBreaksBeforeRule != value)
                {
                    this.noLineBreaksBeforeRule = value;
                    this.InvalidateAllParagraphsLayout();
                }
            }
        }

        /// <summary>
        /// Gets or sets custom new line rule that forbids new lines to end with given set of characters.
        /// </summary>
        [XamlCompositePropertySerializable]
        public LineBreakingRule NoLineBreaksAfterRule
        {
            get
            {
                if (this.MainDocument != null)
                {
                    return this.MainDocument.NoLineBreaksAfterRule;
                }
                return this.noLineBreaksAfterRule;
            }
            set
            {
                if (this.noLineBreaksAfterRule != value)
                {
                    this.noLineBreaksAfterRule = value;
                    this.InvalidateAllParagraphsLayout();
                }
            }
        }


        /// <summary>
        /// Gets or sets the code formatter used to stylize code inserted in a <see cref="CodeBlock"/>.
        /// When set to null, the code is rendered without formatting.
        /// </summary>
        public CodeFormatter CodeFormatter { get; set; }

        /// <summary>
        /// Gets or sets the default width of the tab in document units.
        /// The tab stop position will default to multiples of this value when no explicit tab stop positions are specified in a <see cref="TabStop"/>.
        /// </summary>
        [XamlSerializable]
        public double DefaultTabWidth
        {
            get
            {
                return this.properties.DefaultTabWidth;
            }
            set
            {
                // The value is written even when it is equal to the old one. Layout is invalidated
                // only on a real change.
                double oldValue = this.properties.DefaultTabWidth;
                this.properties.DefaultTabWidth = value;
                if (oldValue != value)
                {
                    this.InvalidateAllParagraphsLayout();
                }
            }
        }

        /// <summary>
        /// Gets or sets size of the page for new sections.
        /// </summary>
        [XamlSerializable]
        public Telerik.WinControls.RichTextEditor.UI.Size SectionDefaultPageSize
        {
            get
            {
                return this.properties.SectionDefaultPageSize;
            }
            // These section defaults write straight to the local properties with no layout
            // invalidation. They apply only to sections created afterwards.
            set
            {
                this.properties.SectionDefaultPageSize = value;
            }
        }

        /// <summary>
        /// Gets or sets margin for the page of new sections.
        /// </summary>
        [XamlSerializable]
        public Padding SectionDefaultPageMargin
        {
            get
            {
                return this.properties.SectionDefaultPageMargin;
            }
            set
            {
                this.properties.SectionDefaultPageMargin = value;
            }
        }

        /// <summary>
        /// Gets or sets the page orientation for new sections.
        /// </summary>
        [XamlSerializable]
        public PageOrientation SectionDefaultPageOrientation
        {
            get
            {
                return this.properties.SectionDefaultPageOrientation;
            }
            set
            {
                this.properties.SectionDefaultPageOrientation = value;
            }
        }

        /// <summary>
        /// Gets or sets the default spacing that is added before each paragraph. This value could be overridden using Paragraph.Style property.
        /// </summary>
        /// <remarks>Value should be greater or equal to zero. Default value is 0.</remarks>
        [XamlSerializable]
        public double ParagraphDefaultSpacingBefore
        {
            get
            {
                return this.Style.ParagraphProperties.SpacingBefore;
            }
            // These settings go through Style, not properties, so they follow the document's
            // default style definition.
            set
            {
                this.Style.ParagraphProperties.SpacingBefore = value;
            }
        }

        /// <summary>
        /// Gets or sets the default spacing that is added after each paragraph. This value could be overriden using Paragraph.Style property.
        /// </summary>
        /// <remarks>Value should be greater or equal to zero. Default value is 0.</remarks>
        [XamlSerializable]
        public double ParagraphDefaultSpacingAfter
        {
            get
            {
                return this.Style.ParagraphProperties.SpacingAfter;
            }
            set
            {
                this.Style.ParagraphProperties.SpacingAfter = value;
            }
        }

        /// <summary>
        /// Gets or sets the line spacing (in percents) used when an auto line spacing is applied (<see cref="LineSpacingType"/> set to Auto). 
        /// This value could be overriden using Paragraph.Style property.
        /// </summary>
        /// <remarks>Values lower than or equal to zero will cause the document to use its default line spacing of 1.</remarks>
        [XamlSerializable]
        public double LineSpacing
        {
            get
            {
                return this.Style.ParagraphProperties.LineSpacing;
            }
            set
            {
                this.Style.ParagraphProperties.LineSpacing = value;
            }
        }

        /// <summary>
        /// Gets or sets what kind of space will be left between the lines. Default type is <see cref="LineSpacingType.Auto"/>. 
        /// This value could be overriden using Paragraph.Style poperty.
        /// </summary>
        /// <remarks>Default line spacing type is <see cref="LineSpacingType.Auto"/>.</remarks>
        [XamlSerializable]
        public LineSpacingType LineSpacingType
        {
            get
            {
                return this.Style.ParagraphProperties.LineSpacingType;
            }
            set
            {
                this.Style.ParagraphProperties.LineSpacingType = value;
            }
        }

        /// <summary>
        ///  Gets or sets the number style that will be applied when creating auto-numbered footnotes.
        /// </summary>
        /// <remarks>Default value is <see cref="Lists.ListNumberingFormat.Decimal"/>.</remarks>
        [XamlSerializable(ListNumberingFormat.Decimal)]
        public ListNumberingFormat FootnotesNumberingFormat
        {
            get
            {
                return this.properties.FootnotesNumberingFormat;
            }
            set
            {
                this.properties.FootnotesNumberingFormat = value;
            }
        }

        /// <summary>
        /// Gets or sets the default first number of FootnoteReferences IF <see cref="RadDocument.FootnotesNumberingRestartType"/> is set to <see cref="NumberingRestartType.EachSection"/>, this 
        /// value is used to set the first number of the first FootnoteReference in EVERY section. Otherwise, this property is used only for the first FootnoteReference of the document.
        /// </summary>
        /// <remarks>Default value is 1.</remarks>
        [XamlSerializable(1)]
        public int FootnotesFirstNumber
        {
            get
            {
                return this.properties.FootnotesFirstNumber;
            }
            set
            {
                this.properties.FootnotesFirstNumber = value;
            }
        }

        /// <summary>
        /// Gets or sets the rule for restarting automatic numbering of FootnoteReferences.
        /// </summary>
        /// <remarks>Default value is <see cref="NumberingRestartType.Continuous"/></remarks>
        [XamlSerializable(NumberingRestartType.Continuous)]
        public NumberingRestartType FootnotesNumberingRestartType
        {
            get
            {
                return this.properties.FootnotesNumberingRestartType;
            }
            set
            {
                this.properties.FootnotesNumberingRestartType = value;
            }
        }

        /// <summary>
        /// Gets or sets a value specifying where will footnotes be positioned regardless of the flow of the document.
        /// </summary>
        /// <remarks>Default value is <see cref="FootnotesPosition.PageBottom"/></remarks>
        [XamlSerializable(FootnotesPosition.PageBottom)]
        public FootnotesPosition FootnotesPosition
        {
            get
            {
                return this.properties.FootnotesPosition;
            }
            set
            {
                this.properties.FootnotesPosition = value;
            }
        }

        /// <summary>
        /// Gets or sets the style in which all endnotes will be numbered.
        /// </summary>
        /// <remarks>Default value is <see cref="ListNumberingFormat.LowerRoman"/></remarks>
        [XamlSerializable(ListNumberingFormat.LowerRoman)]
        public ListNumberingFormat EndnotesNumberingFormat
        {
            get
            {
                return this.properties.EndnotesNumberingFormat;
            }
            set
            {
                this.properties.EndnotesNumberingFormat = value;
            }
        }

        /// <summary>
        /// Gets or sets the default first number of EndnoteReferences IF <see cref="RadDocument.EndnotesNumberingRestartType"/> is set to <see cref="NumberingRestartType.EachSection"/>, this 
        /// value is used to set the first number of the first EndnoteReference in EVERY section. Otherwise, this property is used only for the first EndnoteReference of the document.
        /// </summary>
        /// <remarks>Default value is 1.</remarks>
        [XamlSerializable(1)]
        public int EndnotesFirstNumber
        {
            get
            {
                return this.properties.EndnotesFirstNumber;
            }
            set
            {
                this.properties.EndnotesFirstNumber = value;
            }
        }

        /// <summary>
        /// Gets or sets the rule for restarting automatic numbering of EndnoteReference.
        /// </summary>
        /// <remarks>Default value is <see cref="NumberingRestartType.Continuous"/></remarks>
        [XamlSerializable(NumberingRestartType.Continuous)]
        public NumberingRestartType EndnotesNumberingRestartType
        {
            get
            {
                return this.properties.EndnotesNumberingRestartType;
            }
            set
            {
                this.properties.EndnotesNumberingRestartType = value;
            }
        }

        /// <summary>
        /// Gets or sets a value specifying where will endnotes be positioned regardless of the flow of the document.
        /// </summary>
        /// <remarks>Default value is <see cref="EndnotesPosition.DocumentEnd"/></remarks>
        [XamlSerializable(EndnotesPosition.DocumentEnd)]
        public EndnotesPosition EndnotesPosition
        {
            get
            {
                return this.properties.EndnotesPosition;
            }
            set
            {
                this.properties.EndnotesPosition = value;
            }
        }


        #region Explicit interface implemenetations
        /// <summary>
        /// The explicit interface event ignores subscribers. Handlers added through
        /// INotifyPropertyChanged are never stored or called.
        /// </summary>
        event PropertyChangedEventHandler INotifyPropertyChanged.PropertyChanged
        {
            add { }
            remove { }
        }
        #endregion
    }
}
