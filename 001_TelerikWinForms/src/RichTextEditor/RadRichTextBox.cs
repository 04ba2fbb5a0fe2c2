using Telerik.WinControls.Primitives;
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Proofing;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.TextSearch;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.Extensibility;
using Color = System.Drawing.Color;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls;
using Telerik.WinControls.Design;
using Telerik.WinControls.Paint;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.Themes;
using Telerik.WinControls.UI;

namespace Telerik.WinForms.RichTextEditor
{

    /// <summary>
    /// <see cref="T:System.Windows.Forms.Control" /> that represents RadRichTextBox in Telerik WinForms vector presentation bundle.
    /// </summary>
    [TelerikToolboxCategory(ToolboxCategories.MasterViewControls)]
    [Docking(DockingBehavior.Ask)]
    [DefaultEvent("SelectionChanged")]
    [ToolboxItem(true)]
    [Designer("Telerik.WinControls.RichTextEditor.Design.RadRichTextBoxDesigner, Telerik.WinControls.RichTextEditor.Design", typeof(IDesigner))]
    [ComVisible(true)]
    [DefaultBindingProperty("Document")]
    public partial class RadRichTextBox : Telerik.WinControls.RichTextEditor.UI.FrameworkElement, IDocumentEditorPresenterContainer, IDocumentEditor, ITextInputCommandsHandler, IPrintable
    {
        #region Static members

        /// <summary>
        /// The horizontal scrollbar name
        /// </summary>
        public const string HorizontalScrollBarName = "HorizontalScrollBar";

        /// <summary>
        /// The vertical scrollbar name
        /// </summary>
        public const string VerticalScrollBarName = "VerticalScrollBar";

        /// <summary>
        /// The view content presenter name.
        /// </summary>
        public const string ViewContentPresenter = "ViewPresenter";

        /// <summary>
        /// The printing screen name.
        /// </summary>
        public const string PrintingScreenName = "PrintingScreen";

        /// <summary>
        /// The name of the measuring panel used when update is deferred.
        /// </summary>
        public const string MeasuringPanelName = "MeasuringPanel";

        /// <summary>
        /// The minimum value of the scale factor.
        /// </summary>
        public static readonly double MinScaleFactor = 0.05;

        /// <summary>
        /// The maximum value of the scale factor.
        /// </summary>
        public static readonly double MaxScaleFactor = 10.0;

        /// <summary>
        /// Identifies the <see cref="IsSpellCheckingEnabledProperty" /> dependency property.
        /// </summary>
        /// <returns>The identifier for the <see cref="IsSpellCheckingEnabledProperty" /> dependency property.</returns>
        public static readonly RadProperty IsSpellCheckingEnabledProperty;

        /// <summary>
        /// Identifies the SelectionFill dependency property.
        /// </summary>
        /// <returns>
        /// The SelectionFill dependency property.
        /// </returns>
        public static readonly RadProperty SelectionFillProperty;

        /// <summary>
        /// Identifies the SelectionStroke dependency property.
        /// </summary>
        /// <returns>
        /// The SelectionStroke dependency property.
        /// </returns>
        public static readonly RadProperty SelectionStrokeProperty;

        /// <summary>
        /// Identifies the CaretColor dependency property.
        /// </summary>
        /// <returns>The identifier for the CaretColor dependency property.</returns>
        public static readonly RadProperty CaretColorProperty;

        /// <summary>
        /// Identifies the ShowComments dependency property.
        /// </summary>
        /// <returns>
        /// The ShowComments dependency property.
        /// </returns>
        public static readonly RadProperty ShowCommentsProperty;

        /// <summary>
        /// Identifies the ShowFormattingSymbols dependency property.
        /// </summary>
        /// <returns>
        /// The ShowFormattingSymbols dependency property.
        /// </returns>
        public static readonly RadProperty ShowFormattingSymbolsProperty;

        /// <summary>
        /// Identifies the ScaleFactor dependency property.
        /// </summary>
        /// <returns>The identifier for the <see cref="ScaleFactorProperty" /> dependency property.</returns>
        public static readonly RadProperty ScaleFactorProperty;

        /// <summary>
        /// Identifies the IsReadOnly dependency property.
        /// </summary>
        /// <returns>
        /// The IsReadOnly dependency property.
        /// </returns>
        public static readonly RadProperty IsReadOnlyProperty;

        /// <summary>
        /// Identifies the Commands attached dependency property.
        /// </summary>
        /// <returns>
        /// The Commands attached dependency property.
        /// </returns>
        public static readonly RadProperty CommandsProperty;

        /// <summary>
        /// Identifies the AcceptsReturn dependency property.
        /// </summary>
        /// <returns>
        /// The AcceptsReturn dependency property..
        /// </returns>
        public static readonly RadProperty AcceptsReturnProperty;

        /// <summary>
        /// Identifies the AllowScaling dependency property.
        /// </summary>
        /// <returns>
        /// The AllowScaling dependency property..
        /// </returns>
        public static readonly RadProperty AllowScalingProperty;

        /// <summary>
        /// Identifies the AcceptsTab dependency property.
        /// </summary>
        /// <returns>
        /// The AcceptsTab dependency property..
        /// </returns>
        public static readonly RadProperty AcceptsTabProperty;

        /// <summary>
        /// Identifies the CommentTemplateContentMargin dependency property.
        /// </summary>
        /// <returns>
        /// The identifier for the CommentTemplateContentMargin dependency property.
        /// </returns>
        public static readonly RadProperty CommentTemplateContentMarginProperty;

        /// <summary>
        /// Identifies the EnforcedPermissionRangeBrush dependency property.
        /// </summary>
        /// <returns>
        /// The EnforcedPermissionRangeBrush dependency property.
        /// </returns>
        public static readonly RadProperty EnforcedPermissionRangeBrushProperty;

        /// <summary>
        /// Identifies the HorizontalScrollBarVisibility dependency property.
        /// </summary>
        public static readonly RadProperty HorizontalScrollBarVisibilityProperty;

        /// <summary>
        /// Identifies the VerticalScrollBarVisibility dependency property.
        /// </summary>
        public static readonly RadProperty VerticalScrollBarVisibilityProperty;

        /// <summary>
        /// Identifies the IsSelectionEnabledProperty backing dependency property.
        /// </summary>
        /// <returns>
        /// The IsSelectionEnabledProperty backing dependency property.
        /// </returns>
        public static readonly RadProperty IsSelectionEnabledProperty;

        /// <summary>
        /// Identifies <see cref="CurrentUserProperty" /> dependency property.
        /// </summary>
        public static readonly RadProperty CurrentUserProperty;

        /// <summary>
        /// Identifies the <see cref="DocumentInheritsDefaultStyleSettingsProperty" /> dependency property.
        /// </summary>
        /// <returns>
        /// The identifier for the <see cref="DocumentInheritsDefaultStyleSettingsProperty" /> dependency property.
        /// </returns>
        public static readonly RadProperty DocumentInheritsDefaultStyleSettingsProperty;

        /// <summary>
        /// Identifies the ShowMergeFieldsHighlight dependency property.
        /// </summary>
        /// <returns>
        /// The ShowMergeFieldsHighlight dependency property.
        /// </returns>
        public static readonly RadProperty ShowMergeFieldsHighlightProperty;

        /// <summary>
        /// Identifies the IsTrackChangesEnabled dependency property.
        /// </summary>
        /// <returns>
        /// The IsTrackChangesEnabled dependency property.
        /// </returns>
        public static readonly RadProperty IsTrackChangesEnabledProperty;

        /// <summary>
        /// Identifies the HyperlinkNavigationMode dependency property.
        /// </summary>
        /// <returns>
        /// The HyperlinkNavigationMode dependency property.
        /// </returns>
        public static readonly RadProperty HyperlinkNavigationModeProperty;

        /// <summary>
        /// Identifies the HyperlinkToolTipFormatString dependency property.
        /// </summary>
        /// <returns>
        /// The HyperlinkToolTipFormatString dependency property.
        /// </returns>
        public static readonly RadProperty HyperlinkToolTipFormatStringProperty;

        /// <summary>
        /// Identifies the LineBreakingRuleLanguage dependency property.
        /// </summary>
        public static readonly RadProperty LineBreakingRuleLanguageProperty;

        /// <summary>
        /// Identifies the IsContextMenuEnabled dependency property.
        /// </summary>
        /// <returns>
        /// The IsContextMenuEnabled dependency property.
        /// </returns>
        public static readonly RadProperty IsContextMenuEnabledProperty;

        /// <summary>
        /// Identifies the IsSelectionMiniToolBarEnabled dependency property.
        /// </summary>
        /// <returns>
        /// The IsSelectionMiniToolBarEnabled dependency property.
        /// </returns>
        public static readonly RadProperty IsSelectionMiniToolBarEnabledProperty;

        /// <summary>
        /// Identifies the IsImageMiniToolBarEnabled dependency property.
        /// </summary>
        /// <returns>
        /// The IsImageMiniToolBarEnabled dependency property.
        /// </returns>
        public static readonly RadProperty IsImageMiniToolBarEnabledProperty;

        /// <summary>
        /// Identifies the LayoutMode dependency property.
        /// </summary>
        /// <returns>
        /// The LayoutMode dependency property.
        /// </returns>
        public static readonly RadProperty LayoutModeProperty;

        /// <summary>
        /// Identifies the ProtectionAuthenticationProvider dependency property.
        /// </summary>
        /// <returns>
        /// The ProtectionAuthenticationProvider dependency property.
        /// </returns>
        public static readonly RadProperty ProtectionAuthenticationProviderProperty;

        /// <summary>
        /// Identifies the BorderColor dependency property.
        /// </summary>
        /// <returns>
        /// The BorderColor dependency property.
        /// </returns>
        public static readonly RadProperty BorderColorProperty;

        /// <summary>
        /// Specifies the border color of the RadRichTextBox control. This value is represented in hexadecimal representation (e.g.: FF000000 where first two zeros stands for a transparency and others for R, G and B value)
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        [VsbBrowsable(true)]
        public Color BorderColor
        {
            get
            {
                // BorderColorProperty is registered with typeof(Color) and a Color default. The
                // unboxing cast therefore succeeds unless a value of another type is stored under
                // the same key.
                return (Color)this.GetValue(BorderColorProperty);
            }
            set
            {
                this.SetValue(BorderColorProperty, value);
            }
        }

        /// <summary>
        /// Specifies the selection fill color of the RadRichTextBox control. This value is represented in hexadecimal representation (e.g.: FF1AADAD where first two "FF" stand for a transparency and others for R, G and B value)
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [VsbBrowsable(true)]
        [Browsable(false)]
        public Color SelectionFillColor
        {
            get
            {
                // SelectionFillColorProperty is declared further down, which is fine here. Static
                // readonly fields are initialized before any instance exists, so this getter never
                // sees a null key. The value registered for that property is typed Color, so the
                // unboxing cast holds.
                return (Color)this.GetValue(RadRichTextBox.SelectionFillColorProperty);
            }
            set
            {
                this.SetValue(RadRichTextBox.SelectionFillColorProperty, value);
            }
        }

        /// <summary>
        /// Identifies the SelectionFillColor dependency property.
        /// </summary>
        /// <returns>
        /// The SelectionFillColor dependency property.
        /// </returns>
        public static readonly RadProperty SelectionFillColorProperty;

        /// <summary>
        /// Specifies the selection stroke color of the RadRichTextBox control. This value is represented in hexadecimal representation (e.g.: FF1AADAD where first two "FF" stand for a transparency and others for R, G and B value)
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        [Browsable(false)]
        [VsbBrowsable(true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public Color SelectionStrokeColor
        {
            get
            {
                // As with SelectionFillColor, the property key is declared below this accessor.
                // The registered type is Color, so the cast cannot fail for values set through
                // this setter.
                return (Color)this.GetValue(RadRichTextBox.SelectionStrokeColorProperty);
            }
            set
            {
                this.SetValue(RadRichTextBox.SelectionStrokeColorProperty, value);
            }
        }

        /// <summary>
        /// Identifies the SelectionStrokeColor dependency property.
        /// </summary>
        /// <returns>
        /// The SelectionStrokeColor dependency property.
        /// </returns>
        public static readonly RadProperty SelectionStrokeColorProperty;
        #endregion

        #region Fields

        /// <summary>
        /// Assigned once and never replaced afterwards, because the field is readonly.
        /// </summary>
        private readonly UIProviderRegistry uiManager;
        
        /// <summary>
        /// The presenter that can be set through the <see cref="EditorPresenter" /> property
        /// </summary>
        private IDocumentEditorPresenter customEditorPresenter;

        /// <summary>
        /// The presenter actually used by the editor. Generally the next logic is used:
        /// -if the document shown is the main document activeEditorPresenter=customEditorPresenter
        /// -otherwise headerFooterPresenter is created if we are not in the <see cref="EditorPresenter" />
        /// </summary>
        private IDocumentEditorPresenter activeEditorPresenter;

        /// <summary>
        /// Provides editor input handling (both user and code input).
        /// </summary>
        private RichTextEditorInputBehavior inputHandler;
        
        /// <summary>
        /// The radDocument member.
        /// </summary>
        private RadDocument document;

        /// <summary>
        /// The _content presenter.
        /// </summary>
        private ContentControl contentPresenter;

        /// <summary>
        /// Defines whether we are editing header/footer now
        /// </summary>
        private bool isInHeaderFooterEditMode;

        /// <summary>
        /// was this instance focusable before the editing was activated (so we can restore it later) 
        /// </summary>
        private bool isFocusableOldValue;

        /// <summary>
        /// was the selection of this instance enabled before the editing was activated (so we can restore it later) 
        /// </summary>
        private bool isSelectionEnabledOldValue;

        /// <summary>
        /// fields which handles the internals of the RadRichTextBox child controls. these fields
        /// are here to speed up the internal calls, as they are a method call when retrieving
        /// them from the parent control
        /// </summary>
        private RadScrollBarElement verticalScrollBar;

        /// <summary>
        /// The horizontal scroll bar.
        /// </summary>
        private RadScrollBarElement horizontalScrollBar;

        /// <summary>
        /// When constructed the control subscribes to the update layout notifications for the <see cref="Document" />.
        /// When there is a notification it executes updateLayoutDelayedExecution with some delay - for example
        /// when a key is pressed the delay is different.
        /// </summary>
        private DelayedExecution updateLayoutDelayedExecution;

        /// <summary>
        /// Holds the track changes options for this control.
        /// </summary>
        private TrackChangesOptions trackChangesOptions;

        /// <summary>
        /// Each dialog below is held per control instance in its own field, so each editor can
        /// carry its own implementation.
        /// </summary>
        private IParagraphPropertiesDialog paragraphPropertiesDialog;

        private IInsertSymbolWindow insertSymbolWindow;

        private IInsertHyperlinkDialog insertHyperlinkDialog;

        private IManageBookmarksDialog manageBookmarksDialog;

        private IFindReplaceDialog findReplaceDialog;

        private IInsertTableDialog insertTableDialog;

        private ITablePropertiesDialog tablePropertiesDialog;

        private ITableBordersDialog tableBordersDialog;

        private IFloatingBlockPropertiesDialog floatingBlockPropertiesDialog;

        private ITabStopsPropertiesDialog tabStopsPropertiesDialog;

        private IFontPropertiesDialog fontPropertiesDialog;

        private ISpellCheckingDialog spellCheckingDialog;

        private IEditCustomDictionaryDialog editCustomDictionaryDialog;

        /// <summary>
        /// Held like the dialogs; IsContextMenuEnabled is a separate switch for whether the menu is
        /// used.
        /// </summary>
        private IContextMenu contextMenu;

        private ISelectionMiniToolBar selectionMiniToolBar;

        private IImageEditorDialog imageEditorDialog;

        private IImageMiniToolBar imageMiniToolBar;

        /// <summary>
        /// Coordinates the selection and image mini toolbars held in the fields above.
        /// </summary>
        private MiniToolBarManager miniToolBarManager;

        private IInsertDateTimeDialog insertDateTimeDialog;

        private IProtectDocumentDialog protectDocumentDialog;

        private IUnprotectDocumentDialog unprotectDocumentDialog;

        private IChangeEditingPermissionsDialog changeEditingPermissionsDialog;

        private IStyleFormattingPropertiesDialog styleFormattingPropertiesDialog;

        private IManageStylesDialog manageStylesDialog;

        private IInsertCrossReferenceWindow insertCrossReferenceWindow;

        private IInsertTableOfContentsDialog insertTableOfContentsDialog;

        private IAddNewBibliographicSourceDialog addNewBibliographicSourceDialog;

        private IManageBibliographicSourcesDialog manageBibliographicSourcesDialog;

        private IInsertCaptionDialog insertCaptionDialog;

        private IWatermarkSettingsDialog watermarkSettingsDialog;

        private INotesDialog notesDialog;

        private ISetNumberingValueDialog setNumberingValueDialog;

        private ICodeFormattingDialog codeFormattingDialog;

        /// <summary>
        /// Holds the builder for the UI layers drawn over the document.
        /// </summary>
        private UILayersBuilder uiLayersBuilder;

        /// <summary>
        /// Holds the factory the control uses to create carets.
        /// </summary>
        private ICaretFactory caretFactory;

        /// <summary>
        /// Needed to prevent changing of the document presentation in some cases. When true
        /// the presentor returned by DocumentPresetation.CreateDocumentEditorPresenter() won't be 
        /// assigned unless ActiveEditorPresenter == null
        /// </summary>
        private bool suppressPresenterChanging;

        /// <summary>
        /// Indicates whether the instance should ignore the current style change events.
        /// </summary>
        private bool suspendStyleChangeEvents;

        /// <summary>
        /// The current span style.
        /// </summary>
        private readonly Span currentSpanStyle;

        /// <summary>
        /// The current paragraph style.
        /// </summary>
        private readonly Paragraph currentParagraphStyle;

        /// <summary>
        /// The default style values.
        /// </summary>
        private StyleDefinition defaultStyleValues;

        /// <summary>
        /// The current inline style editing.
        /// </summary>
        private StyleDefinition currentEditingStyle;

        /// <summary>
        /// Indicates whether the instance is internally changing the current span style.
        /// </summary>
        private bool currentSpanStyleChangesInternally;

        /// <summary>
        /// The current visible page.
        /// </summary>
        private int currentVisiblePage;

        /// <summary>
        /// The spell checker.
        /// </summary>
        private ISpellChecker spellChecker;

        /// <summary>
        /// Ignored words are kept separate from the spell checker field, so the two can be replaced
        /// independently.
        /// </summary>
        private IIgnoredWordDictionary ignoredWords;

        /// <summary>
        /// The select replace service.
        /// </summary>
        private DocumentSelectReplaceStateService selectReplaceService;

        /// <summary>
        /// By default, fields show their result rather than their code.
        /// </summary>
        private FieldDisplayMode fieldsDisplayMode = FieldDisplayMode.Result;

        /// <summary>
        /// By default, field shading is automatic.
        /// </summary>
        private FieldShadingType fieldShadingType = FieldShadingType.AutoShade;

        /// <summary>
        /// Automatic hyperlink insertion is on by default. The two patterns below decide which
        /// words qualify.
        /// </summary>
        private bool autoInsertHyperlinks = true;

        private string hyperlinkPattern = @"^(http://www\.|www\.|(ht|f)tps?://)\S+$";

        private string emailPattern = @"^((mailto)?:?)\S+@\S+\.\S+$";

        /// <summary>
        /// This is the smallest width, in layout units, allowed for the comment pane.
        /// </summary>
        private double commentPaneMinWidth = 60;

        /// <summary>
        /// The currently selected comment.
        /// </summary>
        private Comment selectedComment;

        /// <summary>
        /// This is the note counterpart of selectedComment.
        /// </summary>
        private Note selectedNote;

        /// <summary>
        /// Readonly, so the header/footer UI context stays the same object for the lifetime of the
        /// control.
        /// </summary>
        private readonly HeaderFooterUIContext headerFooterUIContext;

        /// <summary>
        /// Holds the command set of the main editor, kept separately from any header/footer editing
        /// context.
        /// </summary>
        private RichTextBoxCommands mainEditorCommands;

        /// <summary>
        /// Greater than 0 if the update layout is suspended.
        /// </summary>
        private int suspendUpdateLayoutCounter;

        /// <summary>
        /// Holds whether selection markers should currently be shown.
        /// </summary>
        private bool shouldShowSelectionMarkers;

        /// <summary>
        /// The id of the document this instance is created with.
        /// </summary>
        private int defaultDocumentId;

        /// <summary>
        /// Holds the editor through which document edits are made.
        /// </summary>
        private RadDocumentEditor documentEditor;

        #endregion

        #region Events

        /// <summary>
        /// Occurs when selection changes.
        /// </summary>
        public event EventHandler SelectionChanged;

        protected virtual void OnSelectionChanged(EventArgs e)
        {
            // When no handler is attached, nothing is raised and the EventArgs are not used.
            if (this.SelectionChanged != null)
            {
                this.SelectionChanged(this, e);
            }
        }

        /// <summary>
        /// Occurs when the current document is about to be changed.
        /// </summary>
        public event EventHandler DocumentChanging;

        /// <summary>
        /// Raised with EventArgs.Empty; subscribers receive no details about the incoming document.
        /// </summary>
        protected virtual void OnDocumentChanging()
        {
            if (this.DocumentChanging != null)
            {
                this.DocumentChanging(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the local user info is changed.
        /// </summary>
        public event EventHandler UserInfoChanged;

        protected virtual void OnUserInfoChanged()
        {
            if (this.UserInfoChanged != null)
            {
                this.UserInfoChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the protection state of the document is changed.
        /// </summary>
        public event EventHandler ProtectionStateChanged;

        protected virtual void OnProtectionStateChanged()
        {
            if (this.ProtectionStateChanged != null)
            {
                this.ProtectionStateChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the document is changed.
        /// </summary>
        public event EventHandler DocumentChanged;

        /// <summary>
        /// Raised with EventArgs.Empty, like DocumentChanging; any details have to be read from the
        /// control itself.
        /// </summary>
        protected virtual void OnDocumentChanged()
        {
            if (this.DocumentChanged != null)
            {
                this.DocumentChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the document layout mode is changed.
        /// </summary>
        public event EventHandler DocumentLayoutModeChanged;

        protected virtual void OnDocumentLayoutModeChanged()
        {
            if (this.DocumentLayoutModeChanged != null)
            {
                this.DocumentLayoutModeChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the document is eddited.
        /// </summary>
        public event EventHandler DocumentContentChanged;

        protected virtual void OnDocumentContentChanged()
        {
            if (this.DocumentContentChanged != null)
            {
                this.DocumentContentChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the document presentation is changed.
        /// </summary>
        public event EventHandler<PresentationChangedEventArgs> DocumentPresentationChanged;

        protected virtual void OnDocumentPresentationChanged(PresentationChangedEventArgs e)
        {
            if (this.DocumentPresentationChanged != null)
            {
                this.DocumentPresentationChanged(this, e);
            }
        }

        /// <summary>
        /// Occurs when the document has been layouted and arranged.
        /// </summary>
        public event EventHandler DocumentArranged;

        protected virtual void OnDocumentArranged()
        {
            if (this.DocumentArranged != null)
            {
                this.DocumentArranged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the current span style is changed.
        /// </summary>
        public event EventHandler CurrentSpanStyleChanged;

        /// <summary>
        /// An override that skips the base call loses both the suspension check and the follow-up
        /// editing-style notification.
        /// </summary>
        protected virtual void OnCurrentSpanStyleChanged()
        {
            // While suspendStyleChangeEvents is set, this returns before raising anything. That
            // includes the CurrentEditingStyleChanged notification below, so listeners get no
            // style events at all during the suspension.
            if (this.suspendStyleChangeEvents)
            {
                return;
            }

            if (this.CurrentSpanStyleChanged != null)
            {
                this.CurrentSpanStyleChanged(this, EventArgs.Empty);
            }

            // The editing-style notification is raised after CurrentSpanStyleChanged, so span
            // listeners run first. A single span change therefore produces two events: the span
            // one and then the editing-style one.
            this.OnCurrentEditingStyleChanged();
        }

        /// <summary>
        /// Occurs when the current paragraph style is changed.
        /// </summary>
        public event EventHandler CurrentParagraphStyleChanged;

        protected virtual void OnCurrentParagraphStyleChanged()
        {
            // This is the same suspension check as for span style changes. When the flag is set,
            // neither the paragraph event nor the editing-style event is raised.
            if (this.suspendStyleChangeEvents)
            {
                return;
            }

            if (this.CurrentParagraphStyleChanged != null)
            {
                this.CurrentParagraphStyleChanged(this, EventArgs.Empty);
            }

            // The paragraph path also raises the editing-style event after its own event.
            // CurrentEditingStyleChanged therefore fires for both span and paragraph changes, and
            // cannot tell them apart.
            this.OnCurrentEditingStyleChanged();
        }

        /// <summary>
        /// Occurs when the current editing style is changed.
        /// </summary>
        public event EventHandler CurrentEditingStyleChanged;

        /// <summary>
        /// This method has no suspension check of its own. It is only silenced by the callers'
        /// early return, so calling it directly always notifies subscribers.
        /// </summary>
        protected virtual void OnCurrentEditingStyleChanged()
        {
            if (this.CurrentEditingStyleChanged != null)
            {
                this.CurrentEditingStyleChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the actual (in the layout) selected box is changed. See <see cref="SelectedLayoutBoxChangedEventArgs" />.
        /// </summary>                
        public event EventHandler<SelectedLayoutBoxChangedEventArgs> SelectedLayoutBoxChanged;

        /// <summary>
        /// The event args are only allocated when there is at least one subscriber. The layout box
        /// is passed through unchanged, including null.
        /// </summary>
        internal virtual void OnSelectedLayoutBoxChanged(Telerik.WinForms.Documents.Layout.LayoutBox layoutBoxNode)
        {
            if (this.SelectedLayoutBoxChanged != null)
            {
                this.SelectedLayoutBoxChanged(this, new SelectedLayoutBoxChangedEventArgs(layoutBoxNode));
            }
        }

        /// <summary>
        /// Occurs when the scale factor is changed.
        /// </summary>
        public event EventHandler ScaleFactorChanged;

        /// <summary>
        /// Carries no old or new value; subscribers read ScaleFactor themselves.
        /// </summary>
        protected virtual void OnScaleFactorChanged()
        {
            if (this.ScaleFactorChanged != null)
            {
                this.ScaleFactorChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the current visible page is changed.
        /// </summary>
        public event EventHandler CurrentVisiblePageChanged;

        protected virtual void OnCurrentVisiblePageChanged()
        {
            if (this.CurrentVisiblePageChanged != null)
            {
                this.CurrentVisiblePageChanged(this, EventArgs.Empty);
            }
        }







        /// <summary>
        /// Occurs when selection is changed after clicking with the left mouse button. Two clicks that results with
        /// selection of a single word fire only this event.
        /// </summary>
        public event EventHandler SingleLeftMouseButtonClickSelectionChanged;

        /// <summary>
        /// Occurs when selection is changed after double clicking with the left mouse button.
        /// </summary>
        public event EventHandler DoubleLeftMouseButtonClickSelectionChanged;



        /// <summary>
        /// Occurs when the print operation is cancelled.
        /// </summary>
        public event EventHandler PrintCancelled;


        /// <summary>
        /// Occurs when the text properties are changed.
        /// </summary>
        public event EventHandler TextPropertiesChanged;




        /// <summary>
        /// Occurs when a mouse button is clicked.
        /// </summary>
        public event EventHandler<MouseButtonEventArgs> MouseButtonClick;

        /// <summary>
        /// Fires when a <see cref="UILayer" /> completes its initialization.
        /// </summary>
        public event EventHandler<ProviderUILayerInitilizedEventArgs> ProviderUILayerInitilized;

        /// <summary>
        /// The previous read-only state.
        /// </summary>
        private bool prevReadOnly;

        /// <summary>
        /// This, together with prevPresenter and prevCustomPresentor, stores earlier state next to
        /// prevReadOnly, so it can be compared with or restored from later.
        /// </summary>
        private DocumentLayoutMode prevLayoutMode;

        /// <summary>
        /// Holds the earlier active presenter, kept apart from the custom one set through
        /// EditorPresenter.
        /// </summary>
        private IDocumentEditorPresenter prevPresenter;

        /// <summary>
        /// Holds the earlier presenter that was set through EditorPresenter.
        /// </summary>
        private IDocumentEditorPresenter prevCustomPresentor;

        #endregion

        #region Printing

        /// <summary>
        /// The print settings.
        /// </summary>
        private PrintSettings printSettings;

        /// <summary>
        /// The print presenter.
        /// </summary>
        private DocumentPrintPresenter printPresenter;

        #endregion
    }
}
