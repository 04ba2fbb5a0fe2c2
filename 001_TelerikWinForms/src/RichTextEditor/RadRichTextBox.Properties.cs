using System;
using System.ComponentModel;
using System.ComponentModel.Composition.Hosting;
using System.Drawing;
using System.IO.IsolatedStorage;

using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.FormatProviders.Html;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx;
using Telerik.WinForms.Documents.FormatProviders.Pdf;
using Telerik.WinForms.Documents.FormatProviders.Rtf;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.FormatProviders.Xaml;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Proofing;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.UI.TextBlocks;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls;
using Telerik.WinControls.Commands;
using Telerik.WinControls.Data;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.UI.Interfaces;
using Panel = Telerik.WinControls.RichTextEditor.UI.Panel;
using Color = System.Drawing.Color;

namespace Telerik.WinForms.RichTextEditor
{
	/// <summary>
	/// Represents a rich text editor that provides a variety of formatting and styling options.
	/// </summary>
	public partial class RadRichTextBox : FrameworkElement, IDocumentEditorPresenterContainer, IDocumentEditor, ITextInputCommandsHandler, IPrintable
	{
        /// <summary>
        /// Called when a(n) <see cref="T:Telerik.WinForms.Documents.UI.Layers.ProviderUILayerBase" /> is created.
        /// </summary>
        /// <param name="layer">The provider layer.</param>
        /// <param name="container">The container.</param>
        /// <param name="context">The context.</param>
        protected internal virtual void OnProviderUILayerInitialized(ProviderUILayerBase layer, Canvas container, UILayerUpdateContext context)
        {
            if (this.ProviderUILayerInitilized != null) this.ProviderUILayerInitilized(this, new ProviderUILayerInitilizedEventArgs(layer, container, context));
        }

        #region Constructors

        /// <summary>
		/// Initializes a new instance of the <see cref="RadRichTextBox" /> class.
		/// </summary>
		public RadRichTextBox()
		{
            this.hyperlinkPattern = @"^(((http|https|ftp|file)://)|(mailto:)|(\\\\)|(onenote:)|(www\.))(\S+)$";
		    this.emailPattern = @"^[a-z0-9\._%-]+@[a-z0-9\.-]+\.[a-z]{2,4}$";
            this.autoInsertHyperlinks = true;
            this.commentPaneMinWidth = 290.0;

            this.ShouldApplyTheme = true;
            this.Class = "RadRichTextBox";
            this.IsFocusable = true;
            this.ShouldHandleMouseInput = true;

            this.HorizontalAlignment = HorizontalAlignment.Stretch;

            // init MEF catalog
            var types = new Type[] { typeof(TxtFormatProvider), typeof(HtmlFormatProvider), typeof(DocxFormatProvider), typeof(RtfFormatProvider), typeof(PdfFormatProvider), typeof(XamlFormatProvider) };
            // The catalog holds only the explicitly listed types and does not scan assemblies.
            var catalog = new TypeCatalog(types);
            // Sets a shared static catalog, so every editor instance overwrites it with the same
            // six format provider types. A provider left out of this list is not part of the
            // catalog this editor sets up.
            RadCompositionInitializer.Catalog = catalog;

            this.inputHandler = new RichTextEditorInputBehavior(this);

			this.defaultStyleValues = new StyleDefinition(StyleType.Default);
            this.defaultStyleValues.IsCustom = false;

            // The padding copies the flow-mode page margin one side at a time: left, top, right,
            // bottom.
            this.Padding = new Thickness(DocumentDefaultSettings.FLOW_MODE_PAGE_MARGIN.Left, DocumentDefaultSettings.FLOW_MODE_PAGE_MARGIN.Top, DocumentDefaultSettings.FLOW_MODE_PAGE_MARGIN.Right, DocumentDefaultSettings.FLOW_MODE_PAGE_MARGIN.Bottom);

			// ActiveEditor must be set before the document is assigned and the commands are
			// created, because the code that follows reaches the editor through it. It starts as
			// this instance and changes when a header or footer editor becomes active.
			this.ActiveEditor = this;
            this.uiManager = new UIProviderRegistry();
			// The document is created after the UI provider registry, so anything the document
			// setter does with the registry finds it already created.
			this.Document = new RadDocument();
            // Flow is the starting layout mode. Entering header/footer edit mode switches it to
            // Paged.
            this.Document.LayoutMode = DocumentLayoutMode.Flow;
            // The hash of the document created here is remembered so that OnLoaded can tell
            // whether this initial document is still in place.
            this.defaultDocumentId = this.Document.GetHashCode();
			this.currentSpanStyle = new Span();
            // Typing formatting with no active selection is kept on this detached span. Its
            // property changes are routed to the editor through this handler.
            this.currentSpanStyle.PropertyValueChanged += this.CurrentSpanStyle_PropertyValueChanged;

			this.currentParagraphStyle = new Paragraph();
            // The detached paragraph plays the same role as the span above, for paragraph-level
            // properties.
            this.currentParagraphStyle.PropertyValueChanged += this.CurrentParagraphStyle_PropertyValueChanged;

            this.Commands = new RichTextBoxCommands(this);
            // Keeps the main editor's command set apart from Commands, which may be replaced
            // later.
            this.mainEditorCommands = this.Commands;
            this.headerFooterUIContext = new HeaderFooterUIContext();
            // Subscribes to the header/footer UI context events only after that context exists.
            this.AttachToHeaderFooterUIContextEvents();

            this.CurrentEditingContext = new EditingContext(this);

            this.Users = new PermissionInfoCollection();
            // The permission collection starts with an "everyone" entry, so it is never empty at
            // first.
            this.Users.Add(PermissionInfo.CreateEveryonePermissionInfo());
            this.ProtectionAuthenticationProvider = new DefaultCredentialsValidator(this);
            this.ImageSelectionAdornerSettings = new ImageSelectionAdornerSettings();

            this.contentPresenter = new ContentControl();
            // The content presenter and both scroll bars are forced left-to-right no matter how
            // the control is set. Mirroring for right-to-left is handled at paragraph level in
            // OnLoaded.
            this.contentPresenter.RightToLeft = false;
            this.Children.Add(this.contentPresenter);

            this.SetDefaultValueOverride(BackColorProperty, Color.White);
            this.StretchHorizontally = true;
            this.StretchVertically = true;

            this.verticalScrollBar = new RadScrollBarElement();
            this.verticalScrollBar.ScrollType = ScrollType.Vertical;
            this.verticalScrollBar.StretchHorizontally = true;
            this.verticalScrollBar.StretchVertically = true;
            // ClampValue keeps the scroll value inside the scroll bar's range when the extent
            // shrinks.
            this.verticalScrollBar.ClampValue = true;
            // Both scroll bars start collapsed and are shown later only as their visibility
            // settings and the document extent require.
            this.verticalScrollBar.Visibility = ElementVisibility.Collapsed;
            this.verticalScrollBar.RightToLeft = false;
            this.Children.Add(this.verticalScrollBar);

            this.horizontalScrollBar = new RadScrollBarElement();
            this.horizontalScrollBar.ScrollType = ScrollType.Horizontal;
            this.horizontalScrollBar.StretchHorizontally = true;
            this.horizontalScrollBar.StretchVertically = true;
            this.horizontalScrollBar.ClampValue = true;
            this.horizontalScrollBar.Visibility = ElementVisibility.Collapsed;
            this.horizontalScrollBar.RightToLeft = false;
            this.Children.Add(this.horizontalScrollBar);

            this.BorderBrush = new SolidBrush(Color.LightBlue);
            this.BorderThickness = new Thickness(1);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Called when the theme has been applied and all children have been initialized with the element's settings.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // The presenter is created only if none exists yet, so a presenter assigned before the
            // template is applied is not replaced.
            if (this.activeEditorPresenter == null)
            {
                this.InitActiveEditorPresenter(false);
            }
        }

        /// <summary>
        /// Raises the <see cref="FrameworkElement.Loaded" /> event.
        /// </summary>
        protected override void OnLoaded()
        {
            base.OnLoaded();
            // Both the document and its layout box can be null before the first layout. Passing
            // true asks for the measure to be invalidated recursively.
            if (this.document != null && this.document.DocumentLayoutBox != null)
            {
                this.document.DocumentLayoutBox.InvalidateMeasure(true);
            }

            // Re-flows paragraphs right-to-left only when the control is right-to-left and still
            // holds the document the constructor created, compared by hash code. A document loaded
            // or assigned before Loaded keeps its own paragraph direction.
            if (this.RightToLeft && this.Document.GetHashCode() == this.defaultDocumentId)
            {
                this.ChangeParagraphFlowDirection(FlowDirection.RightToLeft);
            }
        }

        /// <summary>
        /// Disposes all managed resources that the <see cref="RadElement" /> uses.
        /// </summary>
        protected override void DisposeManagedResources()
        {
            base.DisposeManagedResources();
            this.DisposeDialogs();
        }

        /// <summary>
        /// Disposes the dialogs.
        /// </summary>
        protected virtual void DisposeDialogs()
        {
            // Each dialog field is disposed only when it was actually created and the instance in
            // it implements IDisposable. A custom dialog that does not implement IDisposable is
            // skipped without error. The fields are not set to null afterwards.
            if (this.paragraphPropertiesDialog != null && this.paragraphPropertiesDialog is IDisposable)
            {
                ((IDisposable)this.paragraphPropertiesDialog).Dispose();
            }
            if (this.insertSymbolWindow != null && this.insertSymbolWindow is IDisposable)
            {
                ((IDisposable)this.insertSymbolWindow).Dispose();
            }
            if (this.insertHyperlinkDialog != null && this.insertHyperlinkDialog is IDisposable)
            {
                ((IDisposable)this.insertHyperlinkDialog).Dispose();
            }
            if (this.manageBookmarksDialog != null && this.manageBookmarksDialog is IDisposable)
            {
                ((IDisposable)this.manageBookmarksDialog).Dispose();
            }
            if (this.findReplaceDialog != null && this.findReplaceDialog is IDisposable)
            {
                ((IDisposable)this.findReplaceDialog).Dispose();
            }
            if (this.insertTableDialog != null && this.insertTableDialog is IDisposable)
            {
                ((IDisposable)this.insertTableDialog).Dispose();
            }
            if (this.tablePropertiesDialog != null && this.tablePropertiesDialog is IDisposable)
            {
                ((IDisposable)this.tablePropertiesDialog).Dispose();
            }
            if (this.tableBordersDialog != null && this.tableBordersDialog is IDisposable)
            {
                ((IDisposable)this.tableBordersDialog).Dispose();
            }
            if (this.floatingBlockPropertiesDialog != null && this.floatingBlockPropertiesDialog is IDisposable)
            {
                ((IDisposable)this.floatingBlockPropertiesDialog).Dispose();
            }
            if (this.tabStopsPropertiesDialog != null && this.tabStopsPropertiesDialog is IDisposable)
            {
                ((IDisposable)this.tabStopsPropertiesDialog).Dispose();
            }
            if (this.fontPropertiesDialog != null && this.fontPropertiesDialog is IDisposable)
            {
                ((IDisposable)this.fontPropertiesDialog).Dispose();
            }
            if (this.spellCheckingDialog != null && this.spellCheckingDialog is IDisposable)
            {
                ((IDisposable)this.spellCheckingDialog).Dispose();
            }
            if (this.editCustomDictionaryDialog != null && this.editCustomDictionaryDialog is IDisposable)
            {
                ((IDisposable)this.editCustomDictionaryDialog).Dispose();
            }
            if (this.contextMenu != null && this.contextMenu is IDisposable)
            {
                ((IDisposable)this.contextMenu).Dispose();
            }
            if (this.selectionMiniToolBar != null && this.selectionMiniToolBar is IDisposable)
            {
                ((IDisposable)this.selectionMiniToolBar).Dispose();
            }
            if (this.imageEditorDialog != null && this.imageEditorDialog is IDisposable)
            {
                ((IDisposable)this.imageEditorDialog).Dispose();
            }
            if (this.imageMiniToolBar != null && this.imageMiniToolBar is IDisposable)
            {
                ((IDisposable)this.imageMiniToolBar).Dispose();
            }
            if (this.miniToolBarManager != null && this.miniToolBarManager is IDisposable)
            {
                ((IDisposable)this.miniToolBarManager).Dispose();
            }
            if (this.insertDateTimeDialog != null && this.insertDateTimeDialog is IDisposable)
            {
                ((IDisposable)this.insertDateTimeDialog).Dispose();
            }
            if (this.protectDocumentDialog != null && this.protectDocumentDialog is IDisposable)
            {
                ((IDisposable)this.protectDocumentDialog).Dispose();
            }
            if (this.unprotectDocumentDialog != null && this.unprotectDocumentDialog is IDisposable)
            {
                ((IDisposable)this.unprotectDocumentDialog).Dispose();
            }
            if (this.changeEditingPermissionsDialog != null && this.changeEditingPermissionsDialog is IDisposable)
            {
                ((IDisposable)this.changeEditingPermissionsDialog).Dispose();
            }
            if (this.styleFormattingPropertiesDialog != null && this.styleFormattingPropertiesDialog is IDisposable)
            {
                ((IDisposable)this.styleFormattingPropertiesDialog).Dispose();
            }
            if (this.manageStylesDialog != null && this.manageStylesDialog is IDisposable)
            {
                ((IDisposable)this.manageStylesDialog).Dispose();
            }
            if (this.insertCrossReferenceWindow != null && this.insertCrossReferenceWindow is IDisposable)
            {
                ((IDisposable)this.insertCrossReferenceWindow).Dispose();
            }
            if (this.insertTableOfContentsDialog != null && this.insertTableOfContentsDialog is IDisposable)
            {
                ((IDisposable)this.insertTableOfContentsDialog).Dispose();
            }
            if (this.addNewBibliographicSourceDialog != null && this.addNewBibliographicSourceDialog is IDisposable)
            {
                ((IDisposable)this.addNewBibliographicSourceDialog).Dispose();
            }
            if (this.manageBibliographicSourcesDialog != null && this.manageBibliographicSourcesDialog is IDisposable)
            {
                ((IDisposable)this.manageBibliographicSourcesDialog).Dispose();
            }
            if (this.insertCaptionDialog != null && this.insertCaptionDialog is IDisposable)
            {
                ((IDisposable)this.insertCaptionDialog).Dispose();
            }
            if (this.watermarkSettingsDialog != null && this.watermarkSettingsDialog is IDisposable)
            {
                ((IDisposable)this.watermarkSettingsDialog).Dispose();
            }
            if (this.notesDialog != null && this.notesDialog is IDisposable)
            {
                ((IDisposable)this.notesDialog).Dispose();
            }
            if (this.setNumberingValueDialog != null && this.setNumberingValueDialog is IDisposable)
            {
                ((IDisposable)this.setNumberingValueDialog).Dispose();
            }
            if (this.codeFormattingDialog != null && this.codeFormattingDialog is IDisposable)
            {
                ((IDisposable)this.codeFormattingDialog).Dispose();
            }
        }
        #endregion

        #region General Properties

        internal PreviewEditorKeyEventArgs CachedLastPreviewKeyEventArgs
        {
            get;
            private set;
        }

	    /// <summary>
		/// Gets the current flow direction.
		/// </summary>
		/// <value>The flow direction.</value>
		public override FlowDirection FlowDirection
		{
			get
			{
				// Always reports LeftToRight whatever RightToLeft is set to. Right-to-left layout
				// is applied per paragraph instead.
				return FlowDirection.LeftToRight;
			}
		}

        /// <summary>
        /// Gets a <see cref="StyleDefinition" /> that represents the current editing style.
        /// </summary>
        public StyleDefinition CurrentEditingStyle
        {
            get
            {
                if (this.currentEditingStyle == null)
                {
                    // Built lazily from the local properties of the current span the first time it
                    // is read, and then cached. Later changes to the span do not rebuild it.
                    this.currentEditingStyle = this.CurrentSpanStyle.ExtractStyleFromLocalProperties();
                    // The handler is attached once, on the single cached instance, and is never
                    // detached.
                    this.currentEditingStyle.StylePropertyChanged += (sender, args) =>
                        {
                            this.OnEditingStylePropertyChanged(args);
                        };
                }
                return this.currentEditingStyle;
            }
        }

        #region IDocumentEditor Members

        /// <summary>
        /// Gets the document editor.
        /// </summary>
        public IDocumentEditor ActiveDocumentEditor
        {
            get
            {
                return this.ActiveEditor;
            }
        }

        /// <summary>
        /// Gets the document editor.
        /// </summary>
        public RadRichTextBox ActiveEditor { get; private set; }
        #endregion

        /// <summary>
        /// Gets or sets the <see cref="Brush" /> of the enforced permission ranges.
        /// </summary>
        /// <value>The <see cref="EnforcedPermissionRangeBrushProperty" /> dependency property's value.</value>
        /// <seealso cref="EnforcedPermissionRangeBrushProperty" />
        /// <seealso cref="Brush" />
        public Brush EnforcedPermissionRangeBrush
        {
            get { return (Brush)GetValue(EnforcedPermissionRangeBrushProperty); }
            set { this.SetValue(EnforcedPermissionRangeBrushProperty, value); }
        }

        /// <summary>
        /// Gets or sets the value of the IsSpellCheckingEnabled dependency property.
        /// </summary>
        /// <value>The <see cref="IsSpellCheckingEnabledProperty" /> dependency property's value.</value>
        /// <seealso cref="IsSpellCheckingEnabledProperty" />
        public bool IsSpellCheckingEnabled
        {
            get { return (bool)GetValue(IsSpellCheckingEnabledProperty); }
            set { this.SetValue(IsSpellCheckingEnabledProperty, value); }
        }

        /// <summary>
        /// Gets or sets an <see cref="IIgnoredWordDictionary" /> that stores the (ignored) words that will be
        /// skipped by <see cref="SpellChecker" />.
        /// </summary>
        public IIgnoredWordDictionary IgnoredWords
        {
            get
            {
                // Created and subscribed on first read, so the getter never returns null unless
                // null was assigned to the setter later.
                if (this.ignoredWords == null)
                {
                    this.ignoredWords = new IgnoredWordDictionary();
                    this.ignoredWords.CollectionChanged += this.ignoredWords_CollectionChanged;
                }
                return this.ignoredWords;
            }
            set
            {
                // Assigning the same instance returns early, which avoids attaching the handler
                // twice.
                if (this.ignoredWords == value)
                {
                    return;
                }

                // The handler is moved from the old dictionary to the new one. A null value is
                // accepted, and the next read then creates a new default dictionary.
                if (this.ignoredWords != null)
                {
                    this.ignoredWords.CollectionChanged -= this.ignoredWords_CollectionChanged;
                }

                this.ignoredWords = value;

                if (this.ignoredWords != null)
                {
                    this.ignoredWords.CollectionChanged += this.ignoredWords_CollectionChanged;
                }
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="ISpellChecker" /> instance that provides document spell checking.
        /// </summary>
        /// <remarks>
        /// If the developer sets the property to <c>null</c>, it will load with a default <see cref="Telerik.WinForms.Documents.Proofing.DocumentSpellChecker" />.
        /// </remarks>
        public ISpellChecker SpellChecker
        {
            get
            {
                // Lazy creation goes through the public setter so that the DataChanged handler is
                // attached.
                if (this.spellChecker == null)
                {
                    ICustomWordDictionary customWordDictionary = null;
                    // In design mode there is no custom dictionary at all. At run time isolated
                    // storage is tried first.
                    if (!TelerikUtils.IsInDesignMode())
                    {
                        try
                        {
                            customWordDictionary = new RadIsolatedStorageCustomDictionary();
                        }
                        catch (IsolatedStorageException)
                        {
                            // When isolated storage is not available, custom words are kept only
                            // in memory for the life of the process.
                            customWordDictionary = new RadNonPersistentCustomDictionary();
                        }
                    }
                    else
                    {
                        customWordDictionary = null;
                    }

                    this.SpellChecker = new DocumentSpellChecker(customWordDictionary);
                }
                return this.spellChecker;
            }
            set
            {
                // The setter always unhooks and rehooks the handler, even when the same instance
                // is assigned again.
                if (this.spellChecker != null)
                {
                    this.spellChecker.DataChanged -= this.spellChecker_DataChanged;
                }

                this.spellChecker = value;

                if (this.spellChecker != null)
                {
                    this.spellChecker.DataChanged += this.spellChecker_DataChanged;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the <see cref="ActiveEditorPresenter" /> is in header/footer edit mode.
        /// </summary>
        public bool IsInHeaderFooterEditMode
        {
            get
            {
                return this.isInHeaderFooterEditMode;
            }
            set
            {
                // The block runs only on an actual change, so the change event is raised once per
                // transition.
                if (this.isInHeaderFooterEditMode != value)
                {
                    if (value)
                    {
                        // The comment selection is cleared and the layout forced to Paged before
                        // edit mode is turned on. Header/footer editing relies on the paged
                        // layout.
                        this.SelectedComment = null;
                        this.LayoutMode = DocumentLayoutMode.Paged;
                    }
                    else
                    {
                        // Mini toolbars are hidden through ActiveEditor while it may still be the
                        // header/footer editor, before the mode flag changes.
                        this.ActiveEditor.MiniToolBarManager.HideMiniToolBars();
                    }

                    // The control flag and the document flag are set together so that they stay in
                    // step.
                    this.isInHeaderFooterEditMode = value;
                    this.Document.IsInHeaderFooterEditMode = value;
                    this.UpdateEditorPropertiesByHeaderFooterEditorMode();
                    this.InvalidateEditorLayout();

                    // On leaving edit mode, focus and the editing context go back to the main
                    // document, and this control becomes the active editor again.
                    if (!value)
                    {
                        this.Focus();
                        this.CurrentEditingContext.ResetHeaderAndFooter();
                        ((IDocumentEditorPresenterContainer)this).SetActiveDocumentEditor(this, DocumentEditorType.MainDocument);
                    }

                    this.OnIsInHeaderFooterEditModeChanged(EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the document has been set to read-only.
        /// </summary>
        public bool IsReadOnly
        {
            get { return (bool)GetValue(IsReadOnlyProperty); }
            set { this.SetValue(IsReadOnlyProperty, value); }
        }

        /// <summary>
        /// Gets or sets the currently selected <see cref="Comment" />.
        /// </summary>
        /// <exception cref="InvalidOperationException">Thrown when the comment does not belong to this document.</exception>
        public Comment SelectedComment
        {
            get
            {
                return this.selectedComment;
            }
            set
            {
                // The document selection is always cleared first, even when the value is null or
                // the throw below fires.
                this.document.Selection.Clear();
                if (value != null)
                {
                    var commentRangeStart = this.document.GetCommentRangeStartByComment(value);
                    // A comment that is not in the current document is rejected before
                    // selectedComment changes, so the old value is kept. The selection has already
                    // been cleared by then.
                    if (commentRangeStart == null)
                    {
                        throw new InvalidOperationException("Comment does not belong to this document.");
                    }
                    this.document.Selection.SelectAnnotationRange(commentRangeStart);
                }
                this.selectedComment = value;
                ((IDocumentEditorPresenterContainer)this).InvalidateEditorArrange();
            }
        }

        /// <summary>
        /// Gets or sets the currently selected <see cref="Note" />.
        /// </summary>
        public Note SelectedNote
        {
            get
            {
                return this.selectedNote;
            }
            set
            {
                this.selectedNote = value;
            }
        }
        
        /// <summary>
        /// Gets or sets the current <see cref="FieldShadingType" /> mode.
        /// </summary>
        public FieldShadingType FieldShadingMode
        {
            get
            {
                return this.fieldShadingType;
            }
            set
            {
                this.fieldShadingType = value;
                // The shading mode is stored and the layout is updated on every assignment, even
                // when the value is unchanged.
                this.UpdateEditorLayoutCommandCallback();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether new line characters in the text box can be accepted as part of the text entered in the text box.
        /// </summary>
        public bool AcceptsReturn
        {
            get { return (bool)GetValue(AcceptsReturnProperty); }
            set { this.SetValue(AcceptsReturnProperty, value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="RadRichTextBox" /> allows the TAB key to be used as input.
        /// </summary>
        public bool AcceptsTab
        {
            get { return (bool)GetValue(AcceptsTabProperty); }
            set { this.SetValue(AcceptsTabProperty, value); }
        }

        /// <summary>
        /// Gets or sets the <see cref="RichTextEditorInputBehavior" />.
        /// </summary>
        public RichTextEditorInputBehavior InputHandler
        {
            get
            {
                return this.inputHandler;
            }
            set
            {
                this.inputHandler = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether scaling of the document view is allowed.
        /// </summary>
        public bool AllowScaling
        {
            get { return (bool)GetValue(AllowScalingProperty); }
            set { this.SetValue(AllowScalingProperty, value); }
        }

        /// <summary>
        /// Gets or sets the scale factor which will be used to transform the document content.
        /// </summary>
        public Telerik.WinControls.RichTextEditor.UI.Size ScaleFactor
        {
            get { return (Telerik.WinControls.RichTextEditor.UI.Size)GetValue(ScaleFactorProperty); }
            set
            {
                // Assignments are silently ignored while AllowScaling is false. They are not
                // queued to apply later when scaling is enabled.
                if (!this.AllowScaling)
                {
                    return;
                }
                this.SetValue(ScaleFactorProperty, value);
            }
        }

        /// <summary>
        /// Gets or sets the regular expression used when recognizing hyperlinks.
        /// </summary>
        public string HyperlinkPattern
        {
            get
            {
                return this.hyperlinkPattern;
            }
            set
            {
                this.hyperlinkPattern = value;
            }
        }

        /// <summary>
        /// Gets or sets the regular expression used when recognizing emails.
        /// </summary>
        public string EmailPattern
        {
            get
            {
                return this.emailPattern;
            }
            set
            {
                this.emailPattern = value;
            }
        }
        
        /// <summary>
        /// Gets or sets a value indicating whether the editor will automatically insert hyperlinks.
        /// </summary>
        public bool AutoInsertHyperlinks
        {
            get
            {
                return this.autoInsertHyperlinks;
            }
            set
            {
                this.autoInsertHyperlinks = value;
            }
        }

        /// <summary>
        /// Gets a value indicating the current visible page.
        /// </summary>
        public int CurrentVisiblePage
        {
            get
            {
                return this.currentVisiblePage;
            }
            private set
            {
                if (this.currentVisiblePage != value)
                {
                    this.currentVisiblePage = value;
                    this.OnCurrentVisiblePageChanged();
                }
            }
        }   

        /// <summary>
        /// Gets or sets the builder which creates the UI layers of the editor.
        /// </summary>
        public UILayersBuilder UILayersBuilder
        {
            get
            {
                if (this.uiLayersBuilder == null)
                {
                    this.uiLayersBuilder = this.GetLayersBuilder();
                }
                return this.uiLayersBuilder;
            }
            set
            {
                // Null is rejected. A different builder rebuilds the presenter's UI right away, if
                // a presenter exists.
                Guard.ThrowExceptionIfNull(value, "UILayersBuilder");
                if (this.uiLayersBuilder != value)
                {
                    this.uiLayersBuilder = value;
                    if (this.ActiveEditorPresenter != null)
                    {
                        this.ActiveEditorPresenter.RecreateUI();
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the factory which creates the caret of the editor.
        /// </summary>
        public ICaretFactory CaretFactory
        {
            get
            {
                if (this.caretFactory == null)
                {
                    this.caretFactory = new CaretFactory();
                }
                return this.caretFactory;
            }
            set
            {
                // Null is rejected. Replacing the factory rebuilds the active presenter so that it
                // creates a new caret.
                Guard.ThrowExceptionIfNull(value, "CaretFactory");
                if (this.caretFactory != value)
                {
                    this.caretFactory = value;
                    if (this.ActiveEditorPresenter != null)
                    {
                        this.InitActiveEditorPresenter(false);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the commands of the editor.
        /// </summary>
        public RichTextBoxCommands Commands
        {
            get { return (RichTextBoxCommands)GetValue(CommandsProperty); }
            set { this.SetValue(CommandsProperty, value); }
        }

        /// <summary>
        /// Gets or sets the margin of the content of the comment templates.
        /// </summary>
        public Thickness CommentTemplateContentMargin
        {
            get { return (Thickness)GetValue(CommentTemplateContentMarginProperty); }
            set { this.SetValue(CommentTemplateContentMarginProperty, value); }
        }

        /// <summary>
        /// Gets or sets the minimum width of the comments pane.
        /// </summary>
        public double CommentPaneMinWidth
        {
            get
            {
                return this.commentPaneMinWidth;
            }
            set
            {
                // The layout is invalidated on every assignment. The value is not checked against
                // any range.
                this.commentPaneMinWidth = value;
                this.InvalidateEditorLayout();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="Brush" /> used to fill the selection.
        /// </summary>
        public Brush SelectionFill
        {
            get { return (Brush)GetValue(SelectionFillProperty); }
            set { this.SetValue(SelectionFillProperty, value); }
        }

        /// <summary>
        /// Gets or sets the <see cref="Brush" /> used to outline the selection.
        /// </summary>
        public Brush SelectionStroke
        {
            get { return (Brush)GetValue(SelectionStrokeProperty); }
            set { this.SetValue(SelectionStrokeProperty, value); }
        }

        /// <summary>
        /// Gets or sets the color of the caret.
        /// </summary>
        public Telerik.WinControls.RichTextEditor.UI.Color CaretColor
        {
            get { return (Telerik.WinControls.RichTextEditor.UI.Color)GetValue(CaretColorProperty); }
            set { this.SetValue(CaretColorProperty, value); }
        }

        /// <summary>
        /// Gets or sets the width of the caret.
        /// </summary>
        public float CaretWidth
        {
            get
            {
                DocumentPagePresenter pagePresenter = this.ActiveEditorPresenter as DocumentPagePresenter;
                if (pagePresenter != null)
                {
                    // Only page and web-layout presenters report a caret width. Any other
                    // presenter gives NaN.
                    return pagePresenter.Caret.Width;
                }
                DocumentWebLayoutPresenter webLayoutPresenter = this.ActiveEditorPresenter as DocumentWebLayoutPresenter;
                if (webLayoutPresenter != null)
                {
                    return webLayoutPresenter.Caret.Width;
                }
                return float.NaN;
            }
            set
            {
                DocumentPagePresenter pagePresenter = this.ActiveEditorPresenter as DocumentPagePresenter;
                if (pagePresenter != null)
                {
                    pagePresenter.Caret.Width = value;
                }
                DocumentWebLayoutPresenter webLayoutPresenter = this.ActiveEditorPresenter as DocumentWebLayoutPresenter;
                if (webLayoutPresenter != null)
                {
                    webLayoutPresenter.Caret.Width = value;
                }
                // The setter also covers the print-layout presenter, whose caret can be null.
                // Other presenter types ignore the value.
                DocumentPrintLayoutPresenter printLayoutPresenter = this.ActiveEditorPresenter as DocumentPrintLayoutPresenter;
                if (printLayoutPresenter != null && printLayoutPresenter.Caret != null)
                {
                    printLayoutPresenter.Caret.Width = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the context menu is enabled.
        /// </summary>
        public bool IsContextMenuEnabled
        {
            get { return (bool)GetValue(IsContextMenuEnabledProperty); }
            set { this.SetValue(IsContextMenuEnabledProperty, value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the selection mini tool bar is enabled.
        /// </summary>
        public bool IsSelectionMiniToolBarEnabled
        {
            get { return (bool)GetValue(IsSelectionMiniToolBarEnabledProperty); }
            set { this.SetValue(IsSelectionMiniToolBarEnabledProperty, value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the image mini tool bar is enabled.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool IsImageMiniToolBarEnabled
        {
            get { return (bool)GetValue(IsImageMiniToolBarEnabledProperty); }
            set { this.SetValue(IsImageMiniToolBarEnabledProperty, value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the comments are shown.
        /// </summary>
        public bool ShowComments
        {
            get { return (bool)GetValue(ShowCommentsProperty); }
            set { this.SetValue(ShowCommentsProperty, value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the formatting symbols are shown.
        /// </summary>
        public bool ShowFormattingSymbols
        {
            get { return (bool)GetValue(ShowFormattingSymbolsProperty); }
            set { this.SetValue(ShowFormattingSymbolsProperty, value); }
        }
     
        private bool LayoutUpdateSuspended
        {
            get
            {
                // Suspensions are counted, so nested suspend calls need a matching number of
                // resumes before layout updates happen again.
                return this.suspendUpdateLayoutCounter > 0;
            }
        }

        /// <summary>
		/// Gets or sets the parameters that specify when the <see cref="RadRichTextBox" /> shows the horizontal scroll bar.
		/// </summary>
		/// <value>The <see cref="HorizontalScrollBarVisibilityProperty" /> dependency property's value.</value>
		/// <seealso cref="ScrollBarVisibility" />
		/// <seealso cref="HorizontalScrollBarVisibilityProperty" />
		public ScrollBarVisibility HorizontalScrollBarVisibility
		{
            get { return (ScrollBarVisibility)base.GetValue(HorizontalScrollBarVisibilityProperty); }
			set { this.SetValue(HorizontalScrollBarVisibilityProperty, value); }
		}

		/// <summary>
		/// Gets or sets the parameters that specify when the <see cref="RadRichTextBox" /> shows the vertical scroll bar.
		/// </summary>
		/// <value>The <see cref="VerticalScrollBarVisibilityProperty" /> dependency property's value.</value>
		/// <seealso cref="ScrollBarVisibility" />
		/// <seealso cref="VerticalScrollBarVisibilityProperty" />
		public ScrollBarVisibility VerticalScrollBarVisibility
		{
            get { return (ScrollBarVisibility)base.GetValue(VerticalScrollBarVisibilityProperty); }
			set { this.SetValue(VerticalScrollBarVisibilityProperty, value); }
		}
        #endregion

        #region IDocumentEditorPresenterContainer Members

        /// <summary>
        /// Gets a <see cref="IDocumentEditor" /> that handles methods and properties that depend on <see cref="IDocumentEditorPresenter" />.
        /// </summary>
        IDocumentEditor IDocumentEditorPresenterContainer.DocumentEditor
        {
            get
            {
                return this;
            }
        }

        #endregion

#region 20092.1.Features
        /// <summary>
        /// Gets the track changes options.
        /// </summary>
        public TrackChangesOptions TrackChangesOptions
		{
			get
			{
				// Created lazily and never replaced, so every caller shares the same options
				// instance.
				if (this.trackChangesOptions == null)
				{
					this.trackChangesOptions = new TrackChangesOptions();
				}
				return this.trackChangesOptions;
			}
		}

	    /// <summary>
		/// Gets or sets the active editor's presenter.
		/// </summary>
		/// <value>The active editor presenter.</value>
		public IDocumentEditorPresenter ActiveEditorPresenter
		{
			get
			{
				return this.activeEditorPresenter;
			}
			set
			{
				// The value is compared against and stored as the custom presenter. The active
				// presenter field is then rebuilt from it by InitActiveEditorPresenter. The getter
				// returns that rebuilt presenter, which need not be the same object as the value
				// assigned.
				if (this.customEditorPresenter != value)
				{
					this.customEditorPresenter = value;
					this.InitActiveEditorPresenter(false);
					// The presenter can still be null after initialization, so the layout is
					// updated only when one exists.
					if (this.activeEditorPresenter != null)
					{
						this.UpdateEditorLayout();
					}
				}
			}
		}

		/// <summary>
		/// Enables or disables text selection.
		/// </summary>
		/// <value><c>true</c> if text selection is enabled; otherwise, <c>false</c>.</value>
		/// <remarks>
		/// Setting this property to <c>false</c>, preserves the possibility to change the selection programmatically; only the user will not be able to change the selection.
		/// </remarks>
		public bool IsSelectionEnabled
		{
			get { return (bool)GetValue(IsSelectionEnabledProperty); }
			set { this.SetValue(IsSelectionEnabledProperty, value); }
		}

		/// <summary>
		/// Gets or sets the currently logged in user. The value specified will be applied when new content is inserted.
		/// </summary>
		/// <seealso cref="UserInfo"/>
		public UserInfo CurrentUser
		{
			get { return (UserInfo)GetValue(CurrentUserProperty); }
			set { this.SetValue(CurrentUserProperty, value); }
		}

		/// <summary>
        /// Gets or sets a value indicating whether the loaded document inherits the default style settings.
		/// </summary>
		/// <remarks>If set to False, the loaded document will not inherit the default styles, and only the document settings will be used for the styles.</remarks>
		public bool DocumentInheritsDefaultStyleSettings
		{
            get { return (bool)GetValue(DocumentInheritsDefaultStyleSettingsProperty); }
            set { this.SetValue(DocumentInheritsDefaultStyleSettingsProperty, value); }
		}

		/// <summary>
		/// Gets the configuration options related to the ImageSelectionAdorner.
		/// </summary>
		/// <value>The <see cref="ImageSelectionAdornerSettings"/>.</value>
		public ImageSelectionAdornerSettings ImageSelectionAdornerSettings { get; private set; }

		/// <summary>
		/// Gets the current editing context which contains information about the current editing document, document part and editing mode.
		/// </summary>
		public EditingContext CurrentEditingContext { get; private set; }

		/// <summary>
		/// Gets or sets the default text rendering mode which will be applied to all <see cref="EditorTextBlock" /> instances.
		/// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
		public static TextBlockRenderingMode DefaultTextRenderingMode { get; set; }

        /// <summary>
        /// Gets or sets the value of the ShowMergeFieldsHighlight dependency property.
        /// </summary>
        /// <value>The <see cref="ShowMergeFieldsHighlightProperty" /> dependency property's value.</value>
        /// <seealso cref="ShowMergeFieldsHighlightProperty" />
        /// <seealso cref="MergeField" />
        public bool ShowMergeFieldsHighlight
        {
            get { return (bool)GetValue(ShowMergeFieldsHighlightProperty); }
            set { this.SetValue(ShowMergeFieldsHighlightProperty, value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the track changes feature is enabled.
        /// </summary>
        public bool IsTrackChangesEnabled
        {
            get { return (bool)GetValue(IsTrackChangesEnabledProperty); }
            set { this.SetValue(IsTrackChangesEnabledProperty, value); }
        }

        /// <summary>
        /// Gets or sets the panel which will be used for measuring string size.
        /// </summary>
        public Panel MeasuringPanel
        {
            get;
            set;
        }

        internal FieldDisplayMode FieldsDisplayMode
        {
            get
            {
                return this.fieldsDisplayMode;
            }
            set
            {
                // The value is pushed to the document and to all fields only when an editor
                // exists. Header/footer editors are synchronized in either case.
                if (this.fieldsDisplayMode != value)
                {
                    this.fieldsDisplayMode = value;
                    if (this.documentEditor != null)
                    {
                        this.Document.FieldsDisplayMode = value;
                        this.documentEditor.ChangeAllFieldsDisplayMode(value);
                    }
                    this.CallOnHeaderFooterEditorsSynchronizationNeeded();
                }
            }
        }
#endregion

        /// <summary>
        /// Gets or sets the hyperlink navigation mode.
        /// </summary>
        public HyperlinkNavigationMode HyperlinkNavigationMode
        {
            get { return (HyperlinkNavigationMode)GetValue(HyperlinkNavigationModeProperty); }
            set { this.SetValue(HyperlinkNavigationModeProperty, value); }
        }

        /// <summary>
        /// Gets or sets the hyperlink tool tip format.
        /// </summary>
        public string HyperlinkToolTipFormatString
        {
            get { return (string)GetValue(HyperlinkToolTipFormatStringProperty); }
            set { this.SetValue(HyperlinkToolTipFormatStringProperty, value); }
        }

        /// <summary>
        /// Gets the span style used during font property or style modification when <see cref="Selection" /> is not active.
		/// </summary>
        public Span CurrentSpanStyle
        {
            get
            {
                return this.currentSpanStyle;
            }
        }

    /// <summary>
    /// Gets or sets the document's line breaking rule language.
    /// </summary>
    public LineBreakingRuleLanguage LineBreakingRuleLanguage
    {
      get { return (LineBreakingRuleLanguage)GetValue(LineBreakingRuleLanguageProperty); }
      set { this.SetValue(LineBreakingRuleLanguageProperty, value); }
    }
  }
}
