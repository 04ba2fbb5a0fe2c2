/*
 * Hosts a nested RadRichTextBox that shows and edits one header or footer of a section box, while
 * the subclass says which one. Update ties the presenter to a section box: it subscribes to
 * section and root-document changes, then runs UpdateOnSectionBoxChanged at once or through a
 * DelayedExecution with delay 50. That path reloads the body through GetBody, applies the subclass
 * margins and sets up the edit-mode UI. User edits made in edit mode flow back through
 * UpdateSource. suspendSourceUpdateCounter blocks that write-back while the presenter itself
 * changes the nested editor. The edit-mode UI and maximum height wait until OnApplyTemplate has
 * created the child elements.
 */
using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinControls.UI;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public abstract class HeaderFooterPresenterBase : FrameworkElement
    {
        Telerik.WinForms.Documents.Layout.SectionLayoutBox associatedSectionBox;
        /// <summary>
        /// Kept apart from the box so that a box whose section changed is still seen as a new
        /// association, and so that section events are detached from the section they were attached
        /// to.
        /// </summary>
        Telerik.WinForms.Documents.Model.Section associatedSection;
        Telerik.WinForms.RichTextEditor.RadRichTextBox bodyRichTextBox;

        IUILayerContainer owner;
        bool isInEditHeaderFooterMode;
        /// <summary>
        /// Nesting depth of programmatic changes; document edits are written back only while it is
        /// 0.
        /// </summary>
        int suspendSourceUpdateCounter;
        /// <summary>
        /// The editor whose events were attached, kept so detaching reaches the same instance even
        /// if the owner changes.
        /// </summary>
        IDocumentEditorPresenterContainer attachedToDocumentEditor;
        /// <summary>
        /// Cleared by section, document or header/footer changes; UpdateBody reloads the body only
        /// while it is false.
        /// </summary>
        bool isBodyValid;
        DelayedExecution delayedUpdate;
        Rectangle overalyRectangle;
        /// <summary>
        /// Set by OnApplyTemplate; before that, MouseClickRectangle and WrappingStackPanel are
        /// null.
        /// </summary>
        bool isTemplateApplied;

        public HeaderFooterPresenterBase()
        {
            overalyRectangle = new Rectangle();
            // ZIndex 100 keeps the overlay above the body editor, which is added later in
            // OnApplyTemplate.
            overalyRectangle.ZIndex = 100;
            overalyRectangle.Margin = new System.Windows.Forms.Padding(2);
            this.Children.Add(overalyRectangle);
        }
        
        public HeaderFooterPresenterBase(IUILayerContainer owner) :
            this()
        {
            this.owner = owner;
        }

        public Rectangle OveralyRectangle
        {
            get
            {
                return this.overalyRectangle;
            }
        }

        protected internal Telerik.WinForms.RichTextEditor.RadRichTextBox BodyRichTextBox
        {
            get
            {
                // Created on first access with the presenter's size at that moment. It is
                // transparent so the page behind shows through.
                if (this.bodyRichTextBox == null)
                {
                    this.bodyRichTextBox = new Telerik.WinForms.RichTextEditor.RadRichTextBox();
                    this.bodyRichTextBox.BackColor = System.Drawing.Color.Transparent;
                    this.bodyRichTextBox.AutoSize = false;
                    this.bodyRichTextBox.Size = this.Size;
                    this.bodyRichTextBox.ShouldHandleMouseInput = true;
                    this.bodyRichTextBox.CanFocus = true;
                }

                return this.bodyRichTextBox;
            }

            private set
            {
                this.bodyRichTextBox = value;
            }
        }

        protected StackLayoutElement WrappingStackPanel
        {
            get;
            private set;
        }

        protected Rectangle MouseClickRectangle
        {
            get;
            private set;
        }

        protected Telerik.WinForms.Documents.Layout.SectionLayoutBox AssociatedSectionBox
        {
            get
            {
                return this.associatedSectionBox;
            }
        }

        protected IUILayerContainer Owner
        {
            get
            {
                return this.owner;
            }
        }

        protected internal IDocumentEditorPresenterContainer OwnerDocumentEditor
        {
            get
            {
                if (this.owner == null)
                {
                    return null;
                }

                return this.owner.Owner;
            }
        }

        protected bool IsInEditHeaderFooterMode
        {
            get
            {
                return this.isInEditHeaderFooterMode;
            }
            set
            {
                // The change handler runs only when the flag actually changes.
                if (this.isInEditHeaderFooterMode != value)
                {
                    this.isInEditHeaderFooterMode = value;
                    this.OnIsInHeaderFooterEditModeChanged();
                }
            }
        }

        public abstract DocumentEditorType DocumentEditorType
        {
            get;
        }

        /// <summary>
        /// Height of this presenter's margin area; it sets the click rectangle's height outside
        /// edit mode.
        /// </summary>
        public abstract double GetUIHeight();

        public void Update(Telerik.WinForms.Documents.Layout.SectionLayoutBox associatedSectionBox, bool isInEditHeaderFooterMode, bool shouldFocus)
        {
            this.Update(associatedSectionBox, isInEditHeaderFooterMode, shouldFocus, false);
        }

        public void Update(Telerik.WinForms.Documents.Layout.SectionLayoutBox sectionBox, bool isInEditHeaderFooterMode, bool shouldFocus, bool delayed)
        {
            // Suspended so that document swaps made while attaching are not written back as user
            // edits.
            this.SuspendSourceUpdate();
            this.SetAssociatedSectionBox(sectionBox, delayed);

            this.IsInEditHeaderFooterMode = isInEditHeaderFooterMode;

            if (this.BodyRichTextBox != null)
            {
                // The nested editor takes mouse hits only in edit mode.
                this.BodyRichTextBox.IsHitTestVisible = isInEditHeaderFooterMode;
            }

            if (this.IsInEditHeaderFooterMode)
            {
                if (shouldFocus)
                {
                    // Focus is queued through the dispatcher instead of being taken inside this
                    // update.
                    this.Dispatcher.BeginInvoke(new Action(() => this.BodyRichTextBox.Focus()));
                }
            }
            this.ResumeSourceUpdate();
        }

        public void CleanUp()
        {
            if (this.BodyRichTextBox != null)
            {
                // Clears the nested editor's links to the spell checker, ignored words, protection
                // provider and main document, and stops listening to its edits.
                this.BodyRichTextBox.SpellChecker = null;
                this.BodyRichTextBox.IgnoredWords = null;
                this.BodyRichTextBox.DocumentPresentationChanged -= new EventHandler<PresentationChangedEventArgs>(this.BodyRichTextBox_DocumentPresentationChanged);
                this.BodyRichTextBox.ProtectionAuthenticationProvider = null;
                this.BodyRichTextBox.Document.MainDocument = null;
            }

            this.DetachFromOwnerEditorEvents();
            // Passing null detaches section and document events; with no box,
            // UpdateOnSectionBoxChanged does nothing.
            this.SetAssociatedSectionBox(null, false);
        }

        public void InvalidateBody()
        {
            this.isBodyValid = false;
        }

        protected void SetAssociatedSectionBox(Telerik.WinForms.Documents.Layout.SectionLayoutBox value, bool delayed)
        {
            // Only a box with ChildIndex 0 subscribes to its root document's PresentationChanged,
            // so the handler is removed only from such a box when the box changes.
            if (this.associatedSectionBox != null && this.associatedSectionBox.ChildIndex == 0 &&
                this.associatedSectionBox != value)
            {
                RadDocument associatedSectionDocument = this.associatedSectionBox.GetRootDocument();
                associatedSectionDocument.PresentationChanged -= new EventHandler<PresentationChangedEventArgs>(this.Document_PresentationChanged);
            }

            // Re-associates when the box changes or when the same box now points to another
            // section. Example: moving from box A with ChildIndex 0 to box B with ChildIndex 2
            // removes A's document handler and moves the section handler to B's section. It adds
            // no document handler and marks the body for reload.
            if (this.associatedSectionBox != value || (value != null && this.associatedSection != value.AssociatedSection))
            {
                // Detaching must come before the assignment, because it uses the section that is
                // still stored.
                this.DetachFromSectionEvents();
                this.associatedSectionBox = value;
                if (this.associatedSectionBox != null && this.associatedSectionBox.ChildIndex == 0)
                {
                    RadDocument associatedSectionDocument = this.associatedSectionBox.GetRootDocument();
                    associatedSectionDocument.PresentationChanged += new EventHandler<PresentationChangedEventArgs>(this.Document_PresentationChanged);
                }

                this.associatedSection = this.associatedSectionBox == null ? null : this.associatedSectionBox.AssociatedSection;

                this.AttachToSectionEvents();
                this.InvalidateBody();
            }

            if (delayed)
            {
                // The delayed runner is created once and reused by every later delayed call.
                if (this.delayedUpdate == null)
                {
                    this.delayedUpdate = new DelayedExecution(() => { this.UpdateOnSectionBoxChanged(); }, 50);
                }
                this.delayedUpdate.Execute();
            }
            else
            {
                this.UpdateOnSectionBoxChanged();
            }
        }

        protected void SetDocumentSilently(RadDocument document)
        {
            this.SuspendSourceUpdate();
            try
            {
                if (document != null)
                {
                    // A header or footer body is laid out as flow inside the page; in paged mode its
                    // editor would show pages with headers of their own, without end.
                    document.LayoutMode = DocumentLayoutMode.Flow;
                    this.BodyRichTextBox.Document = document;
                    document.MeasureAndArrangeInDefaultSize();
                    if (Parent != null)
                    {
                        Parent.InvalidateMeasure(true);
                    }
                }
                else if (this.BodyRichTextBox.Document != null)
                {
                    // A missing body replaces a document already shown with an empty flow
                    // document, set right-to-left when the owner editor is. If the editor has no
                    // document, nothing is replaced.
                    this.BodyRichTextBox.Document = new RadDocument() { LayoutMode = DocumentLayoutMode.Flow };
                    var richTextBox = this.OwnerDocumentEditor as RadRichTextBox;
                    if (richTextBox != null && richTextBox.RightToLeft)
                    {
                        this.BodyRichTextBox.ChangeParagraphFlowDirection(FlowDirection.RightToLeft);
                    }
                    this.BodyRichTextBox.Document.MeasureAndArrangeInDefaultSize();
                    if (Parent != null)
                    {
                        Parent.InvalidateMeasure(true);
                    }
                }

                // The caret shows only while editing with keyboard focus inside the nested editor;
                // otherwise it is hidden.
                if (this.IsInEditHeaderFooterMode && this.BodyRichTextBox.IsKeyboardFocusWithin())
                {
                    this.BodyRichTextBox.ActiveEditorPresenter.ShowCaret();
                }
                else
                {
                    this.BodyRichTextBox.ActiveEditorPresenter.HideCaret();
                }
            }
            finally
            {
                // The finally block keeps the suspension counter balanced if loading throws.
                this.ResumeSourceUpdate();
            }
        }

        /// <summary>
        /// NaN means no height has been cached yet.
        /// </summary>
        float maxHeightCache = float.NaN;
        public void SetMaxHeight(float maxHeight)
        {
            // Before the template is applied the stack panel does not exist, so the height is
            // cached for OnApplyTemplate. Height is set either way.
            if (this.isTemplateApplied)
            {
                this.WrappingStackPanel.MaxSize = new System.Drawing.Size(0, (int)maxHeight);
            }
            else
            {
                this.maxHeightCache = maxHeight;
            }

            this.Height = maxHeight;
        }

        internal void UpdateBody()
        {
            // When this presenter made the last change, the nested editor already holds the edited
            // body, so it is not reloaded. Only the protection settings are copied from the root
            // document, and the command layout is refreshed.
            if (this.OwnerDocumentEditor.HeaderFooterUIContext.LastChangeSource == this)
            {
                RadDocument wholeDocument = this.AssociatedSectionBox.GetRootDocument();
                this.BodyRichTextBox.Document.SetProtectionSettingsSilently(new DocumentProtectionSettings(wholeDocument.ProtectionSettings));
                this.BodyRichTextBox.UpdateEditorLayoutCommandCallback();
            }
            else if (!this.isBodyValid)
            {
                RadDocument body = this.GetBody();
                // A null or empty body is passed on without being measured or prepared.
                if (body != null && !body.IsEmpty)
                {
                    body.MeasureAndArrangeInDefaultSize();
                    body.PrepareAsHeaderFooter(this.AssociatedSectionBox);
                }

                this.SetDocumentSilently(body);
                // A null body also counts as loaded, so no reload happens until the next
                // invalidation.
                this.isBodyValid = true;
            }
        }

        internal void InvalidatePresenterMeasure()
        {
            IDocumentEditorPresenterContainer presenter = this.BodyRichTextBox;
            if (presenter != null)
            {
                presenter.InvalidateEditorMeasure();
            }
        }

        internal void InvalidatePresenterArrange()
        {
            IDocumentEditorPresenterContainer presenter = this.BodyRichTextBox;
            if (presenter != null)
            {
                presenter.InvalidateEditorArrange();
            }
        }

        internal void SetOwner(IUILayerContainer owner)
        {
            this.owner = owner;
        }

        protected override void InitializeFields()
        {
            base.InitializeFields();
            // Size comes from SetMaxHeight and the container, not from the content.
            this.AutoSize = false;
        }

        private void OnIsInHeaderFooterEditModeChanged()
        {
            // Before the template is applied, MouseClickRectangle is null, so OnApplyTemplate sets
            // the edit-mode UI later.
            if (!this.isTemplateApplied)
            {
                return;
            }

            if (this.AssociatedSectionBox != null)
            {
                // Focusability follows the owner editor's mode, read directly from the owner
                // layer.
                this.BodyRichTextBox.IsFocusable = this.Owner.Owner.IsInHeaderFooterEditMode;

                // Outside edit mode an empty body is collapsed, so an empty header or footer shows
                // nothing.
                if (!this.IsInEditHeaderFooterMode && this.BodyRichTextBox.Document.IsEmpty)
                {
                    this.BodyRichTextBox.Visibility = ElementVisibility.Collapsed;
                }
                else
                {
                    this.BodyRichTextBox.Visibility = ElementVisibility.Visible;
                }

                if (this.IsInEditHeaderFooterMode)
                {
                    this.MouseClickRectangle.Visibility = ElementVisibility.Collapsed;
                }
                else
                {
                    this.MouseClickRectangle.Visibility = ElementVisibility.Visible;
                    // Outside edit mode the click rectangle is shown with the height from
                    // GetUIHeight, the margin that belongs to the subclass.
                    this.MouseClickRectangle.Height = this.GetUIHeight();
                }

                if (!this.IsInEditHeaderFooterMode)
                {
                    // The read-only display turns off selection, the context menu, the mini
                    // toolbar, and the find/replace and symbol dialogs.
                    this.BodyRichTextBox.IsSelectionEnabled = false;
                    this.BodyRichTextBox.IsContextMenuEnabled = false;
                    this.BodyRichTextBox.IsSelectionMiniToolBarEnabled = false;
                    this.BodyRichTextBox.FindReplaceDialog = null;
                    this.BodyRichTextBox.InsertSymbolWindow = null;
                }
                else
                {
                    RadRichTextBox owner = this.OwnerDocumentEditor as RadRichTextBox;

                    this.BodyRichTextBox.IsSelectionEnabled = true;
                    if (owner != null)
                    {
                        // The context menu setting follows the owner's setting one way. Protection
                        // is synced with permission invalidation suspended. An owner that is not a
                        // RadRichTextBox gets selection only.
                        this.BodyRichTextBox.BindProperty(RadRichTextBox.IsContextMenuEnabledProperty, owner, RadRichTextBox.IsContextMenuEnabledProperty, PropertyBindingOptions.OneWay);
                        this.SynchronizeProtectionProperties(true);
                    }
                }
            }
        }

        private void UpdateOnSectionBoxChanged()
        {
            if (this.associatedSectionBox != null)
            {
                this.UpdateBody();
                this.UpdateBodyMargin();
                this.OnIsInHeaderFooterEditModeChanged();
            }
        }

        private void SuspendSourceUpdate()
        {
            // Calls come in pairs: a ResumeSourceUpdate follows each SuspendSourceUpdate, inside a
            // finally block where the work can throw.
            this.suspendSourceUpdateCounter++;
        }

        private void ResumeSourceUpdate()
        {
            this.suspendSourceUpdateCounter--;
        }

        private void AttachToSectionEvents()
        {
            if (this.associatedSection != null)
            {
                this.associatedSection.HeadersFootersChanged += new EventHandler(this.AssociatedSection_HeadersFootersChanged);
            }
        }

        private void DetachFromSectionEvents()
        {
            if (this.associatedSection != null)
            {
                this.associatedSection.HeadersFootersChanged -= new EventHandler(this.AssociatedSection_HeadersFootersChanged);
            }
        }

        private void AttachToOwnerEditorEvents()
        {
            if (this.Owner != null)
            {
                // Stored so DetachFromOwnerEditorEvents unsubscribes from this same editor.
                this.attachedToDocumentEditor = this.OwnerDocumentEditor;
                this.attachedToDocumentEditor.HeaderFooterUIContext.HeaderFooterEditorPropertiesSynchronizationNeeded += new EventHandler(this.HeaderFooterUIContext_HeaderFooterEditorPropertiesSynchronizationNeeded);
                this.attachedToDocumentEditor.ProtectionStateChanged += new EventHandler(this.OwnerEditor_ProtectionStateChanged);
            }
        }

        private void DetachFromOwnerEditorEvents()
        {
            if (this.attachedToDocumentEditor != null)
            {
                this.attachedToDocumentEditor.HeaderFooterUIContext.HeaderFooterEditorPropertiesSynchronizationNeeded -= new EventHandler(this.HeaderFooterUIContext_HeaderFooterEditorPropertiesSynchronizationNeeded);
                this.attachedToDocumentEditor.ProtectionStateChanged -= new EventHandler(this.OwnerEditor_ProtectionStateChanged);
            }
        }

        private void SynchronizeProtectionProperties(bool suspendInvalidatePermissions)
        {
            RadRichTextBox owner = this.OwnerDocumentEditor as RadRichTextBox;
            if (owner != null)
            {
                this.BodyRichTextBox.CurrentUser = owner.CurrentUser;
                // Permission invalidation can be suspended around the provider change. Entering
                // edit mode does so; a protection state change does not.
                if (suspendInvalidatePermissions)
                {
                    BodyRichTextBox.Document.SuspendInvalidatePermissions();
                }
                this.BodyRichTextBox.ProtectionAuthenticationProvider = owner.ProtectionAuthenticationProvider;
                if (suspendInvalidatePermissions)
                {
                    BodyRichTextBox.Document.ResumeInvalidatePermissions();
                }
            }
        }

        private void BodyRichTextBox_DocumentPresentationChanged(object sender, PresentationChangedEventArgs e)
        {
            // Only user-initiated changes made in edit mode with no suspension are written back.
            // LastChangeSource is set first, so UpdateBody on this presenter keeps the edited
            // document instead of reloading it.
            if (this.suspendSourceUpdateCounter == 0 && this.IsInEditHeaderFooterMode && e.IsUserInitiated)
            {
                this.OwnerDocumentEditor.HeaderFooterUIContext.LastChangeSource = this;
                this.UpdateSource();
            }
        }

        private void Document_PresentationChanged(object sender, EventArgs e)
        {
            // Document and section changes only mark the body stale; the next UpdateBody reloads
            // it.
            this.InvalidateBody();
        }

        private void AssociatedSection_HeadersFootersChanged(object sender, EventArgs e)
        {
            this.InvalidateBody();
        }

        private void OwnerEditor_ProtectionStateChanged(object sender, EventArgs e)
        {
            // Suspended so presentation changes caused by the protection sync are not written
            // back.
            this.SuspendSourceUpdate();
            try
            {
                this.SynchronizeProtectionProperties(false);
            }
            finally
            {
                this.ResumeSourceUpdate();
            }
        }

        void HeaderFooterUIContext_HeaderFooterEditorPropertiesSynchronizationNeeded(object sender, EventArgs e)
        {
            // The cast requires the owner editor to be a RadRichTextBox.
            RadRichTextBox control = (RadRichTextBox)this.Owner.Owner;
            this.BodyRichTextBox.CopyEditorPropertyValuesFrom(control, false);
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Child elements exist only from this point on. The cached maximum height and the
            // edit-mode UI that earlier calls skipped are applied below.
            this.MouseClickRectangle = new Rectangle();
            this.WrappingStackPanel = new StackLayoutElement();
            this.Children.Add(this.BodyRichTextBox);

            if (!float.IsNaN(this.maxHeightCache))
            {
                this.WrappingStackPanel.MaxSize = new System.Drawing.Size(0, (int)this.maxHeightCache);
            }

            this.isTemplateApplied = true;

            this.BodyRichTextBox.Document.MeasureAndArrangeInDefaultSize();

            this.BodyRichTextBox.DisableClipping = true;

            if (this.owner != null)
            {
                // The as cast gives null when the owner layer is not a UIElement.
                this.BodyRichTextBox.OwnerUIElement = this.owner as UIElement;
            }

            // With an owner, the nested editor copies the owner's settings and follows its events;
            // without one, spell checking is turned off.
            if (this.Owner != null)
            {
                RadRichTextBox editor = (RadRichTextBox)this.OwnerDocumentEditor; 
                this.BodyRichTextBox.CopyEditorPropertyValuesFrom(editor, false);
                this.AttachToOwnerEditorEvents();
            }
            else
            {
                this.BodyRichTextBox.IsSpellCheckingEnabled = false;
            }

            // Loads the body now if a section box was set before the template existed.
            if (this.associatedSectionBox != null)
            {
                this.UpdateBody();
                this.UpdateBodyMargin();
            }

            this.BodyRichTextBox.GotFocus += new EventHandler(this.BodyRichTextBox_GotFocus);
            // Edit write-back is hooked up only after the initial load.
            this.BodyRichTextBox.DocumentPresentationChanged += new EventHandler<PresentationChangedEventArgs>(BodyRichTextBox_DocumentPresentationChanged);

            this.OnIsInHeaderFooterEditModeChanged();
        }

        void BodyRichTextBox_GotFocus(object sender, EventArgs e)
        {
            // Reports focus only when owner, editor and section box are all present. The subclass
            // marks header or footer focus, the editing context gets the section and header/footer
            // type, and the nested editor becomes the active editor of this presenter's type.
            if (this.Owner != null && this.OwnerDocumentEditor != null && this.AssociatedSectionBox != null)
            {
                this.UpdateOwnerUIContext();
                this.UpdateOwnerEditingContext(new HeaderFooterEditingContext(this.AssociatedSectionBox.AssociatedSection, this.AssociatedSectionBox.GetHeaderFooterType()));
                this.OwnerDocumentEditor.SetActiveDocumentEditor(this.BodyRichTextBox, this.DocumentEditorType);
            }
        }

        protected override void OnBoundsChanged(RadPropertyChangedEventArgs e)
        {
            base.OnBoundsChanged(e);

            if (this.BodyRichTextBox != null)
            {
                // Keeps the nested editor the same size as the presenter.
                this.BodyRichTextBox.Size = this.Size;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Returns the body to show, or null for none; UpdateBody measures and prepares a non-empty
        /// body.
        /// </summary>
        protected abstract RadDocument GetBody();

        /// <summary>
        /// Called for user edits made in edit mode; writes the nested editor's document back to the
        /// model.
        /// </summary>
        protected abstract void UpdateSource();

        protected abstract void UpdateBodyMargin();

        protected abstract void UpdateOwnerUIContext();

        protected abstract void UpdateOwnerEditingContext(HeaderFooterEditingContext context);
    }
}
