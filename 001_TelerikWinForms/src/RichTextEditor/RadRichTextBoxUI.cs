/*
 * Binds a RadDocument to the rich text box and builds the on-screen editor around it. The Document
 * setter detaches the outgoing document's events and resets editing modes. It then creates a
 * RadDocumentEditor for the new document, re-subscribes, and rebuilds the editor presenter, whose
 * type is picked from the document's layout mode. Switching the active editor swaps the Commands
 * object and editing context between this box and another RadRichTextBox. Each dialog, menu and
 * toolbar property lazily creates a default implementation that callers may replace. Changes to
 * the protection provider or its authentication data invalidate the document's permissions and
 * raise the protection-state notification.
 */
using System;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs;

namespace Telerik.WinForms.RichTextEditor
{
  public partial class RadRichTextBox : FrameworkElement, IDocumentEditorPresenterContainer, IDocumentEditor, ITextInputCommandsHandler, Telerik.WinControls.UI.IPrintable
  {
    #region Scroll bars and layout

    public Telerik.WinControls.UI.RadScrollBarElement VerticalScrollBar
    {
      get { return verticalScrollBar; }
    }

    public Telerik.WinControls.UI.RadScrollBarElement HorizontalScrollBar
    {
      get { return horizontalScrollBar; }
    }

    /// <summary>
    /// Null is accepted; LayoutModePropertyChanged treats a null value the same as any non-Paged
    /// mode.
    /// </summary>
    public DocumentLayoutMode? LayoutMode
    {
      get { return (DocumentLayoutMode?)GetValue(LayoutModeProperty); }
      set { SetValue(LayoutModeProperty, value); }
    }

    /// <summary>
    /// Header/footer edit mode is kept only while the new value is Paged; null, Flow or any other
    /// mode switches it off. Document miscellaneous properties are re-synchronised in every case.
    /// </summary>
    private static void LayoutModePropertyChanged(object o, RadPropertyChangedEventArgs e)
    {
      RadRichTextBox richTextBox = (RadRichTextBox)o;
      if (e.NewValue == null || (DocumentLayoutMode)e.NewValue != DocumentLayoutMode.Paged)
      {
        richTextBox.IsInHeaderFooterEditMode = false;
      }
      richTextBox.SynchDocumentMiscProperties();
    }

    #endregion

    #region Protection

    public IProtectionAuthenticationProvider ProtectionAuthenticationProvider
    {
      get { return (IProtectionAuthenticationProvider)GetValue(ProtectionAuthenticationProviderProperty); }
      set { SetValue(ProtectionAuthenticationProviderProperty, value); }
    }

    /// <summary>
    /// Moves the AuthenticationDataChanged subscription from the old provider to the new one, so
    /// only the current provider can trigger permission refreshes on this box. Either side may be
    /// null. Permissions are invalidated right away, because a different provider can grant
    /// different rights.
    /// </summary>
    private static void ProtectionAuthenticationProviderChangedCallback(RadObject sender, RadPropertyChangedEventArgs e)
    {
      RadRichTextBox richTextBox = (RadRichTextBox)sender;
      IProtectionAuthenticationProvider oldProvider = (IProtectionAuthenticationProvider)e.OldValue;
      IProtectionAuthenticationProvider newProvider = (IProtectionAuthenticationProvider)e.NewValue;
      if (oldProvider != null)
      {
        oldProvider.AuthenticationDataChanged -= richTextBox.ProtectionAuthenticationProvider_AuthenticationDataChanged;
      }
      if (newProvider != null)
      {
        newProvider.AuthenticationDataChanged += richTextBox.ProtectionAuthenticationProvider_AuthenticationDataChanged;
      }
      richTextBox.Document.InvalidatePermissions();
      richTextBox.OnProtectionStateChanged();
    }

    /// <summary>
    /// Raised by the current provider when its data changes. It repeats the same
    /// invalidate-then-notify steps as a provider swap, so the visible protection state follows the
    /// new credentials.
    /// </summary>
    private void ProtectionAuthenticationProvider_AuthenticationDataChanged(object sender, EventArgs e)
    {
      document.InvalidatePermissions();
      OnProtectionStateChanged();
    }

    #endregion

    #region Document

    public Paragraph CurrentParagraphStyle
    {
      get { return currentParagraphStyle; }
    }

    /// <summary>
    /// Assigning the same instance returns at once and raises no events. Otherwise the steps run in
    /// a fixed order: notify, detach the old document, swap, build the editor, attach the new
    /// document, rebuild the presenter, then raise the change notifications.
    /// </summary>
    public RadDocument Document
    {
      get { return document; }
      set
      {
        if (document == value)
        {
          return;
        }

        // The changing notifications are raised while the old document is still attached, so
        // listeners and the presenter can still read it.
        OnDocumentChanging();
        if (activeEditorPresenter != null)
        {
          activeEditorPresenter.DoOnDocumentChanging();
        }
        // The selected comment and note are cleared before the swap, so neither remains selected
        // once its document is replaced.
        if (SelectedComment != null)
        {
          SelectedComment = null;
        }
        if (SelectedNote != null)
        {
          SelectedNote = null;
        }

        // Forces this box back to being the active main editor, which also restores
        // mainEditorCommands if a header/footer or other editor was active.
        SetActiveDocumentEditorInternal(this, DocumentEditorType.MainDocument);

        // Each handler removed here must match a subscription below. Otherwise the old document
        // would keep calling into this box after it is replaced.
        if (document != null)
        {
          document.StreamFromUriResolving -= Document_StreamFromUriResolving;
          document.Selection.SelectionChanged -= Selection_SelectionChanged;
          document.LayoutModeChanged -= Document_LayoutModeChanged;
          document.DocumentContentChanged -= Document_DocumentContentChanged;
          document.DocumentArranged -= Document_DocumentArranged;
          document.PresentationChanged -= Document_PresentationChanged;
          document.HyperlinkClicked -= Document_HyperlinkClicked;
          document.MergeFieldToStringConverting -= Document_MergeFieldToStringConverting;
          document.UserAuthenticationRequest -= Document_UserAuthenticationRequest;
          document.ProtectionSettingsChanged -= Document_ProtectionSettingsChanged;
          document.CommandError -= Document_CommandError;
          document.RequestCurrentUserInfo -= Document_RequestCurrentUserInfo;
          // The search/replace service is detached from the old document's events and dropped, so
          // it is not reused with the new document.
          if (selectReplaceService != null)
          {
            selectReplaceService.UnsubscribeFromDocumentEvents();
            selectReplaceService = null;
          }
        }

        // Header/footer edit mode is cleared before the field changes, so the mode never applies
        // to the incoming document.
        IsInHeaderFooterEditMode = false;
        document = value;
        // Creates a RadDocumentEditor for the new document, or sets the editor to null when the
        // value is null.
        InitDocumentEditor();

        if (document != null)
        {
          document.StreamFromUriResolving += Document_StreamFromUriResolving;
          document.Selection.SelectionChanged += Selection_SelectionChanged;
          document.LayoutModeChanged += Document_LayoutModeChanged;
          document.DocumentContentChanged += Document_DocumentContentChanged;
          document.DocumentArranged += Document_DocumentArranged;
          document.PresentationChanged += Document_PresentationChanged;
          document.HyperlinkClicked += Document_HyperlinkClicked;
          document.MergeFieldToStringConverting += Document_MergeFieldToStringConverting;
          document.UserAuthenticationRequest += Document_UserAuthenticationRequest;
          document.ProtectionSettingsChanged += Document_ProtectionSettingsChanged;
          document.CommandError += Document_CommandError;
          document.RequestCurrentUserInfo += Document_RequestCurrentUserInfo;
          // Miscellaneous properties and default style values are synchronised only after
          // subscribing, so changes they cause reach this box's handlers.
          SynchDocumentMiscProperties();
          SynchDocumentDefaultValues();
        }

        // The presenter is rebuilt for the new document's layout mode without clearing the text
        // object pools.
        InitActiveEditorPresenter(false);
        OnDocumentChanged();
        OnProtectionStateChanged();
        // These notifications fire even when the new document is null, so listeners also learn
        // that the box became empty.
        OnSelectionChanged(EventArgs.Empty);

        // Layout-mode, arrange and dialog synchronisation need a document, so they are skipped for
        // null.
        if (document != null)
        {
          OnDocumentLayoutModeChanged();
          OnDocumentArranged();
          SyncNonModalDialogsWith(this);
        }
      }
    }

    internal bool DisableClipping { get; set; }

    internal UIElement OwnerUIElement { get; set; }

    public PermissionInfoCollection Users { get; set; }

    #endregion

    #region Dialogs and tool bars

    /// <summary>
    /// Lazy default: the first read creates a ParagraphPropertiesDialog, and a setter can replace
    /// it with a custom implementation. Setting null makes the next read create a new default. The
    /// other dialog properties with the same getter shape follow this rule.
    /// </summary>
    public IParagraphPropertiesDialog ParagraphPropertiesDialog
    {
      get
      {
        if (paragraphPropertiesDialog == null)
        {
          paragraphPropertiesDialog = new ParagraphPropertiesDialog();
        }
        return paragraphPropertiesDialog;
      }
      set { paragraphPropertiesDialog = value; }
    }

    public IInsertSymbolWindow InsertSymbolWindow
    {
      get
      {
        if (insertSymbolWindow == null)
        {
          insertSymbolWindow = new InsertSymbolDialog();
        }
        return insertSymbolWindow;
      }
      set { insertSymbolWindow = value; }
    }

    public IInsertHyperlinkDialog InsertHyperlinkDialog
    {
      get
      {
        if (insertHyperlinkDialog == null)
        {
          insertHyperlinkDialog = new InsertHyperlinkDialog();
        }
        return insertHyperlinkDialog;
      }
      set { insertHyperlinkDialog = value; }
    }

    public IManageBookmarksDialog ManageBookmarksDialog
    {
      get
      {
        if (manageBookmarksDialog == null)
        {
          manageBookmarksDialog = new ManageBookmarksDialog();
        }
        return manageBookmarksDialog;
      }
      set { manageBookmarksDialog = value; }
    }

    public IFindReplaceDialog FindReplaceDialog
    {
      get
      {
        if (findReplaceDialog == null)
        {
          findReplaceDialog = new FindReplaceDialog();
        }
        return findReplaceDialog;
      }
      set { findReplaceDialog = value; }
    }

    public IInsertTableDialog InsertTableDialog
    {
      get
      {
        if (insertTableDialog == null)
        {
          insertTableDialog = new InsertTableDialog();
        }
        return insertTableDialog;
      }
      set { insertTableDialog = value; }
    }

    public ITablePropertiesDialog TablePropertiesDialog
    {
      get
      {
        if (tablePropertiesDialog == null)
        {
          tablePropertiesDialog = new TablePropertiesDialog();
        }
        return tablePropertiesDialog;
      }
      set { tablePropertiesDialog = value; }
    }

    public ITableBordersDialog TableBordersDialog
    {
      get
      {
        if (tableBordersDialog == null)
        {
          tableBordersDialog = new TableBordersDialog();
        }
        return tableBordersDialog;
      }
      set { tableBordersDialog = value; }
    }

    public IFloatingBlockPropertiesDialog FloatingBlockPropertiesDialog
    {
      get
      {
        if (floatingBlockPropertiesDialog == null)
        {
          floatingBlockPropertiesDialog = new FloatingBlockPropertiesDialog();
        }
        return floatingBlockPropertiesDialog;
      }
      set { floatingBlockPropertiesDialog = value; }
    }

    public ITabStopsPropertiesDialog TabStopsPropertiesDialog
    {
      get
      {
        if (tabStopsPropertiesDialog == null)
        {
          tabStopsPropertiesDialog = new TabStopsPropertiesDialog();
        }
        return tabStopsPropertiesDialog;
      }
      set { tabStopsPropertiesDialog = value; }
    }

    public IFontPropertiesDialog FontPropertiesDialog
    {
      get
      {
        if (fontPropertiesDialog == null)
        {
          fontPropertiesDialog = new FontPropertiesDialog();
        }
        return fontPropertiesDialog;
      }
      set { fontPropertiesDialog = value; }
    }

    public ISpellCheckingDialog SpellCheckingDialog
    {
      get
      {
        if (spellCheckingDialog == null)
        {
          spellCheckingDialog = new SpellCheckingDialog();
        }
        return spellCheckingDialog;
      }
      set { spellCheckingDialog = value; }
    }

    public IEditCustomDictionaryDialog EditCustomDictionaryDialog
    {
      get
      {
        if (editCustomDictionaryDialog == null)
        {
          editCustomDictionaryDialog = new EditCustomDictionaryDialog();
        }
        return editCustomDictionaryDialog;
      }
      set { editCustomDictionaryDialog = value; }
    }

    /// <summary>
    /// Reading ContextMenu creates the built-in ContextMenu on first use. Assigning a custom
    /// IContextMenu replaces it.
    /// </summary>
    public IContextMenu ContextMenu
    {
      get
      {
        if (contextMenu == null)
        {
          contextMenu = new Telerik.WinControls.RichTextEditor.UI.ContextMenu();
        }
        return contextMenu;
      }
      set { contextMenu = value; }
    }

    /// <summary>
    /// Internal and without a setter, so the manager is always the one created here for this box on
    /// first access.
    /// </summary>
    internal MiniToolBarManager MiniToolBarManager
    {
      get
      {
        if (miniToolBarManager == null)
        {
          miniToolBarManager = new MiniToolBarManager(this);
        }
        return miniToolBarManager;
      }
    }

    public ISelectionMiniToolBar SelectionMiniToolBar
    {
      get
      {
        if (selectionMiniToolBar == null)
        {
          selectionMiniToolBar = new SelectionMiniToolBar();
        }
        return selectionMiniToolBar;
      }
      set { selectionMiniToolBar = value; }
    }

    /// <summary>
    /// Unlike most dialog properties, this one has no lazy default. It returns null until a value
    /// is assigned. ImageMiniToolBar below behaves the same way.
    /// </summary>
    public IImageEditorDialog ImageEditorDialog
    {
      get { return imageEditorDialog; }
      set { imageEditorDialog = value; }
    }

    public IImageMiniToolBar ImageMiniToolBar
    {
      get { return imageMiniToolBar; }
      set { imageMiniToolBar = value; }
    }

    public IInsertDateTimeDialog InsertDateTimeDialog
    {
      get
      {
        if (insertDateTimeDialog == null)
        {
          insertDateTimeDialog = new InsertDateTimeDialog();
        }
        return insertDateTimeDialog;
      }
      set { insertDateTimeDialog = value; }
    }

    public IProtectDocumentDialog ProtectDocumentDialog
    {
      get
      {
        if (protectDocumentDialog == null)
        {
          protectDocumentDialog = new ProtectDocumentDialog();
        }
        return protectDocumentDialog;
      }
      set { protectDocumentDialog = value; }
    }

    public IUnprotectDocumentDialog UnprotectDocumentDialog
    {
      get
      {
        if (unprotectDocumentDialog == null)
        {
          unprotectDocumentDialog = new UnprotectDocumentDialog();
        }
        return unprotectDocumentDialog;
      }
      set { unprotectDocumentDialog = value; }
    }

    public IChangeEditingPermissionsDialog ChangeEditingPermissionsDialog
    {
      get
      {
        if (changeEditingPermissionsDialog == null)
        {
          changeEditingPermissionsDialog = new ChangeEditingPermissionsDialog();
        }
        return changeEditingPermissionsDialog;
      }
      set { changeEditingPermissionsDialog = value; }
    }

    public IStyleFormattingPropertiesDialog StyleFormattingPropertiesDialog
    {
      get
      {
        if (styleFormattingPropertiesDialog == null)
        {
          styleFormattingPropertiesDialog = new StyleFormattingPropertiesDialog();
        }
        return styleFormattingPropertiesDialog;
      }
      set { styleFormattingPropertiesDialog = value; }
    }

    public IManageStylesDialog ManageStylesDialog
    {
      get
      {
        if (manageStylesDialog == null)
        {
          manageStylesDialog = new ManageStylesDialog();
        }
        return manageStylesDialog;
      }
      set { manageStylesDialog = value; }
    }

    public IInsertCrossReferenceWindow InsertCrossReferenceWindow
    {
      get
      {
        if (insertCrossReferenceWindow == null)
        {
          insertCrossReferenceWindow = new InsertCrossReferenceWindow();
        }
        return insertCrossReferenceWindow;
      }
      set { insertCrossReferenceWindow = value; }
    }

    public IInsertTableOfContentsDialog InsertTableOfContentsDialog
    {
      get
      {
        if (insertTableOfContentsDialog == null)
        {
          insertTableOfContentsDialog = new InsertTableOfContentsDialog();
        }
        return insertTableOfContentsDialog;
      }
      set { insertTableOfContentsDialog = value; }
    }

    public IAddNewBibliographicSourceDialog AddNewBibliographicSourceDialog
    {
      get
      {
        if (addNewBibliographicSourceDialog == null)
        {
          addNewBibliographicSourceDialog = new AddNewBibliographicSourceDialog();
        }
        return addNewBibliographicSourceDialog;
      }
      set { addNewBibliographicSourceDialog = value; }
    }

    public IManageBibliographicSourcesDialog ManageBibliographicSourcesDialog
    {
      get
      {
        if (manageBibliographicSourcesDialog == null)
        {
          manageBibliographicSourcesDialog = new ManageBibliographicSourcesDialog();
        }
        return manageBibliographicSourcesDialog;
      }
      set { manageBibliographicSourcesDialog = value; }
    }

    public IInsertCaptionDialog InsertCaptionDialog
    {
      get
      {
        if (insertCaptionDialog == null)
        {
          insertCaptionDialog = new InsertCaptionDialog();
        }
        return insertCaptionDialog;
      }
      set { insertCaptionDialog = value; }
    }

    public IWatermarkSettingsDialog WatermarkSettingsDialog
    {
      get
      {
        if (watermarkSettingsDialog == null)
        {
          watermarkSettingsDialog = new WatermarkSettingsDialog();
        }
        return watermarkSettingsDialog;
      }
      set { watermarkSettingsDialog = value; }
    }

    public INotesDialog NotesDialog
    {
      get
      {
        if (notesDialog == null)
        {
          notesDialog = new NotesDialog();
        }
        return notesDialog;
      }
      set { notesDialog = value; }
    }

    public ISetNumberingValueDialog SetNumberingValueDialog
    {
      get
      {
        if (setNumberingValueDialog == null)
        {
          setNumberingValueDialog = new SetNumberingValueDialog();
        }
        return setNumberingValueDialog;
      }
      set { setNumberingValueDialog = value; }
    }

    public ICodeFormattingDialog CodeFormattingDialog
    {
      get
      {
        if (codeFormattingDialog == null)
        {
          codeFormattingDialog = new CodeFormattingDialog();
        }
        return codeFormattingDialog;
      }
      set { codeFormattingDialog = value; }
    }

    #endregion

    #region Editing styles and selection markers

    /// <summary>
    /// Copies the value of one style property from the span at the start of the first selection
    /// range into CurrentSpanStyle. A toggle command then starts from the selection's actual state
    /// rather than a stale current style. An empty selection, or a position with no span box,
    /// leaves CurrentSpanStyle unchanged.
    /// </summary>
    private void UpdateCurrentSpanStyleBeforeToggleCommand(IStylePropertyDefinition propertyDefinition)
    {
      if (!Document.Selection.IsEmpty)
      {
        SpanLayoutBox spanBox = Document.Selection.Ranges.First.StartPosition.GetCurrentSpanBox();
        if (spanBox != null)
        {
          object value = spanBox.AssociatedSpan.GetStyleProperty(propertyDefinition).GetValueAsObject(null);
          CurrentSpanStyle.SetPropertyValue(propertyDefinition, value);
        }
      }
    }

    /// <summary>
    /// The layout is invalidated only on an actual change, so repeated show or hide calls do not
    /// cause extra layout passes.
    /// </summary>
    private void SetShouldShowSelectionMarkers(bool value)
    {
      if (shouldShowSelectionMarkers != value)
      {
        shouldShowSelectionMarkers = value;
        InvalidateEditorLayout();
      }
    }

    internal void ShowSelectionMarkers()
    {
      SetShouldShowSelectionMarkers(true);
    }

    internal void HideSelectionMarkers()
    {
      SetShouldShowSelectionMarkers(false);
    }

    #endregion

    #region Active document editor

    /// <summary>
    /// For MainDocument, the editor must be null or this box, and null is replaced by this. Any
    /// other box with MainDocument throws InvalidOperationException, and a non-RadRichTextBox
    /// editor throws NotSupportedException. Nothing happens when the requested editor is already
    /// active.
    /// </summary>
    private void SetActiveDocumentEditorInternal(IDocumentEditor documentEditor, DocumentEditorType documentEditorType)
    {
      if (documentEditorType == DocumentEditorType.MainDocument && documentEditor != null && documentEditor != this)
      {
        throw new InvalidOperationException("Can not set DocumentEditorType.MainDocument to different RadRichtextBox");
      }
      if (documentEditorType == DocumentEditorType.MainDocument)
      {
        documentEditor = this;
      }

      RadRichTextBox newEditor = documentEditor as RadRichTextBox;
      if (newEditor == null)
      {
        throw new NotSupportedException("Active document editor must be of RadRichTextBox type.");
      }

      if (ActiveEditor != newEditor)
      {
        RadRichTextBox oldEditor = ActiveEditor;
        ActiveEditor = newEditor;
        // When this box becomes active again, its own commands and a null nested editing context
        // are restored. For another editor, such as a header/footer box, Commands becomes a
        // translator that wraps that editor's commands together with mainEditorCommands, and the
        // editing context points at the other editor's context.
        if (this == ActiveEditor)
        {
          Commands = mainEditorCommands;
          CurrentEditingContext.SetActiveEditorEditingContext(null, documentEditorType);
        }
        else
        {
          Commands = new RichTextBoxCommandsTranslator(ActiveEditor.Commands, mainEditorCommands);
          CurrentEditingContext.SetActiveEditorEditingContext(ActiveEditor.CurrentEditingContext, documentEditorType);
        }
        // Editor properties are carried over from the previous editor to the new one before the
        // change event fires, so handlers see the new editor already configured.
        ActiveEditor.CopyEditorPropertyValuesFrom(oldEditor, true);
        OnActiveDocumentEditorChanged(new ActiveDocumentEditorChangedEventArgs(oldEditor, ActiveEditor, documentEditorType));
      }
    }

    /// <summary>
    /// Entering header/footer mode saves the current IsFocusable and IsSelectionEnabled values,
    /// then disables both on this box. Leaving the mode restores the saved pair. The restore is
    /// only meaningful after a preceding call made with the mode on.
    /// </summary>
    private void UpdateEditorPropertiesByHeaderFooterEditorMode()
    {
      if (IsInHeaderFooterEditMode)
      {
        isFocusableOldValue = IsFocusable;
        isSelectionEnabledOldValue = IsSelectionEnabled;
        IsFocusable = false;
        IsSelectionEnabled = false;
        return;
      }
      IsFocusable = isFocusableOldValue;
      IsSelectionEnabled = isSelectionEnabledOldValue;
    }

    #endregion

    #region Implementation of IDocumentEditorPresenterContainer

    void IDocumentEditorPresenterContainer.SetActiveDocumentEditor(IDocumentEditor documentEditor, DocumentEditorType documentEditorType)
    {
      SetActiveDocumentEditorInternal(documentEditor, documentEditorType);
    }

    void IDocumentEditorPresenterContainer.UpdateCurrentVisiblePage(int newValue)
    {
      CurrentVisiblePage = newValue;
    }

    /// <summary>
    /// A no-op while no presenter exists, so callers need not check for one.
    /// </summary>
    void IDocumentEditorPresenterContainer.InvalidateEditorMeasure()
    {
      if (activeEditorPresenter == null)
      {
        return;
      }
      activeEditorPresenter.InvalidatePresenterMeasure();
    }

    void IDocumentEditorPresenterContainer.InvalidateEditorArrange()
    {
      if (activeEditorPresenter == null)
      {
        return;
      }
      activeEditorPresenter.InvalidatePresenterArrange();
    }

    void IDocumentEditorPresenterContainer.TrackCurrentEditingStyles()
    {
    }

    void IDocumentEditorPresenterContainer.UpdateCurrentEditingStyle()
    {
      UpdateCurrentStyles();
    }

    void IDocumentEditorPresenterContainer.CallOnNoteReferenceClicked(MouseButtonEventArgs args)
    {
      OnNoteReferenceClicked(args);
    }

    bool IDocumentEditorPresenterContainer.ShouldShowSelectionMarkers
    {
      get { return shouldShowSelectionMarkers; }
    }

    void IDocumentEditorPresenterContainer.ShowSelectionMarkers()
    {
      SetShouldShowSelectionMarkers(true);
    }

    void IDocumentEditorPresenterContainer.HideSelectionMarkers()
    {
      SetShouldShowSelectionMarkers(false);
    }

    /// <summary>
    /// The box's uiManager is the registry that presenters use to look up UI providers.
    /// </summary>
    UIProviderRegistry IDocumentEditorPresenterContainer.GetUIProviderRegistry()
    {
      return uiManager;
    }

    HeaderFooterUIContext IDocumentEditorPresenterContainer.HeaderFooterUIContext
    {
      get { return headerFooterUIContext; }
    }

    #endregion

    #region Editor presenter and document editor

    /// <summary>
    /// Returns without doing anything until contentPresenter exists. Focus is remembered from
    /// either the box or the outgoing presenter, so an editor that had focus gets it back after the
    /// swap.
    /// </summary>
    private void InitActiveEditorPresenter(bool clearTextRelatedObjectPools = false)
    {
      if (contentPresenter == null)
      {
        return;
      }

      bool wasFocused = IsFocused;
      Type presenterType = GetDocumentEditorPresenterTypeForDocument(Document);

      if (activeEditorPresenter != null)
      {
        wasFocused |= ActiveEditorPresenter.IsFocused;
        // The outgoing presenter is told about the change, then detached by clearing its Owner
        // before a replacement is attached.
        activeEditorPresenter.DoOnDocumentChanging();
        activeEditorPresenter.Owner = null;
      }

      // Clearing the run, space-run and text-block pools is optional. The Document setter passes
      // false.
      if (clearTextRelatedObjectPools)
      {
        uiManager.ObjectPool.ClearPool(ObjectPool.PoolId.RunPool);
        uiManager.ObjectPool.ClearPool(ObjectPool.PoolId.SpaceRunPool);
        uiManager.ObjectPool.ClearPool(ObjectPool.PoolId.TextBlockPool);
      }

      // A custom presenter always wins over the layout-based type. Otherwise Activator needs a
      // public parameterless constructor on the chosen type, and the new instance must implement
      // IDocumentEditorPresenter or the cast throws.
      if (customEditorPresenter != null)
      {
        activeEditorPresenter = customEditorPresenter;
      }
      else
      {
        activeEditorPresenter = (IDocumentEditorPresenter)Activator.CreateInstance(presenterType);
      }

      contentPresenter.Content = activeEditorPresenter;
      activeEditorPresenter.Owner = this;

      // The caret is hidden on the new presenter in read-only mode, since it starts without the
      // previous presenter's state.
      if (IsReadOnly)
      {
        activeEditorPresenter.HideCaret();
      }

      // Focus is restored through Dispatcher.BeginInvoke, so it runs after the current call
      // finishes and not while the presenter is still being attached.
      if (wasFocused)
      {
        Dispatcher.BeginInvoke(new Action(FocusActiveEditorPresenter));
      }
    }

    /// <summary>
    /// Flow and FlowNoWrap map to DocumentWebLayoutPresenter. Paged, a null document and any other
    /// value map to DocumentPrintLayoutPresenter. An override must return a type that
    /// InitActiveEditorPresenter can create with a parameterless constructor and cast to
    /// IDocumentEditorPresenter.
    /// </summary>
    protected virtual Type GetDocumentEditorPresenterTypeForDocument(RadDocument document)
    {
      if (document == null)
      {
        return typeof(DocumentPrintLayoutPresenter);
      }

      switch (document.LayoutMode)
      {
        case DocumentLayoutMode.Flow:
          return typeof(DocumentWebLayoutPresenter);
        case DocumentLayoutMode.FlowNoWrap:
          return typeof(DocumentWebLayoutPresenter);
        case DocumentLayoutMode.Paged:
          return typeof(DocumentPrintLayoutPresenter);
        default:
          return typeof(DocumentPrintLayoutPresenter);
      }
    }

    /// <summary>
    /// A new RadDocumentEditor is built for each assigned document, so its settings must be pushed
    /// again, which SynchDocumentEditorProperties does.
    /// </summary>
    private void InitDocumentEditor()
    {
      if (document == null)
      {
        documentEditor = null;
        return;
      }
      documentEditor = new RadDocumentEditor(document);
      SynchDocumentEditorProperties();
    }

    /// <summary>
    /// Only AcceptsReturn is copied. Null is tolerated so the method can run before any document is
    /// assigned.
    /// </summary>
    private void SynchDocumentEditorProperties()
    {
      if (documentEditor != null)
      {
        documentEditor.AcceptsReturn = AcceptsReturn;
      }
    }

    /// <summary>
    /// Default style values are copied into the document only when
    /// DocumentInheritsDefaultStyleSettings is true. Otherwise the document keeps its own defaults.
    /// </summary>
    private void SynchDocumentDefaultValues()
    {
      if (DocumentInheritsDefaultStyleSettings)
      {
        InheritDocumentDefaultSettings();
      }
    }

    /// <summary>
    /// Overwrites the document's style properties with this box's defaultStyleValues. Properties
    /// set in the document itself are replaced wherever defaultStyleValues defines them.
    /// </summary>
    private void InheritDocumentDefaultSettings()
    {
      Document.Style.CopyPropertiesFrom(defaultStyleValues);
    }

    private void SyncNonModalDialogsWith(RadRichTextBox fromEditor)
    {
    }

    #endregion
  }
}
