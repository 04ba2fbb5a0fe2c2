/*
 * Wraps a RadRichTextBox element in a WinForms control so a form can host a rich text editor. The
 * control creates that element as a child item in CreateChildItems, then forwards nearly every
 * event, property and editing, formatting, dialog and printing call straight to it. It adds only
 * WinForms glue of its own. That glue covers keyboard routing that keeps arrows, Tab and Enter
 * inside the editor, IME setup once a handle exists, and a lazily exported plain-text Text
 * property cleared on each content change. It also converts between System.Drawing types and the
 * element's types, and caches LayoutMode until EndInit.
 */
namespace Telerik.WinControls.UI
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Drawing;
    using System.Drawing.Design;
    using System.Drawing.Printing;
    using System.IO;
    using System.Threading;
    using System.Windows.Forms;
    using Telerik.Licensing;
    using Telerik.WinControls.Design;
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinForms.Documents;
    using Telerik.WinForms.Documents.FormatProviders.Html;
    using Telerik.WinForms.Documents.FormatProviders.Txt;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.BibliographicReferences;
    using Telerik.WinForms.Documents.Model.Code;
    using Telerik.WinForms.Documents.Model.Fields;
    using Telerik.WinForms.Documents.Model.Notes;
    using Telerik.WinForms.Documents.Model.Revisions;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.Proofing;
    using Telerik.WinForms.Documents.RichTextBoxCommands;
    using Telerik.WinForms.Documents.UI;
    using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
    using Telerik.WinForms.RichTextEditor;
    using SizeF = System.Drawing.SizeF;
    using UI = Telerik.WinControls.RichTextEditor.UI;
    using Color = System.Drawing.Color;
    using Size = System.Drawing.Size;
    using Padding = System.Windows.Forms.Padding;

    /// <summary>
    /// RichTextEditor is fully featured custom control aimed at displaying rich text views.
    /// For more details check the online documentation: <see cref="http://docs.telerik.com/devtools/winforms/controls/richtexteditor/overview"/>
    /// </summary>
    [LicenseProvider(typeof(TelerikLicenseProvider))]
    [Designer("Telerik.WinControls.UI.Design.RadRichTextEditorDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40, Culture=neutral, PublicKeyToken=5bb2a467cbec794e")]
    [TelerikToolboxCategory("Editors")]
    [ToolboxItem(true)]
    [Docking(DockingBehavior.Ask)]
    public class RadRichTextEditor : RadControl, IPrintable
    {
        /// <summary>
        /// Defines the default namespace for syntax and spell checking dictionaries.
        /// </summary>
        public static readonly string DEFAULT_NAMESPACE = "Telerik.WinControls.UI";

        /// <summary>
        /// The inner element that does the editing work. It is assigned only in CreateChildItems.
        /// Every forwarding event, property and method in this class dereferences it, either
        /// directly or through RichTextBoxElement, so all of them need that call to have happened
        /// first.
        /// </summary>
        private RadRichTextBox richTextBox;
        /// <summary>
        /// Backing field for the Dispatcher property. It stays null until the first get creates one
        /// instance bound to this control, and that instance is then reused.
        /// </summary>
        private UI.Dispatcher dispatcher;
        /// <summary>
        /// Backing delegate for the Loaded event. It is written only through the compare-and-swap
        /// loops in the event accessors and invoked from OnLoad.
        /// </summary>
        private EventHandler loaded;
        /// <summary>
        /// Holds property values assigned while IsInitializing is true, keyed by property name. In
        /// this class only the "LayoutMode" key is written or read, and EndInit pushes that value
        /// to the inner element.
        /// </summary>
        private Dictionary<string, object> cachedProperties = new Dictionary<string, object>();

        /// <summary>
        /// Built in OnHandleCreated for the inner element; each handle creation replaces this
        /// reference with a new instance.
        /// </summary>
        private ImeSupport imeSupport;

        /// <summary>
        /// Occurs when the RadRichTextEditor has completed loading.  
        /// </summary>
        public event EventHandler Loaded
        {
            // Adds the handler without a lock. The loop builds a combined delegate from a snapshot
            // and stores it only if the field still holds that same snapshot; otherwise it
            // retries.
            add
            {
                EventHandler handler2;
                // Snapshot of the current invocation list. Each retry continues from the value
                // CompareExchange reported instead of rereading the field.
                EventHandler loaded = this.loaded;
                do
                {
                    handler2 = loaded;
                    // Delegate.Combine does not change handler2. It returns a new delegate with
                    // value appended, or value alone when handler2 is null, so the old list stays
                    // intact for any thread still invoking it.
                    EventHandler handler3 = (EventHandler)Delegate.Combine(handler2, value);
                    // CompareExchange writes handler3 only if the field still equals handler2, and
                    // it returns the value it found either way. Example: this thread snapshots
                    // list A while another thread stores list B. The call returns B, which differs
                    // from A, so the loop repeats with handler2 = B and combines into B, losing
                    // neither subscription.
                    loaded = Interlocked.CompareExchange<EventHandler>(ref this.loaded, handler3, handler2);
                }
                while (loaded != handler2);
            }
            // Removes the handler with the same lock-free retry pattern as add, so concurrent add
            // and remove calls cannot overwrite each other's result.
            remove
            {
                EventHandler handler2;
                EventHandler loaded = this.loaded;
                do
                {
                    handler2 = loaded;
                    // Delegate.Remove drops the last matching occurrence from the list. If value
                    // was never subscribed, it returns handler2 unchanged and the loop ends after
                    // one swap. Removing the only handler yields null, which OnLoad treats as
                    // having no subscribers.
                    EventHandler handler3 = (EventHandler)Delegate.Remove(handler2, value);
                    loaded = Interlocked.CompareExchange<EventHandler>(ref this.loaded, handler3, handler2);
                }
                while (loaded != handler2);
            }
        }

        /// <summary>
        /// Fires the Loaded event
        /// </summary>
        protected override void OnLoad(Size desiredSize)
        {
            // The base load handling for desiredSize runs first, so Loaded subscribers are
            // notified only after it has finished.
            base.OnLoad(desiredSize);
            // Loaded is raised only when at least one handler is attached. With no subscribers the
            // field is null, and invoking it would throw.
            if (loaded != null)
            {
                this.loaded(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs after the Document changes its selection.
        /// </summary>
        public event EventHandler SelectionChanged
        {
            // Like every event declared after it, SelectionChanged keeps no storage in this
            // control. Handlers are attached to and removed from the inner element directly, so
            // they are raised with whatever sender and arguments that element supplies.
            add
            {
                richTextBox.SelectionChanged += value;
            }
            // Removal has to reach the same element the handler was added to. It does as long as
            // richTextBox is not reassigned between the add and the remove.
            remove
            {
                richTextBox.SelectionChanged -= value;
            }
        }

        /// <summary>
        /// Occurs when the Document instance that is being edited is going to be changed.
        /// </summary>
        public event EventHandler DocumentChanging
        {
            // Handlers sit on the inner element rather than on a RadDocument. The subscription is
            // therefore not tied to a particular document and is not lost when the Document
            // property is given a new one.
            add
            {
                richTextBox.DocumentChanging += value;
            }
            remove
            {
                richTextBox.DocumentChanging -= value;
            }
        }

        /// <summary>
        /// Occurs when the current user info is changed.
        /// </summary>
        public event EventHandler UserInfoChanged
        {
            // The CurrentUser property further down reads and writes the same inner element this
            // event is attached to.
            add
            {
                richTextBox.UserInfoChanged += value;
            }
            remove
            {
                richTextBox.UserInfoChanged -= value;
            }
        }

        /// <summary>
        /// Occurs after the Document's PermissionInfos has changed. This event will occur when a permission range has been inserted or deleted from the document.
        /// </summary>
        public event EventHandler ProtectionStateChanged
        {
            // Protection changes and the Users collection exposed below both belong to the inner
            // element; nothing in this control tracks permission ranges separately.
            add
            {
                richTextBox.ProtectionStateChanged += value;
            }
            remove
            {
                richTextBox.ProtectionStateChanged -= value;
            }
        }

        /// <summary>
        /// Occurs after the Document property has changed.
        /// </summary>
        public event EventHandler DocumentChanged
        {
            // The Document setter and the Text setter both end up assigning the element's
            // Document. If the element raises this event for those assignments, these handlers see
            // both kinds of replacement.
            add
            {
                richTextBox.DocumentChanged += value;
            }
            remove
            {
                richTextBox.DocumentChanged -= value;
            }
        }

        /// <summary>
        /// Occurs after the <see cref="DocumentLayoutMode"/> of the document has changed.
        /// </summary>
        public event EventHandler DocumentLayoutModeChanged
        {
            // While the control is initializing, LayoutMode assignments are only cached. The inner
            // element does not see them until EndInit applies the cached value.
            add
            {
                richTextBox.DocumentLayoutModeChanged += value;
            }
            remove
            {
                richTextBox.DocumentLayoutModeChanged -= value;
            }
        }

        /// <summary>
        /// Occurs after performing a document modification. When this event fires the settings are applied and the layout update of the document content is postponed until it is necessary (e.g. scrolling) or requested explicitly.
        /// </summary>
        public event EventHandler DocumentContentChanged
        {
            // The constructor subscribes to this event itself, to clear the cached plain text and
            // raise TextChanged. Handlers added by users run alongside that internal handler on
            // the same element event.
            add
            {
                richTextBox.DocumentContentChanged += value;
            }
            remove
            {
                richTextBox.DocumentContentChanged -= value;
            }
        }

        /// <summary>
        /// Occurs after performing a document modification if the modification is visible on the document view (e.g. view mode toggling, showing or hiding comments etc.).
        /// </summary>
        public event EventHandler<PresentationChangedEventArgs> DocumentPresentationChanged
        {
            // The PresentationChangedEventArgs come from the element unchanged; this control
            // neither filters nor wraps them.
            add
            {
                richTextBox.DocumentPresentationChanged += value;
            }
            remove
            {
                richTextBox.DocumentPresentationChanged -= value;
            }
        }

        /// <summary>
        /// Occurs when document is arranged.
        /// </summary>
        public event EventHandler DocumentArranged
        {
            // Arrangement happens inside the element; UpdateEditorLayout further down is the way
            // to ask the element for a layout update from this control.
            add
            {
                richTextBox.DocumentArranged += value;
            }
            remove
            {
                richTextBox.DocumentArranged -= value;
            }
        }

        /// <summary>
        /// Occurs when the current span's style properties are changed.
        /// </summary>
        public event EventHandler CurrentSpanStyleChanged
        {
            add
            {
                richTextBox.CurrentSpanStyleChanged += value;
            }
            remove
            {
                richTextBox.CurrentSpanStyleChanged -= value;
            }
        }

        /// <summary>
        /// Occurs when the current paragraph's style properties are changed.
        /// </summary>
        public event EventHandler CurrentParagraphStyleChanged
        {
            add
            {
                richTextBox.CurrentParagraphStyleChanged += value;
            }
            remove
            {
                richTextBox.CurrentParagraphStyleChanged -= value;
            }
        }

        /// <summary>
        /// Occurs when the current editing style of the editor is changed.
        /// </summary>
        public event EventHandler CurrentEditingStyleChanged
        {
            add
            {
                richTextBox.CurrentEditingStyleChanged += value;
            }
            remove
            {
                richTextBox.CurrentEditingStyleChanged -= value;
            }
        }

        /// <summary>
        /// Occurs when the selected layout box of the current document is changed.
        /// </summary>
        public event EventHandler<SelectedLayoutBoxChangedEventArgs> SelectedLayoutBoxChanged
        {
            add
            {
                richTextBox.SelectedLayoutBoxChanged += value;
            }
            remove
            {
                richTextBox.SelectedLayoutBoxChanged -= value;
            }
        }

        /// <summary>
        /// Occurs after the ScaleFactor property has been changed.
        /// </summary>
        public event EventHandler ScaleFactorChanged
        {
            // ScaleFactor assignments made through this control reach the element only after
            // conversion from SizeF to the element's size type.
            add
            {
                richTextBox.ScaleFactorChanged += value;
            }
            remove
            {
                richTextBox.ScaleFactorChanged -= value;
            }
        }

        /// <summary>
        /// Occurs after the current visible page is changed.
        /// </summary>
        public event EventHandler CurrentVisiblePageChanged
        {
            add
            {
                richTextBox.CurrentVisiblePageChanged += value;
            }
            remove
            {
                richTextBox.CurrentVisiblePageChanged -= value;
            }
        }

        /// <summary>
        /// Occurs when the executed command throws an exception.
        /// </summary>
        public event EventHandler<CommandErrorEventArgs> CommandError
        {
            // Command failures surface here from the element. The forwarding methods in this class
            // contain no exception handling of their own.
            add
            {
                richTextBox.CommandError += value;
            }
            remove
            {
                richTextBox.CommandError -= value;
            }
        }

        /// <summary>
        /// Occurs when a comment is going to be shown (for example SetSelectedComment() is called, a comment editing area is going to be shown etc...)
        /// </summary>
        public event EventHandler<CommentShowingEventArgs> CommentShowing
        {
            add
            {
                richTextBox.CommentShowing += value;
            }
            remove
            {
                richTextBox.CommentShowing -= value;
            }
        }

        /// <summary>
        /// Occurs before command execution.
        /// </summary>
        public event EventHandler<CommandExecutingEventArgs> CommandExecuting
        {
            // Every editing method in this class forwards to the inner element. Whether a call
            // such as ToggleBold raises these command events is therefore decided entirely by that
            // element.
            add
            {
                richTextBox.CommandExecuting += value;
            }
            remove
            {
                richTextBox.CommandExecuting -= value;
            }
        }

        /// <summary>
        /// Occurs after the command has finished its execution.
        /// </summary>
        public event EventHandler<CommandExecutedEventArgs> CommandExecuted
        {
            add
            {
                richTextBox.CommandExecuted += value;
            }
            remove
            {
                richTextBox.CommandExecuted -= value;
            }
        }

        /// <summary>
        /// Occurs when the user clicks on an <see cref="HyperlinkField"/> and is navigating to that hyperlink.
        /// </summary>
        public event EventHandler<HyperlinkClickedEventArgs> HyperlinkClicked
        {
            add
            {
                richTextBox.HyperlinkClicked += value;
            }
            remove
            {
                richTextBox.HyperlinkClicked -= value;
            }
        }

        /// <summary>
        /// Occurs when <see cref="MergeField.LocaleId"/> setting of <see cref="MergeField"/> instance is set and before the instance is converted according to the specified locale.
        /// </summary>
        public event EventHandler<MergeFieldToStringConvertingEventArgs> MergeFieldToStringConverting
        {
            add
            {
                richTextBox.MergeFieldToStringConverting += value;
            }
            remove
            {
                richTextBox.MergeFieldToStringConverting -= value;
            }
        }

        /// <summary>
        /// Occurs when the IsReadOnly property value of <see cref="Paragraph"/> is changed as result of executing RangePermissionManageCommand.
        /// </summary>
        public event EventHandler IsReadOnlyChanged
        {
            add
            {
                richTextBox.IsReadOnlyChanged += value;
            }

            remove
            {
                richTextBox.IsReadOnlyChanged -= value;
            }
        }

        /// <summary>
        /// Occurs when a stream for Uri used in <see cref="Hyperlink"/> needs to be resolved. For example when executing ClickHyperlinkCommand.
        /// </summary>
        public event EventHandler<StreamFromUriResolvingEventArgs> StreamFromUriResolving
        {
            // The element supplies the StreamFromUriResolvingEventArgs; this control adds no URI
            // resolution of its own.
            add
            {
                richTextBox.StreamFromUriResolving += value;
            }
            remove
            {
                richTextBox.StreamFromUriResolving -= value;
            }
        }

        /// <summary>
        /// Occurs when active document editor has changed.
        /// </summary>
        public event EventHandler<ActiveDocumentEditorChangedEventArgs> ActiveDocumentEditorChanged
        {
            // Pairs with the DocumentEditor property, which reads the element's
            // ActiveDocumentEditor on every get instead of caching it.
            add
            {
                richTextBox.ActiveDocumentEditorChanged += value;
            }
            remove
            {
                richTextBox.ActiveDocumentEditorChanged -= value;
            }
        }

        /// <summary>
        /// Occurs before untrackable command execution.
        /// </summary>
        public event EventHandler<UntrackableCommandExecutingEventArgs> UntrackableCommandExecuting
        {
            add
            {
                richTextBox.UntrackableCommandExecuting += value;
            }

            remove
            {
                richTextBox.UntrackableCommandExecuting -= value;
            }
        }

        /// <summary>
        /// Occurs when the <see cref="RadRichTextEditor"/> RibbonView is initialized.
        /// </summary>
        public event EventHandler<ProviderUILayerInitilizedEventArgs> ProviderUILayerInitialized
        {
            add
            {
                richTextBox.ProviderUILayerInitialized += value;
            }

            remove
            {
                richTextBox.ProviderUILayerInitialized -= value;
            }
        }

        /// <summary>
        /// Indicates whether Input Method Editor (IME) is enabled for given control.
        /// </summary>
        protected override bool CanEnableIme
        {
            // Returning true unconditionally opts this control into Input Method Editor support.
            // Together with the ImeSupport instance built in OnHandleCreated and the WM_IME_CHAR
            // filter in WndProc, this forms the control's IME handling.
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Gets or sets the foreground color of the control.
        /// </summary>
        [DefaultValue(typeof(Color), "Black")]
        public override Color ForeColor
        {
            // Overridden only to carry a DefaultValue of Black. The constructor sets Black, so the
            // designer starts with the property at its default and does not serialize it until it
            // is changed.
            get
            {
                return base.ForeColor;
            }

            set
            {
                base.ForeColor = value;
            }
        }

        /// <summary>
        /// Gets or sets the value indicating whether the control automatically resizes on content change.
        /// This property is obsolete and it will be hidden in next releases.
        /// </summary>
        [Browsable(true)]
        [Category(RadDesignCategory.LayoutCategory)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Description("RadRichTextEditor does not support AutoSize this property always returns False.")]
        public override bool AutoSize
        {
            // AutoSize is pinned. The getter always reports false and the setter discards the
            // value, so no assignment can turn auto-sizing on for this control.
            get
            {
                return false;
            }

            set
            {
            }
        }

        /// <summary>
        /// Gets the active document editor of the editor.
        /// </summary>
        public IDocumentEditor DocumentEditor
        {
            get
            {
                // Reads ActiveDocumentEditor from the inner element on every call instead of
                // storing it. The result therefore follows whichever editor the element currently
                // reports as active.
                return this.RichTextBoxElement.ActiveDocumentEditor;
            }
        }

        /// <summary>
        /// Gets the current editing style of the editor.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public StyleDefinition CurrentEditingStyle
        {
            get
            {
                return this.richTextBox.CurrentEditingStyle;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the spell checking is enabled.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(false)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public bool IsSpellCheckingEnabled
        {
            get
            {
                // The spell-checking flag, the ignored-word dictionary and the checker all live on
                // the inner element. This control keeps no copy, so values read here are the
                // element's current ones.
                return this.richTextBox.IsSpellCheckingEnabled;
            }

            set
            {
                this.richTextBox.IsSpellCheckingEnabled = value;
            }
        }

        /// <summary>
        /// Gets or sets the underlying ignored word dictionary.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IIgnoredWordDictionary IgnoredWords
        {
            get
            {
                return this.richTextBox.IgnoredWords;
            }

            set
            {
                this.richTextBox.IgnoredWords = value;
            }
        }

        /// <summary>
        /// Gets or sets the underlying spell checker.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public ISpellChecker SpellChecker
        {
            get
            {
                return this.richTextBox.SpellChecker;
            }

            set
            {
                this.richTextBox.SpellChecker = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the editor is currently in header footer edit mode.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsInHeaderFooterEditMode
        {
            get
            {
                return this.richTextBox.IsInHeaderFooterEditMode;
            }

            set
            {
                this.richTextBox.IsInHeaderFooterEditMode = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the editor is in read only mode.
        /// </summary>
        [DefaultValue(false)]
        [Browsable(true)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public new bool IsReadOnly
        {
            // Declared with new, so it hides the base member rather than overriding it. Code that
            // holds this control through a base-class reference reaches the base IsReadOnly, not
            // this forwarding one.
            get { return this.richTextBox.IsReadOnly; }
            set { this.richTextBox.IsReadOnly = value; }
        }

        /// <summary>
        /// Gets or sets currently selected comment.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Comment SelectedComment
        {
            get
            {
                return this.richTextBox.SelectedComment;
            }

            set
            {
                this.richTextBox.SelectedComment = value;
            }
        }

        /// <summary>
        /// Gets or sets the currently selected note of the editor.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Note SelectedNote
        {
            get
            {
                return this.richTextBox.SelectedNote;
            }

            set
            {
                this.richTextBox.SelectedNote = value;
            }
        }

        /// <summary>
        /// Gets or sets the field shading mode of the editor.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(FieldShadingType.Never)]
        [Category(RadDesignCategory.AppearanceCategory)]
        public FieldShadingType FieldShadingMode
        {
            get
            {
                return richTextBox.FieldShadingMode;
            }

            set
            {
                this.richTextBox.FieldShadingMode = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the Enter key inserts a new line. If it's false Enter key executes the OK button (if default OK button is present).     
        /// </summary>
        [Browsable(true)]
        [DefaultValue(true)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public bool AcceptsReturn
        {
            get
            {
                // ProcessDialogKey reads this property to decide whether a plain Enter is kept as
                // input for the editor instead of being handled as a dialog key.
                return this.richTextBox.AcceptsReturn;
            }

            set
            {
                this.richTextBox.AcceptsReturn = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the Tab key inserts a tab character or moves the focus to the next control in tab order.     
        /// </summary>
        [Browsable(true)]
        [DefaultValue(true)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public bool AcceptsTab
        {
            get
            {
                // IsInputKey reads AcceptsTab from the element directly, so Tab and Shift+Tab
                // reach the editor only while this is true. Otherwise they stay dialog keys that
                // move focus.
                return this.richTextBox.AcceptsTab;
            }

            set
            {
                this.richTextBox.AcceptsTab = value;
            }
        }

        /// <summary>
        /// Gets or sets the input handler responsible for handling the user key input.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public RichTextEditorInputBehavior InputHandler
        {
            get
            {
                // OnKeyDown, OnKeyPress and OnKeyUp pass keys to whatever handler this returns, so
                // replacing it changes keyboard processing for the whole control. Those overrides
                // call into it without a null check.
                return this.richTextBox.InputHandler;
            }
            set
            {
                this.richTextBox.InputHandler = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether Ctrl+MouseWheel will zoom the view or scroll along the vertical axis.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(true)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public bool AllowScaling
        {
            get
            {
                return this.richTextBox.AllowScaling;
            }

            set
            {
                this.richTextBox.AllowScaling = value;
            }
        }

        /// <summary>
        /// Gets or sets the value by which all page layout boxes in the document will be scaled. The default value is 1.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(typeof(SizeF), "1,1")]
        [Category(RadDesignCategory.BehaviorCategory)]
        public SizeF ScaleFactor
        {
            get
            {
                // The element stores its scale in its own size type. The explicit conversion maps
                // it to SizeF here and the setter converts back, so the designer's 1,1 default
                // goes through both conversions.
                return (SizeF)this.richTextBox.ScaleFactor;
            }

            set
            {
                this.richTextBox.ScaleFactor = (UI.Size)value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether automatic insertion of hyperlink is enabled.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(true)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public bool AutoInsertHyperlinks
        {
            get
            {
                return this.richTextBox.AutoInsertHyperlinks;
            }

            set
            {
                this.richTextBox.AutoInsertHyperlinks = value;
            }
        }

        /// <summary>
        /// Gets the currently visible page index.
        /// </summary>
        [Browsable(false)]
        public int CurrentVisiblePage
        {
            get
            {
                return this.richTextBox.CurrentVisiblePage;
            }
        }

        /// <summary>
        /// Gets or sets the commands collection of the editor.
        /// </summary>
        [Browsable(false)]
        public RichTextBoxCommands Commands
        {
            get
            {
                return this.richTextBox.Commands;
            }

            set
            {
                this.richTextBox.Commands = value;
            }
        }

        /// <summary>
        /// Gets or sets the comment's content margin.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(typeof(Padding), "9, 9, 0, 0")]
        [Category(RadDesignCategory.AppearanceCategory)]
        public Padding CommentTemplateContentMargin
        {
            get
            {
                // The element keeps this margin as a Thickness. The explicit conversions translate
                // it to and from WinForms Padding, so the designer can show it as "9, 9, 0, 0".
                return (Padding)this.richTextBox.CommentTemplateContentMargin;
            }

            set
            {
                this.richTextBox.CommentTemplateContentMargin = (Thickness)value;
            }
        }

        /// <summary>
        /// Gets or sets the minimum width of the comment pane (if visible).
        /// </summary>
        [Browsable(true)]
        [DefaultValue(290d)]
        [Category(RadDesignCategory.AppearanceCategory)]
        public double CommentPaneMinWidth
        {
            get
            {
                return this.richTextBox.CommentPaneMinWidth;
            }

            set
            {
                this.richTextBox.CommentPaneMinWidth = value;
            }
        }

        /// <summary>
        /// The selection color of the editor.
        /// </summary>
        [TypeConverter(typeof(RadColorEditorConverter))]
        [Editor(typeof(RadColorEditor), typeof(UITypeEditor))]
        [Browsable(true)]
        [Category(RadDesignCategory.AppearanceCategory)]
        [DefaultValue(typeof(Color), "128, 0, 115, 255")]
        public Color SelectionFill
        {
            get
            {
                // Only a SolidBrush has a single color to report. If the element's SelectionFill
                // is null or any other brush type, the as-cast gives null and Color.Empty is
                // returned instead of throwing.
                SolidBrush brush = this.richTextBox.SelectionFill as SolidBrush;
                if (brush == null)
                {
                    return Color.Empty;
                }

                return brush.Color;
            }
            set
            {
                // The setter writes SelectionFillColor rather than SelectionFill, so the element
                // builds the brush. The getter then reads back whatever brush the element built
                // from that color.
                this.richTextBox.SelectionFillColor = value;
            }
        }

        /// <summary>
        /// The selection stroke color of the editor.
        /// </summary>
        [TypeConverter(typeof(RadColorEditorConverter))]
        [Editor(typeof(RadColorEditor), typeof(UITypeEditor))]
        [DefaultValue(typeof(Color), "255, 0, 115, 255")]
        [Category(RadDesignCategory.AppearanceCategory)]
        [Browsable(true)]
        public Color SelectionStroke
        {
            get
            {
                // Same rule as SelectionFill: a null or non-solid SelectionStroke brush is
                // reported as Color.Empty.
                SolidBrush brush = this.richTextBox.SelectionStroke as SolidBrush;
                if (brush == null)
                {
                    return Color.Empty;
                }

                return brush.Color;
            }
            set
            {
                this.richTextBox.SelectionStrokeColor = value;
            }
        }

        /// <summary>
        /// Gets or sets the caret color.
        /// </summary>
        [DefaultValue(typeof(Color), "Black")]
        [Browsable(true)]
        [Category(RadDesignCategory.AppearanceCategory)]
        public Color CaretColor
        {
            get
            {
                // When the element's caret is black, the named System.Drawing Color.Black is
                // returned. System.Drawing.Color equality also compares known-color names, so a
                // color that is black only by its ARGB value would not equal the DefaultValue of
                // Black, and the designer would treat the default as changed.
                if (this.richTextBox.CaretColor == Colors.Black)
                {
                    return Color.Black;
                }
                // Any other caret color goes through the explicit conversion from the element's
                // color type.
                return (Color)this.richTextBox.CaretColor;
            }
            set
            {
                // The conversion runs the other way here, storing a System.Drawing color as the
                // element's color type.
                this.richTextBox.CaretColor = (UI.Color)value;
            }
        }

        /// <summary>
        /// Gets or sets the caret width.
        /// </summary>
        [DefaultValue(2f)]
        [Category(RadDesignCategory.AppearanceCategory)]
        [Browsable(false)]
        public float CaretWidth
        {
            get
            {
                // Browsable(false) hides this from the property grid, but it can still be set from
                // code; the value is passed to the element unchanged.
                return this.richTextBox.CaretWidth;
            }
            set
            {
                this.richTextBox.CaretWidth = value;
            }
        }

        /// <summary>
        /// Gets or sets the border color of the editor.
        /// </summary>
        [DefaultValue(typeof(Color), "LightBlue")]
        [Browsable(true)]
        [Category(RadDesignCategory.AppearanceCategory)]
        public Color BorderColor
        {
            get
            {
                // The getter reads the element's BorderBrush while the setter writes BorderColor,
                // so what comes back is the color of the brush the element keeps.
                SolidBrush brush = this.richTextBox.BorderBrush as SolidBrush;
                // Both this branch and the null branch below return the named Color.LightBlue,
                // which keeps the value equal to the DefaultValue so the designer treats it as
                // unchanged. A non-solid brush also lands in the null branch, because the as-cast
                // yields null for it.
                if (brush != null && brush.Color == Color.LightBlue)
                {
                    return Color.LightBlue;
                }

                if (brush == null)
                {
                    return Color.LightBlue;
                }

                // Only a SolidBrush with some other color reaches this line, and its color is
                // returned as stored.
                return brush.Color;
            }

            set
            {
                this.richTextBox.BorderColor = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the context menu is enabled. This property should always be set before the ContextMenuProvider dependency property because it could override overwrite some of its properties
        /// </summary>
        [Browsable(true)]
        [DefaultValue(true)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public bool IsContextMenuEnabled
        {
            get
            {
                return this.richTextBox.IsContextMenuEnabled;
            }
            set
            {
                this.richTextBox.IsContextMenuEnabled = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the selection mini toolbar is enabled. If the mini toolbar has been already show, this property can be disabled without hiding the current toolbar. This property should always be set before the SelectionMiniToolBoxProvider dependency property in order to be taken into account.
        /// </summary>
        [DefaultValue(true)]
        [Category(RadDesignCategory.BehaviorCategory)]
        [Browsable(true)]
        public bool IsSelectionMiniToolBarEnabled
        {
            get
            {
                return this.richTextBox.IsSelectionMiniToolBarEnabled;
            }
            set
            {
                this.richTextBox.IsSelectionMiniToolBarEnabled = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the comments are shown in the comments pane.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(false)]
        [Category(RadDesignCategory.AppearanceCategory)]
        public bool ShowComments
        {
            get
            {
                return this.richTextBox.ShowComments;
            }
            set
            {
                this.richTextBox.ShowComments = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the formatting symbols should be shown.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(false)]
        [Category(RadDesignCategory.AppearanceCategory)]
        public bool ShowFormattingSymbols
        {
            get
            {
                return this.richTextBox.ShowFormattingSymbols;
            }

            set
            {
                this.richTextBox.ShowFormattingSymbols = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the horizontal scrollbar is visible, hidden or will become visible when the content does not fit the visible screen area.
        /// </summary>
        [DefaultValue(ScrollBarVisibility.Auto)]
        [Category(RadDesignCategory.AppearanceCategory)]
        [Browsable(true)]
        public ScrollBarVisibility HorizontalScrollBarVisibility
        {
            get
            {
                return this.richTextBox.HorizontalScrollBarVisibility;
            }

            set
            {
                this.richTextBox.HorizontalScrollBarVisibility = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the vertical scrollbar is visible, hidden or will become visible when the content does not fit the visible screen area.
        /// </summary>
        [Browsable(true)]
        [Category(RadDesignCategory.AppearanceCategory)]
        [DefaultValue(ScrollBarVisibility.Auto)]
        public ScrollBarVisibility VerticalScrollBarVisibility
        {
            get
            {
                return this.richTextBox.VerticalScrollBarVisibility;
            }

            set
            {
                this.richTextBox.VerticalScrollBarVisibility = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the selection is enabled. If the selection is disabled the caret cannot be placed and the mouse device is ignored.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(true)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public bool IsSelectionEnabled
        {
            get
            {
                return this.richTextBox.IsSelectionEnabled;
            }

            set
            {
                this.richTextBox.IsSelectionEnabled = value;
            }
        }

        /// <summary>
        /// Gets or sets the current user's info.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UserInfo CurrentUser
        {
            get
            {
                return this.richTextBox.CurrentUser;
            }

            set
            {
                this.richTextBox.CurrentUser = value;
            }
        }

        /// <summary>
        /// Gets or sets a new style definition to be used as document's default settings serialized in the document. If it's false the default theme style will be determined by the provider settings while the deserialization.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(false)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public bool DocumentInheritsDefaultStyleSettings
        {
            get
            {
                return this.richTextBox.DocumentInheritsDefaultStyleSettings;
            }

            set
            {
                this.richTextBox.DocumentInheritsDefaultStyleSettings = value;
            }
        }

        /// <summary>
        /// Gets the settings for image selection adorner, such as resizing or rotation.
        /// </summary>
        [DefaultValue(false)]
        [Category(RadDesignCategory.BehaviorCategory)]
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ImageSelectionAdornerSettings ImageSelectionAdornerSettings
        {
            get
            {
                // Content serialization visibility makes the designer write the settings object's
                // own properties instead of assigning a new object. The property has no setter.
                return this.richTextBox.ImageSelectionAdornerSettings;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to show merge fields highlight in document.
        /// </summary>
        [DefaultValue(false)]
        [Category(RadDesignCategory.AppearanceCategory)]
        [Browsable(true)]
        public bool ShowMergeFieldsHighlight
        {
            get { return this.richTextBox.ShowMergeFieldsHighlight; }
            set { this.richTextBox.ShowMergeFieldsHighlight = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether track changes is enabled. 
        /// </summary>
        [Browsable(true)]
        [DefaultValue(false)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public bool IsTrackChangesEnabled
        {
            get
            {
                return this.richTextBox.IsTrackChangesEnabled;
            }
            set
            {
                this.richTextBox.IsTrackChangesEnabled = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating user's interaction with <see cref="HyperlinkField"/> instances.
        /// </summary>
        [Browsable(true)]
        [DefaultValue(HyperlinkNavigationMode.CtrlClick)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public HyperlinkNavigationMode HyperlinkNavigationMode
        {
            get
            {
                return this.richTextBox.HyperlinkNavigationMode;
            }

            set
            {
                this.richTextBox.HyperlinkNavigationMode = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating format string used when <see cref="HyperlinkField.ToolTip"/> property of a <see cref="HyperlinkField"/> is not defined.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string HyperlinkToolTipFormatString
        {
            get
            {
                return this.richTextBox.HyperlinkToolTipFormatString;
            }

            set
            {
                this.richTextBox.HyperlinkToolTipFormatString = value;
            }
        }

        #region Layout properties
        /// <summary>
        /// Gets or sets a value indicating which rules will be applied for this documents's selected language. The default value for every document is LineBreakingRuleLanguage.None.
        /// </summary>
        [DefaultValue(LineBreakingRuleLanguage.None)]
        [Browsable(true)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public LineBreakingRuleLanguage LineBreakingRuleLanguage
        {
            get
            {
                return this.richTextBox.LineBreakingRuleLanguage;
            }

            set
            {
                this.richTextBox.LineBreakingRuleLanguage = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the editor uses less resources by ignoring some of the properties and variables set along the document's styles and coping only with the main ones.
        /// This feature improves the performance of the document's layout.
        /// </summary>
        [DefaultValue(null)]
        [Browsable(true)]
        [Category(RadDesignCategory.BehaviorCategory)]
        public DocumentLayoutMode? LayoutMode
        {
            get
            {
                // While IsInitializing is true the inner element has not received the value yet,
                // so the getter answers from cachedProperties. Code that sets and then reads
                // LayoutMode before EndInit therefore sees its own value.
                if (this.IsInitializing)
                {
                    if (!this.cachedProperties.ContainsKey("LayoutMode"))
                    {
                        // With nothing cached the getter reports null, which is also the
                        // property's DefaultValue.
                        return null;
                    }

                    // The value was boxed from a DocumentLayoutMode?, so a cached null unboxes
                    // back to null and a cached mode unboxes to that mode.
                    return (DocumentLayoutMode?)this.cachedProperties["LayoutMode"];
                }

                return this.richTextBox.LayoutMode;
            }

            set
            {
                // During initialization the setter only records the value, overwriting any earlier
                // one, and EndInit later applies the last recorded value. Example: setting one
                // mode and then another before EndInit leaves only the second in the cache, and
                // only that one reaches the element.
                if (this.IsInitializing)
                {
                    this.cachedProperties["LayoutMode"] = value;
                    return;
                }

                // Outside initialization the value goes straight to the element, null included.
                this.richTextBox.LayoutMode = value;
            }
        }
        #endregion

        /// <summary>
        /// Gets or sets the users of the editor.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public PermissionInfoCollection Users
        {
            get
            {
                return this.richTextBox.Users;
            }

            set
            {
                this.richTextBox.Users = value;
            }
        }

        /// <summary>
        /// Gets the internal RadRichTextBox element.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public RadRichTextBox RichTextBoxElement
        {
            get
            {
                // Returns the same object held in richTextBox. The forwarding methods go through
                // this property, so it is null until CreateChildItems has run.
                return this.richTextBox;
            }
        }
        #region Overridden Properties

        protected override Size DefaultSize
        {
            get
            {
                // The 200 by 200 size is passed through GetDpiScaledSize on each read, so the
                // default size follows the current DPI scaling instead of being fixed pixels.
                return GetDpiScaledSize(new Size(200, 200));
            }
        }

        #endregion

        /// <summary>
        /// Gets or sets the document of the current editor.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public RadDocument Document
        {
            get { return this.richTextBox.Document; }
            set { this.richTextBox.Document = value; }
        }

        /// <summary>
        /// Gets a dispatcher object that provides a documented public API and can be invoked from RadRichTextEditor.Behavior to access internal members
        /// </summary>
        public UI.Dispatcher Dispatcher
        {
            get
            {
                // Lazy creation: the first get builds a Dispatcher around this control and stores
                // it, and later gets return that stored instance.
                if (this.dispatcher == null)
                {
                    this.dispatcher = new UI.Dispatcher(this);
                }

                return this.dispatcher;
            }
        }

        /// <summary>
        /// Runs after the base constructor. The subscription below goes through the forwarding
        /// DocumentContentChanged event, which dereferences richTextBox, so the inner element must
        /// already exist when this body starts.
        /// </summary>
        public RadRichTextEditor()
        {
            // Setting Black explicitly makes the starting value match the DefaultValue declared on
            // ForeColor.
            this.ForeColor = Color.Black;
            // This internal subscription keeps Text in step with the document: each content change
            // clears the cached plain text and raises TextChanged.
            DocumentContentChanged += RadRichTextEditor_DocumentContentChanged;
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            // Base handle setup runs first, so ImeSupport is built for a control that already has
            // a window handle.
            base.OnHandleCreated(e);

            // If the handle is recreated, this runs again and replaces the previous ImeSupport
            // with a new one for the same element.
            this.imeSupport = new ImeSupport(this.RichTextBoxElement);
        }

        protected override ComponentInputBehavior CreateBehavior()
        {
            // Supplies the component input behavior for this control. The key overrides below read
            // Behavior.SelectedElement to decide where keys go.
            return new RadRichTextEditorComponentInputBehavior(this);
        }

        protected override void CreateChildItems(RadElement parent)
        {
            // Base child items are created before the editor element is added.
            base.CreateChildItems(parent);

            // This is the only assignment of richTextBox in this class, and every forwarding
            // member depends on it.
            this.richTextBox = new RadRichTextBox();
            // Adding the element to parent.Children places it in the control's element tree under
            // parent.
            parent.Children.Add(this.richTextBox);
        }

        public override void EndInit()
        {
            // After base EndInit, the cached LayoutMode is written straight to the element. This
            // bypasses the LayoutMode setter and its IsInitializing check.
            base.EndInit();

            // The value is applied only when one was cached; otherwise the element keeps its
            // current layout mode. The entry is left in the dictionary after being applied.
            if (this.cachedProperties.ContainsKey("LayoutMode"))
            {
                this.richTextBox.LayoutMode = (DocumentLayoutMode?)this.cachedProperties["LayoutMode"];
            }
        }

        /// <summary>
        /// Cached plain-text export of the document, where null means stale and is re-exported on
        /// the next Text get. It starts as an empty string, so reading Text before any content
        /// change returns an empty string without exporting.
        /// </summary>
        private string cachedText = string.Empty;
        /// <summary>
        /// This property is hidden in <see cref="RadRichTextEditor"/> because editing plain text could be confusing.
        /// Use this property to get the text of the document in the variable <see cref="cachedText"/>. 
        /// Setting this will override any custom formatting in the document.
        /// </summary>
        public override string Text
        {
            get
            {
                // DocumentContentChanged sets the cache to null. An export therefore happens at
                // most once per content change, on the first Text read after it.
                if (cachedText == null)
                {
                    // TxtFormatProvider flattens the document to plain text, so formatting is not
                    // part of the returned value.
                    cachedText = new TxtFormatProvider().Export(this.Document);
                }
                return cachedText;
            }
            set
            {
                // Comparing against this.Text rather than the field may trigger an export first.
                // An assignment equal to the current plain text does nothing and leaves the
                // document and its formatting untouched.
                if (this.Text != value)
                {
                    // The assigned string is cached before the document is replaced. If replacing
                    // the document raises DocumentContentChanged, the handler clears the cache
                    // again and the next get re-exports.
                    cachedText = value;
                    // The format is chosen only from the leading tag, with leading whitespace
                    // trimmed and case ignored. So "  <HTML><body>Hi</body>" is imported as HTML,
                    // while text starting with "<!DOCTYPE html>" fails this test and is imported
                    // as plain text.
                    if (cachedText.TrimStart().ToLower().StartsWith("<html>"))
                    {
                        this.Document = new HtmlFormatProvider().Import(cachedText);
                    }
                    else if (!string.IsNullOrWhiteSpace(cachedText))
                    {
                        // Any other text with at least one non-whitespace character becomes a
                        // plain-text document.
                        this.Document = new TxtFormatProvider().Import(cachedText);
                    }
                    else
                    {
                        // An empty or whitespace-only string, such as "   ", replaces the document
                        // with a new empty RadDocument. The cache keeps the assigned whitespace
                        // string unless a content-change event clears it.
                        this.Document = new RadDocument();
                    }
                }
            }
        }

        private void RadRichTextEditor_DocumentContentChanged(object sender, EventArgs e)
        {
            // Marks the plain-text cache stale without exporting; the export cost is paid only if
            // something reads Text.
            cachedText = null;
            // Raising TextChanged on each content change lets TextChanged subscribers follow edits
            // made inside the editor, even though the control never stores the text as it is
            // typed.
            this.OnTextChanged(EventArgs.Empty);
        }

        protected override bool IsInputKey(Keys keyData)
        {
            // Claiming a key as an input key stops WinForms from treating it as navigation. The
            // key then reaches OnKeyDown and the editor's input handler instead of moving focus.
            switch (keyData)
            {
                case Keys.Left:
                case Keys.Up:
                case Keys.Right:
                case Keys.Down:
                // Shift combinations are listed separately because keyData carries modifiers.
                // Ctrl+Left or Ctrl+Shift+Left match none of these cases and fall through to the
                // base decision.
                case Keys.Shift | Keys.Left:
                case Keys.Shift | Keys.Up:
                case Keys.Shift | Keys.Right:
                case Keys.Shift | Keys.Down:
                    return true;
                case Keys.Tab:
                case Keys.Shift | Keys.Tab:
                    {
                        // Tab and Shift+Tab are input keys only while the element accepts tabs.
                        // Returning false leaves them as dialog keys, so focus moves to the next
                        // or previous control.
                        if (this.RichTextBoxElement.AcceptsTab)
                        {
                            return true;
                        }
                        return false;
                    }
            }

            return base.IsInputKey(keyData);
        }

        protected override bool ProcessDialogKey(Keys keyData)
        {
            // A plain Enter returns false when this control has focus and AcceptsReturn is true.
            // The form then does not process it as a dialog key, such as pressing an AcceptButton,
            // and it continues as ordinary key input. Shift+Enter or Ctrl+Enter differ from
            // Keys.Return and fall through to base handling.
            if (this.Focused && this.AcceptsReturn && keyData == Keys.Return)
            {
                return false;
            }

            return base.ProcessDialogKey(keyData);
        }

        protected override bool ProcessDialogChar(char charCode)
        {
            // With Alt held the character may be a mnemonic for another control, so base
            // dialog-char processing gets a chance. Without Alt, returning false keeps typed
            // characters inside the editor.
            Keys mods = Control.ModifierKeys;
            if ((mods & Keys.Alt) == Keys.Alt)
            {
                return base.ProcessDialogChar(charCode);
            }

            return false;
        }

        protected override bool ProcessMnemonic(char charCode)
        {
            // This control answers to no mnemonic character, so Alt+letter shortcuts are left to
            // other controls on the form.
            return false;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            // When the behavior's selected element lives inside a RadElementUIContainer, the key
            // belongs to that hosted element. The editor's input handler is skipped and only base
            // KeyDown processing runs.
            if (this.Behavior.SelectedElement != null && this.Behavior.SelectedElement.FindAncestor<Telerik.WinControls.RichTextEditor.UI.RadElementUIContainer>() != null)
            {
                base.OnKeyDown(e);
                return;
            }
            // Otherwise the editor's input handler sees the key first and the base call then
            // raises KeyDown, so user handlers run after the editor has acted on the key.
            this.RichTextBoxElement.InputHandler.ProcessKeyDown(e);
            base.OnKeyDown(e);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            // Same routing rule as OnKeyDown, applied to character input.
            if (this.Behavior.SelectedElement != null && this.Behavior.SelectedElement.FindAncestor<Telerik.WinControls.RichTextEditor.UI.RadElementUIContainer>() != null)
            {
                base.OnKeyPress(e);
                return;
            }
            // Character insertion goes through the input handler before KeyPress subscribers are
            // notified.
            this.RichTextBoxElement.InputHandler.ProcessKeyPress(e);
            base.OnKeyPress(e);
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            // Same routing for key release, so the down, press and up stages of one key go to the
            // same target.
            if (this.Behavior.SelectedElement != null && this.Behavior.SelectedElement.FindAncestor<Telerik.WinControls.RichTextEditor.UI.RadElementUIContainer>() != null)
            {
                base.OnKeyUp(e);
                return;
            }
            this.RichTextBoxElement.InputHandler.ProcessKeyUp(e);
            base.OnKeyUp(e);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            // After base focus handling, focus is pushed into the inner element so keyboard input
            // lands in the editor. An active editor, when the element reports one, takes
            // precedence over the element itself.
            base.OnGotFocus(e);

            if (this.RichTextBoxElement.ActiveEditor != null)
            {
                this.RichTextBoxElement.ActiveEditor.Focus();
            }
            else
            {
                this.RichTextBoxElement.Focus();
            }
        }

        /// <summary>
        /// Filters window messages before the base procedure sees them.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            // WM_IME_CHAR
            if (m.Msg == 0x0286)
            {
                // Returning without calling base drops WM_IME_CHAR entirely. The default window
                // procedure turns WM_IME_CHAR into WM_CHAR messages, so this control receives no
                // WM_CHAR generated from it.
                return;
            }
            base.WndProc(ref m);
        }

        /// <summary>
        /// Updates the editor layout synchronously (using the UI thread).
        /// </summary>
        public void UpdateEditorLayout()
        {
            // Blocking variant: the element's layout is updated before the call returns, so
            // layout-dependent positions can be read right after it.
            RichTextBoxElement.UpdateEditorLayout();
        }

        /// <summary>
        /// Updates the editor layout.
        /// </summary>
        /// <param name="async">
        /// Determines whether the update method is executed asynchronously and does not block the UI. You should take care when executing any logic that depends on the layout as this method postpones the actual update until the UI thread is not busy.
        /// </param>
        public void UpdateEditorLayout(bool async)
        {
            // With async true the update is postponed, so layout-dependent reads made immediately
            // after this call may still see the previous layout.
            RichTextBoxElement.UpdateEditorLayout(async);
        }

        /// <summary>
        /// ScrollToNote and the navigation and context-menu methods after it are thin
        /// pass-throughs. The inner element does all the work, and this control adds no checks on
        /// the arguments.
        /// </summary>
        public void ScrollToNote(Note note)
        {
            RichTextBoxElement.ScrollToNote(note);
        }

        public void ShowContextMenuAtDocumentPosition(DocumentPosition position)
        {
            RichTextBoxElement.ShowContextMenuAtDocumentPosition(position);
        }

        /// <summary>
        /// proposedLocation uses the element's Point type from the UI alias, not
        /// System.Drawing.Point.
        /// </summary>
        public void ShowContextMenuAtDocumentPosition(UI.Point proposedLocation, DocumentPosition position)
        {
            RichTextBoxElement.ShowContextMenuAtDocumentPosition(proposedLocation, position);
        }

        public void OpenContextMenuOnNextSpellingError()
        {
            RichTextBoxElement.OpenContextMenuOnNextSpellingError();
        }

        /// <summary>
        /// Both the Toggle methods and the related Show properties act on the inner element, and
        /// this control caches neither.
        /// </summary>
        public void ToggleHeaderFooterEditingMode()
        {
            RichTextBoxElement.ToggleHeaderFooterEditingMode();
        }

        public void ToggleFormattingSymbols()
        {
            RichTextBoxElement.ToggleFormattingSymbols();
        }

        public void ToggleComments()
        {
            RichTextBoxElement.ToggleComments();
        }

        public void ToggleBookmarks()
        {
            RichTextBoxElement.ToggleBookmarks();
        }

        /// <summary>
        /// Undo and Redo act on the inner element; this control keeps no history of its own.
        /// </summary>
        public void Undo()
        {
            RichTextBoxElement.Undo();
        }

        public void Redo()
        {
            RichTextBoxElement.Redo();
        }

        /// <summary>
        /// Clipboard operations are forwarded as they are. If Cut or Paste raise
        /// DocumentContentChanged, the cached Text is cleared like any other content change.
        /// </summary>
        public void Cut()
        {
            RichTextBoxElement.Cut();
        }

        public void Copy()
        {
            RichTextBoxElement.Copy();
        }

        public void Paste()
        {
            RichTextBoxElement.Paste();
        }

        public void MoveSelection(DocumentPosition position, bool deleteSelection)
        {
            RichTextBoxElement.MoveSelection(position, deleteSelection);
        }

        /// <summary>
        /// deletePrevious is passed through unchanged; the element decides what is removed.
        /// </summary>
        public void Delete(bool deletePrevious)
        {
            RichTextBoxElement.Delete(deletePrevious);
        }

        public void Insert(string text)
        {
            RichTextBoxElement.Insert(text);
        }

        public void Insert(string text, DocumentPosition insertionPosition)
        {
            RichTextBoxElement.Insert(text, insertionPosition);
        }

        public void InsertPageBreak()
        {
            RichTextBoxElement.InsertPageBreak();
        }

        public void InsertLineBreak()
        {
            RichTextBoxElement.InsertLineBreak();
        }


        /// <summary>
        /// The parameterless overload leaves the break type to the element, while the second
        /// overload passes an explicit SectionBreakType.
        /// </summary>
        public void InsertSectionBreak()
        {
            RichTextBoxElement.InsertSectionBreak();
        }
        public void InsertSectionBreak(SectionBreakType sectionBreakType)
        {
            RichTextBoxElement.InsertSectionBreak(sectionBreakType);
        }

        public void InsertInline(Inline inline)
        {
            RichTextBoxElement.InsertInline(inline);
        }

        public void InsertInline(Inline inline, DocumentPosition documentPosition)
        {
            RichTextBoxElement.InsertInline(inline, documentPosition);
        }

        public void InsertParagraph()
        {
            RichTextBoxElement.InsertParagraph();
        }

        public void InsertLine(string text)
        {
            RichTextBoxElement.InsertLine(text);
        }

        public void InsertFragment(DocumentFragment documentFragment)
        {
            RichTextBoxElement.InsertFragment(documentFragment);
        }

        public void InsertFragment(DocumentFragment documentFragment, DocumentPosition documentPosition)
        {
            RichTextBoxElement.InsertFragment(documentFragment, documentPosition);
        }

        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, IEnumerable<Inline> inlines)
        {
            RichTextBoxElement.InsertHyperlink(hyperlinkInfo, inlines);
        }

        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, string hyperlinkText)
        {
            RichTextBoxElement.InsertHyperlink(hyperlinkInfo, hyperlinkText);
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("The parameter hyperlinkStyle is not used. The document hyperlink style will be used instead")]
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, string hyperlinkText, StyleDefinition hyperlinkStyle)
        {
            RichTextBoxElement.InsertHyperlink(hyperlinkInfo, hyperlinkText);
        }

        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo)
        {
            RichTextBoxElement.InsertHyperlink(hyperlinkInfo);
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Obsolete("The parameter hyperlinkStyle is not used. The document hyperlink style will be used instead")]
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, StyleDefinition hyperlinkStyle)
        {
            RichTextBoxElement.InsertHyperlink(hyperlinkInfo);
        }

        public void RemoveHyperlink()
        {
            RichTextBoxElement.RemoveHyperlink();
        }

        /// <summary>
        /// This method neither reads nor disposes imageStream; it hands the stream and extension
        /// straight to the element.
        /// </summary>
        public void InsertImage(Stream imageStream, string extension)
        {
            RichTextBoxElement.InsertImage(imageStream, extension);
        }

        public void InsertComment(Comment comment)
        {
            RichTextBoxElement.InsertComment(comment);
        }

        public void DeleteComment()
        {
            RichTextBoxElement.DeleteComment();
        }

        public void DeleteComment(CommentRangeStart commentRangeStart)
        {
            RichTextBoxElement.DeleteComment(commentRangeStart);
        }

        public void DeleteAllComments()
        {
            RichTextBoxElement.DeleteAllComments();
        }

        public void SetSelectedComment(CommentRangeStart commentStart)
        {
            RichTextBoxElement.SetSelectedComment(commentStart);
        }

        /// <summary>
        /// Returns whatever settings object the element supplies for the comment, without copying
        /// it here.
        /// </summary>
        public CommentAppearanceSettings GetApperanceSettingsForComment(Comment comment)
        {
            return RichTextBoxElement.GetApperanceSettingsForComment(comment);
        }

        public void GoToPreviousComment()
        {
            RichTextBoxElement.GoToPreviousComment();
        }

        public void GoToNextComment()
        {
            RichTextBoxElement.GoToNextComment();
        }

        /// <summary>
        /// A bookmark can be removed either by its range start or by its name; both overloads
        /// forward unchanged.
        /// </summary>
        public void DeleteBookmark(BookmarkRangeStart bookmarkRangeStart)
        {
            RichTextBoxElement.DeleteBookmark(bookmarkRangeStart);
        }

        public void DeleteBookmark(string bookmarkName)
        {
            RichTextBoxElement.DeleteBookmark(bookmarkName);
        }

        public void InsertBookmark(string bookmarkName)
        {
            RichTextBoxElement.InsertBookmark(bookmarkName);
        }

        /// <summary>
        /// The sequence of PermissionRangeInfo is passed on without being enumerated here.
        /// </summary>
        public void InsertPermissionRange(IEnumerable<PermissionRangeInfo> permissionInfos)
        {
            RichTextBoxElement.InsertPermissionRange(permissionInfos);
        }

        public void DeletePermissionRange(PermissionRangeStart permissionRangeStart)
        {
            RichTextBoxElement.DeletePermissionRange(permissionRangeStart);
        }

        /// <summary>
        /// Annotation ranges are given as a start/end pair. Of the two split overloads, one names
        /// the split position and the other leaves it to the element.
        /// </summary>
        public void InsertAnnotationRange(AnnotationRangeStart rangeStart, AnnotationRangeEnd rangeEnd)
        {
            RichTextBoxElement.InsertAnnotationRange(rangeStart, rangeEnd);
        }

        public void DeleteAnnotationRange(AnnotationRangeStart rangeStart)
        {
            RichTextBoxElement.DeleteAnnotationRange(rangeStart);
        }

        public void SplitAnnotationRange(AnnotationRangeStart rangeStart, DocumentPosition position)
        {
            RichTextBoxElement.SplitAnnotationRange(rangeStart, position);
        }

        public void SplitAnnotationRange(AnnotationRangeStart rangeStart)
        {
            RichTextBoxElement.SplitAnnotationRange(rangeStart);
        }

        /// <summary>
        /// A separate entry point from the LayoutMode property: it skips the IsInitializing cache
        /// and always reaches the element at once.
        /// </summary>
        public void ChangeLayoutMode(DocumentLayoutMode layoutMode)
        {
            RichTextBoxElement.ChangeLayoutMode(layoutMode);
        }

        public void ChangeDocumentElementTag(DocumentElement element, string tag)
        {
            RichTextBoxElement.ChangeDocumentElementTag(element, tag);
        }

        /// <summary>
        /// Returns the element's content string for the given format name unchanged; which names
        /// are valid is up to the element.
        /// </summary>
        public string GetContent(string format)
        {
            return RichTextBoxElement.GetContent(format);
        }

        public void InsertReadOnlyRange()
        {
            RichTextBoxElement.InsertReadOnlyRange();
        }

        public void DeleteReadOnlyRange()
        {
            RichTextBoxElement.DeleteReadOnlyRange();
        }

        public void DeleteReadOnlyRange(ReadOnlyRangeStart readOnlyRangeStart)
        {
            RichTextBoxElement.DeleteReadOnlyRange(readOnlyRangeStart);
        }

        /// <summary>
        /// The bool result comes straight from the element and is not inspected here.
        /// </summary>
        public bool InsertField(Field field)
        {
            return RichTextBoxElement.InsertField(field);
        }

        public bool InsertField(Field field, FieldDisplayMode displayMode)
        {
            return RichTextBoxElement.InsertField(field, displayMode);
        }

        public void UpdateField(FieldRangeStart fieldStart)
        {
            RichTextBoxElement.UpdateField(fieldStart);
        }

        public void UpdateAllFields()
        {
            RichTextBoxElement.UpdateAllFields();
        }

        public void UpdateAllFields(FieldDisplayMode displayMode)
        {
            RichTextBoxElement.UpdateAllFields(displayMode);
        }

        public void ChangeBibliographicStyle(BibliographicReferenceStyleBase newBibliographicStyle)
        {
            RichTextBoxElement.ChangeBibliographicStyle(newBibliographicStyle);
        }

        public void ToggleFieldCodes(FieldRangeStart fieldStart)
        {
            RichTextBoxElement.ToggleFieldCodes(fieldStart);
        }

        public void ChangeFieldDisplayMode(FieldRangeStart fieldStart, FieldDisplayMode displayMode)
        {
            RichTextBoxElement.ChangeFieldDisplayMode(fieldStart, displayMode);
        }

        public void ChangeAllFieldsDisplayMode(FieldDisplayMode displayMode)
        {
            RichTextBoxElement.ChangeAllFieldsDisplayMode(displayMode);
        }

        /// <summary>
        /// Each mail-merge preview method returns the element's bool result unchanged.
        /// </summary>
        public bool PreviewFirstMailMergeDataRecord()
        {
            return RichTextBoxElement.PreviewFirstMailMergeDataRecord();
        }

        public bool PreviewLastMailMergeDataRecord()
        {
            return RichTextBoxElement.PreviewLastMailMergeDataRecord();
        }

        public bool PreviewPreviousMailMergeDataRecord()
        {
            return RichTextBoxElement.PreviewPreviousMailMergeDataRecord();
        }

        public bool PreviewNextMailMergeDataRecord()
        {
            return RichTextBoxElement.PreviewNextMailMergeDataRecord();
        }

        /// <summary>
        /// index is forwarded without a range check; out-of-range handling belongs to the element.
        /// </summary>
        public bool PreviewMailMergeDataRecordAtIndex(int index)
        {
            return RichTextBoxElement.PreviewMailMergeDataRecordAtIndex(index);
        }

        public RadDocument MailMergeCurrentRecord()
        {
            return RichTextBoxElement.MailMergeCurrentRecord();
        }

        /// <summary>
        /// startEachRecordOnNewPage defaults to true, so MailMerge() with no argument passes true.
        /// The merged result is whatever RadDocument the element returns.
        /// </summary>
        public RadDocument MailMerge(bool startEachRecordOnNewPage = true)
        {
            return RichTextBoxElement.MailMerge(startEachRecordOnNewPage);
        }

        public void ToggleMergeFieldsHighlight()
        {
            RichTextBoxElement.ToggleMergeFieldsHighlight();
        }

        public void InsertCaption(CaptionDefinition definition, string caption, bool includeLabel, bool insertBelow)
        {
            RichTextBoxElement.InsertCaption(definition, caption, includeLabel, insertBelow);
        }

        public void UpdateAllCaptions(CaptionDefinition captionDefinition)
        {
            RichTextBoxElement.UpdateAllCaptions(captionDefinition);
        }

        /// <summary>
        /// The three cross-reference methods differ only in their target: a bookmark name, a
        /// heading paragraph or a caption paragraph. contentType and insertAsHyperlink go through
        /// unchanged.
        /// </summary>
        public void InsertCrossReferenceToBookmark(string bookmarkName, ReferenceContentType contentType, bool insertAsHyperlink)
        {
            RichTextBoxElement.InsertCrossReferenceToBookmark(bookmarkName, contentType, insertAsHyperlink);
        }

        public void InsertCrossReferenceToHeading(Paragraph headingParagraph, ReferenceContentType contentType, bool insertAsHyperlink)
        {
            RichTextBoxElement.InsertCrossReferenceToHeading(headingParagraph, contentType, insertAsHyperlink);
        }

        public void InsertCrossReferenceToCaption(Paragraph captionParagraph, ReferenceContentType contentType, bool insertAsHyperlink)
        {
            RichTextBoxElement.InsertCrossReferenceToCaption(captionParagraph, contentType, insertAsHyperlink);
        }

        /// <summary>
        /// The header and footer updates take a fully qualified HeaderFooterType from the documents
        /// model namespace, together with the section and the new header or footer.
        /// </summary>
        public void UpdateHeader(Section section, Telerik.WinForms.Documents.Model.HeaderFooterType headerType, Header header)
        {
            RichTextBoxElement.UpdateHeader(section, headerType, header);
        }

        public void UpdateFooter(Section section, Telerik.WinForms.Documents.Model.HeaderFooterType footerType, Footer footer)
        {
            RichTextBoxElement.UpdateFooter(section, footerType, footer);
        }

        /// <summary>
        /// Sets the focus to the current header or footer. If caret is not in header or footer - focus first page header
        /// </summary>
        public void FocusHeader()
        {
            RichTextBoxElement.FocusHeader();
        }

        /// <summary>
        /// Sets the focus to the current header or footer. If caret is not in header or footer - focus first page footer
        /// </summary>
        public void FocusFooter()
        {
            RichTextBoxElement.FocusFooter();
        }

        /// <summary>
        /// Changes whether the current section has type of header same as the type of header from the previous section.
        /// </summary>
        /// <param name="section">The section to change its header link to its previous section.</param>
        /// <param name="headerType">The type of the header.</param>
        /// <param name="value">Indicates whether headers should be linked.</param>
        public void ChangeSectionHeaderLinkToPrevious(Section section, Telerik.WinForms.Documents.Model.HeaderFooterType headerType, bool value)
        {
            RichTextBoxElement.ChangeSectionHeaderLinkToPrevious(section, headerType, value);
        }

        /// <summary>
        /// Changes whether the current section has type of footer same as the type of footer from the previous section.
        /// </summary>
        /// <param name="section">The section to change its footer link to its previous section.</param>
        /// <param name="footerType">The type of the footer.</param>
        /// <param name="value">Indicates whether footers should be linked.</param>
        public void ChangeSectionFooterLinkToPrevious(Section section, Telerik.WinForms.Documents.Model.HeaderFooterType footerType, bool value)
        {
            RichTextBoxElement.ChangeSectionFooterLinkToPrevious(section, footerType, value);
        }

        public void ClearFormatting()
        {
            RichTextBoxElement.ClearFormatting();
        }

        /// <summary>
        /// The span formatting methods that follow pass only the value. What they apply to is
        /// chosen by the element.
        /// </summary>
        public void ToggleBold()
        {
            RichTextBoxElement.ToggleBold();
        }

        public void ChangeFontWeight(FontWeight fontWeight)
        {
            RichTextBoxElement.ChangeFontWeight(fontWeight);
        }

        public void ToggleItalic()
        {
            RichTextBoxElement.ToggleItalic();
        }

        /// <summary>
        /// The UI alias resolves FontStyle and FontFamily to the element's types, not the
        /// System.Drawing types of the same name.
        /// </summary>
        public void ChangeFontStyle(UI.FontStyle fontStyle)
        {
            RichTextBoxElement.ChangeFontStyle(fontStyle);
        }

        public void ChangeFontFamily(UI.FontFamily fontFamily)
        {
            RichTextBoxElement.ChangeFontFamily(fontFamily);
        }

        public void ChangeFontSize(double newFontSize)
        {
            RichTextBoxElement.ChangeFontSize(newFontSize);
        }

        public void IncrementFontSize()
        {
            RichTextBoxElement.IncrementFontSize();
        }

        public void DecrementFontSize()
        {
            RichTextBoxElement.DecrementFontSize();
        }

        /// <summary>
        /// These color methods take the element's UI.Color, unlike CaretColor, SelectionFill and
        /// BorderColor above, which accept System.Drawing.Color. Callers must convert, for example
        /// with the explicit conversion the CaretColor setter uses.
        /// </summary>
        public void ChangeTextForeColor(UI.Color newColor)
        {
            RichTextBoxElement.ChangeTextForeColor(newColor);
        }

        public void ChangeUnderlineColor(UI.Color newColor)
        {
            RichTextBoxElement.ChangeUnderlineColor(newColor);
        }

        public void ChangeTextHighlightColor(UI.Color newColor)
        {
            RichTextBoxElement.ChangeTextHighlightColor(newColor);
        }

        public void ChangeBaselineAlignment(BaselineAlignment newBaselineAlignment)
        {
            RichTextBoxElement.ChangeBaselineAlignment(newBaselineAlignment);
        }

        public void ToggleSubscript()
        {
            RichTextBoxElement.ToggleSubscript();
        }

        public void ToggleSuperscript()
        {
            RichTextBoxElement.ToggleSuperscript();
        }

        public void ToggleUnderline()
        {
            RichTextBoxElement.ToggleUnderline();
        }

        public void ChangeUnderlineDecoration(IUnderlineUIDecorationProvider decoration)
        {
            RichTextBoxElement.ChangeUnderlineDecoration(decoration);
        }

        public void ToggleStrikethrough()
        {
            RichTextBoxElement.ToggleStrikethrough();
        }

        public void ChangeStrikethrough(bool isStrikethrough)
        {
            RichTextBoxElement.ChangeStrikethrough(isStrikethrough);
        }

        public void ChangeSpanStyle(StyleDefinition styleInfo)
        {
            RichTextBoxElement.ChangeSpanStyle(styleInfo);
        }

        /// <summary>
        /// size is the element's UI.Size, the same type ScaleFactor converts to.
        /// </summary>
        public void ChangeImageSize(ImageInline image, UI.Size size)
        {
            RichTextBoxElement.ChangeImageSize(image, size);
        }

        public void ChangeImageRotateAngle(ImageInline image, double angle)
        {
            // angle goes through without normalization here.
            RichTextBoxElement.ChangeImageRotateAngle(image, angle);
        }

        public void ClearAllFormatting()
        {
            RichTextBoxElement.ClearAllFormatting();
        }

        public void ChangeTextAlignment(RadTextAlignment alignment)
        {
            RichTextBoxElement.ChangeTextAlignment(alignment);
        }

        public void ChangeParagraphFlowDirection(UI.FlowDirection flowDirection)
        {
            RichTextBoxElement.ChangeParagraphFlowDirection(flowDirection);
        }

        public void ChangeParagraphBackground(UI.Color color)
        {
            RichTextBoxElement.ChangeParagraphBackground(color);
        }

        /// <summary>
        /// listLevel is forwarded without a range check.
        /// </summary>
        public void ChangeParagraphListLevel(int listLevel)
        {
            RichTextBoxElement.ChangeParagraphListLevel(listLevel);
        }

        public void IncrementParagraphListLevel()
        {
            RichTextBoxElement.IncrementParagraphListLevel();
        }

        public void DecrementParagraphListLevel()
        {
            RichTextBoxElement.DecrementParagraphListLevel();
        }

        public void IncrementParagraphLeftIndent()
        {
            RichTextBoxElement.IncrementParagraphLeftIndent();
        }

        public void DecrementParagraphLeftIndent()
        {
            RichTextBoxElement.DecrementParagraphLeftIndent();
        }

        public void ChangeParagraphLeftIndent(double leftIndent)
        {
            RichTextBoxElement.ChangeParagraphLeftIndent(leftIndent);
        }

        public void ChangeParagraphRightIndent(double rightIndent)
        {
            RichTextBoxElement.ChangeParagraphRightIndent(rightIndent);
        }

        public void ChangeParagraphFirstLineIndent(double firstLineIndent)
        {
            RichTextBoxElement.ChangeParagraphFirstLineIndent(firstLineIndent);
        }

        public void ChangeParagraphSpacingBefore(double spacingBefore)
        {
            RichTextBoxElement.ChangeParagraphSpacingBefore(spacingBefore);
        }

        public void ChangeParagraphAutomaticSpacingBefore(bool value)
        {
            RichTextBoxElement.ChangeParagraphAutomaticSpacingBefore(value);
        }

        public void ChangeParagraphSpacingAfter(double spacingAfter)
        {
            RichTextBoxElement.ChangeParagraphSpacingAfter(spacingAfter);
        }

        public void ChangeParagraphAutomaticSpacingAfter(bool value)
        {
            RichTextBoxElement.ChangeParagraphAutomaticSpacingAfter(value);
        }

        /// <summary>
        /// Line spacing can be changed as a value with its type, as a value alone, or as a type
        /// alone. Each overload maps to the matching element overload.
        /// </summary>
        public void ChangeParagraphLineSpacing(double lineSpacing, LineSpacingType lineSpacingType)
        {
            RichTextBoxElement.ChangeParagraphLineSpacing(lineSpacing, lineSpacingType);
        }

        public void ChangeParagraphLineSpacing(double lineSpacing)
        {
            RichTextBoxElement.ChangeParagraphLineSpacing(lineSpacing);
        }

        public void ChangeParagraphLineSpacingType(LineSpacingType lineSpacingType)
        {
            RichTextBoxElement.ChangeParagraphLineSpacingType(lineSpacingType);
        }

        public void ChangeParagraphStyle(StyleDefinition styleInfo)
        {
            RichTextBoxElement.ChangeParagraphStyle(styleInfo);
        }

        public void ChangeListStyle(ListStyle style)
        {
            RichTextBoxElement.ChangeListStyle(style);
        }

        /// <summary>
        /// RestartListNumbering and ContinueListNumbering return the element's bool result
        /// unchanged.
        /// </summary>
        public bool RestartListNumbering()
        {
            return RichTextBoxElement.RestartListNumbering();
        }

        public bool ContinueListNumbering()
        {
            return RichTextBoxElement.ContinueListNumbering();
        }

        public void ChangeParagraphIsLineBreakingRuleEnabled(bool value)
        {
            RichTextBoxElement.ChangeParagraphIsLineBreakingRuleEnabled(value);
        }

        public void ChangeDocumentDefaultTabWidth(double tabWidth)
        {
            RichTextBoxElement.ChangeDocumentDefaultTabWidth(tabWidth);
        }

        /// <summary>
        /// Tab stops are forwarded singly or as sequences; the sequences are neither enumerated nor
        /// copied here.
        /// </summary>
        public void AddTabStop(TabStop tabStop)
        {
            RichTextBoxElement.AddTabStop(tabStop);
        }

        public void RemoveTabStop(TabStop tabStop)
        {
            RichTextBoxElement.RemoveTabStop(tabStop);
        }

        public void ReplaceTabStop(TabStop oldTabStop, TabStop newTabStop)
        {
            RichTextBoxElement.ReplaceTabStop(oldTabStop, newTabStop);
        }

        public void AddTabStopRange(IEnumerable<TabStop> tabStops)
        {
            RichTextBoxElement.AddTabStopRange(tabStops);
        }

        public void RemoveTabStopRange(IEnumerable<TabStop> tabStops)
        {
            RichTextBoxElement.RemoveTabStopRange(tabStops);
        }

        public void ClearTabStops()
        {
            RichTextBoxElement.ClearTabStops();
        }

        /// <summary>
        /// Section page size uses UI.Size. The margin methods take the documents layout Padding
        /// written out in full, because the plain name Padding resolves to the WinForms Padding
        /// alias imported at the top.
        /// </summary>
        public void ChangeSectionPageSize(UI.Size size)
        {
            RichTextBoxElement.ChangeSectionPageSize(size);
        }

        public void ChangeSectionPageMargin(Telerik.WinForms.Documents.Layout.Padding sectionMargin)
        {
            RichTextBoxElement.ChangeSectionPageMargin(sectionMargin);
        }

        public void ChangeSectionActualPageMargin(Telerik.WinForms.Documents.Layout.Padding sectionMargin)
        {
            RichTextBoxElement.ChangeSectionActualPageMargin(sectionMargin);
        }

        public void ChangeSectionPageOrientation(PageOrientation sectionPageOrientation)
        {
            RichTextBoxElement.ChangeSectionPageOrientation(sectionPageOrientation);
        }

        /// <summary>
        /// Header top and footer bottom margins are plain ints, unlike the double-based paragraph
        /// measurements.
        /// </summary>
        public void ChangeSectionHeaderTopMargin(int sectionHeaderTopMargin)
        {
            RichTextBoxElement.ChangeSectionHeaderTopMargin(sectionHeaderTopMargin);
        }

        public void ChangeSectionFooterBottomMargin(int sectionFooterBottomMargin)
        {
            RichTextBoxElement.ChangeSectionFooterBottomMargin(sectionFooterBottomMargin);
        }

        /// <summary>
        /// firstPageNumber is nullable, and null is passed through as it is.
        /// </summary>
        public void ChangeSectionFirstPageNumber(int? firstPageNumber)
        {
            RichTextBoxElement.ChangeSectionFirstPageNumber(firstPageNumber);
        }

        /// <summary>
        /// Each header/footer option has a Toggle form with no argument and a Change form taking an
        /// explicit bool.
        /// </summary>
        public void ToggleDifferentFirstPageHeaderFooter()
        {
            RichTextBoxElement.ToggleDifferentFirstPageHeaderFooter();
        }

        public void ChangeDifferentFirstPageHeaderFooter(bool value)
        {
            RichTextBoxElement.ChangeDifferentFirstPageHeaderFooter(value);
        }

        public void ToggleDifferentOddAndEvenPagesHeaderFooter()
        {
            RichTextBoxElement.ToggleDifferentOddAndEvenPagesHeaderFooter();
        }

        public void ChangeDifferentOddAndEvenPagesHeaderFooter(bool value)
        {
            RichTextBoxElement.ChangeDifferentOddAndEvenPagesHeaderFooter(value);
        }

        /// <summary>
        /// These change the document's line-breaking rules through element methods, while the
        /// LineBreakingRuleLanguage property above is a plain property assignment on the element.
        /// </summary>
        public void ChangeDocumentIsStrictLineBreakingRuleEnabled(bool value)
        {
            RichTextBoxElement.ChangeDocumentIsStrictLineBreakingRuleEnabled(value);
        }

        public void ChangeDocumentNoLineBreaksBeforeRule(LineBreakingRule lineBreakingCharacterRule)
        {
            RichTextBoxElement.ChangeDocumentNoLineBreaksBeforeRule(lineBreakingCharacterRule);
        }

        public void ChangeDocumentNoLineBreaksAfterRule(LineBreakingRule lineBreakingCharacterRule)
        {
            RichTextBoxElement.ChangeDocumentNoLineBreaksAfterRule(lineBreakingCharacterRule);
        }

        public void ChangeDocumentLineBreakingRuleLanguage(LineBreakingRuleLanguage lineBreakingRuleLanguage)
        {
            RichTextBoxElement.ChangeDocumentLineBreakingRuleLanguage(lineBreakingRuleLanguage);
        }

        /// <summary>
        /// The Show...Dialog methods all open their UI through the inner element, and none returns
        /// a result to the caller.
        /// </summary>
        public void ShowParagraphPropertiesDialog()
        {
            RichTextBoxElement.ShowParagraphPropertiesDialog();
        }

        public void ShowFontPropertiesDialog()
        {
            RichTextBoxElement.ShowFontPropertiesDialog();
        }

        public void ShowTablePropertiesDialog()
        {
            RichTextBoxElement.ShowTablePropertiesDialog();
        }

        public void ShowTableBordersDialog()
        {
            RichTextBoxElement.ShowTableBordersDialog();
        }

        public void ShowInsertSymbolWindow()
        {
            RichTextBoxElement.ShowInsertSymbolWindow();
        }

        public void ShowInsertHyperlinkDialog()
        {
            RichTextBoxElement.ShowInsertHyperlinkDialog();
        }

        public void ShowManageBookmarksDialog()
        {
            RichTextBoxElement.ShowManageBookmarksDialog();
        }

        /// <summary>
        /// The only Show...Dialog method declared virtual, so a derived control can replace the
        /// find-and-replace dialog without affecting the others.
        /// </summary>
        public virtual void ShowFindReplaceDialog()
        {
            RichTextBoxElement.ShowFindReplaceDialog();
        }

        public void ShowInsertTableDialog()
        {
            RichTextBoxElement.ShowInsertTableDialog();
        }

        public void ShowSpellCheckingDialog()
        {
            RichTextBoxElement.ShowSpellCheckingDialog();
        }

        public void ShowEditCustomDictionaryDialog()
        {
            RichTextBoxElement.ShowEditCustomDictionaryDialog();
        }

        public void ShowFloatingBlockPropertiesDialog()
        {
            RichTextBoxElement.ShowFloatingBlockPropertiesDialog();
        }

        public void ShowTabStopsPropertiesDialog()
        {
            RichTextBoxElement.ShowTabStopsPropertiesDialog();
        }

        public void ShowImageEditorDialog(string executeToolName)
        {
            RichTextBoxElement.ShowImageEditorDialog();
        }

        public void ShowStyleFormattingPropertiesDialog()
        {
            RichTextBoxElement.ShowStyleFormattingPropertiesDialog();
        }

        public void ShowStyleFormattingPropertiesDialog(StyleDefinition styleDefinition)
        {
            RichTextBoxElement.ShowStyleFormattingPropertiesDialog(styleDefinition);
        }

        public void ShowStyleFormattingPropertiesDialog(StyleFormattingPropertiesDialogSettings settings)
        {
            RichTextBoxElement.ShowStyleFormattingPropertiesDialog(settings);
        }

        public void ShowManageStylesDialog()
        {
            RichTextBoxElement.ShowManageStylesDialog();
        }

        public void ShowDefineNewListStyleDialog()
        {
            RichTextBoxElement.ShowDefineNewListStyleDialog();
        }

        public void ShowInsertCrossReferenceWindow()
        {
            RichTextBoxElement.ShowInsertCrossReferenceWindow();
        }

        public void ShowInsertTableOfContentsDialog()
        {
            RichTextBoxElement.ShowInsertTableOfContentsDialog();
        }

        /// <summary>
        /// The defaults are a null sourceName, insertFieldOnClose true and a null callback, all
        /// passed through unchanged.
        /// </summary>
        public void ShowAddNewBibliographicSourceDialog(string sourceName = null, bool insertFieldOnClose = true, Action<BibliographicSource> callBackOnClosed = null)
        {
            RichTextBoxElement.ShowAddNewBibliographicSourceDialog(sourceName, insertFieldOnClose, callBackOnClosed);
        }

        public void ShowSetNumberingValueDialog()
        {
            RichTextBoxElement.ShowSetNumberingValueDialog();
        }

        public void ShowManageBibliographicSourcesDialog()
        {
            RichTextBoxElement.ShowManageBibliographicSourcesDialog();
        }

        public void ShowInsertCaptionDialog()
        {
            RichTextBoxElement.ShowInsertCaptionDialog();
        }

        public void ShowWatermarkSettingsDialog()
        {
            RichTextBoxElement.ShowWatermarkSettingsDialog();
        }

        public void ShowNotesDialog()
        {
            RichTextBoxElement.ShowNotesDialog();
        }

        public void ShowCodeFormattingDialog()
        {
            RichTextBoxElement.ShowCodeFormattingDialog();
        }

        public void EditListStyleInDialog(ListStyle listStyle)
        {
            RichTextBoxElement.EditListStyleInDialog(listStyle);
        }

        public void ShowImageEditorDialog()
        {
            RichTextBoxElement.ShowImageEditorDialog();
        }

        public void ShowInsertDateTimeDialog()
        {
            RichTextBoxElement.ShowInsertDateTimeDialog();
        }

        public void ShowProtectDocumentDialog()
        {
            RichTextBoxElement.ShowProtectDocumentDialog();
        }

        public void ShowUnprotectDocumentDialog()
        {
            RichTextBoxElement.ShowUnprotectDocumentDialog();
        }

        public void ShowChangeEditingPermissionsDialog()
        {
            RichTextBoxElement.ShowChangeEditingPermissionsDialog();
        }

        /// <summary>
        /// Table methods without a table or row argument leave the target to the element. The
        /// overloads with an argument name their target explicitly.
        /// </summary>
        public void InsertTableRow()
        {
            RichTextBoxElement.InsertTableRow();
        }

        public void InsertTableRowAbove()
        {
            RichTextBoxElement.InsertTableRowAbove();
        }

        public void InsertTableRowBelow()
        {
            RichTextBoxElement.InsertTableRowBelow();
        }

        public void DeleteTableRow()
        {
            RichTextBoxElement.DeleteTableRow();
        }

        public void DeleteTableRow(TableRow row)
        {
            RichTextBoxElement.DeleteTableRow(row);
        }

        public void MergeTableCells()
        {
            RichTextBoxElement.MergeTableCells();
        }

        public void UnmergeTableCells()
        {
            RichTextBoxElement.UnmergeTableCells();
        }

        public void ChangeTablePreferredWidth(TableWidthUnit tableWidth)
        {
            RichTextBoxElement.ChangeTablePreferredWidth(tableWidth);
        }

        public void ChangeTableFlowDirection(UI.FlowDirection flowDirection)
        {
            RichTextBoxElement.ChangeTableFlowDirection(flowDirection);
        }

        public void ChangeTableIndent(double indent)
        {
            RichTextBoxElement.ChangeTableIndent(indent);
        }

        public void ChangeTableHorizontalAlignment(RadHorizontalAlignment alignment)
        {
            RichTextBoxElement.ChangeTableHorizontalAlignment(alignment);
        }

        public void ChangeTableRowHeight(TableRow tableRow, double height)
        {
            RichTextBoxElement.ChangeTableRowHeight(tableRow, height);
        }

        public void ChangeTableLayoutMode(Table table, TableLayoutMode tableLayoutMode)
        {
            RichTextBoxElement.ChangeTableLayoutMode(table, tableLayoutMode);
        }

        /// <summary>
        /// columnIndex and gridColumnIndex are forwarded without bounds checks.
        /// </summary>
        public void ResizeTableColumn(Table table, int columnIndex, double columnWidth)
        {
            RichTextBoxElement.ResizeTableColumn(table, columnIndex, columnWidth);
        }

        public void ChangeTableGridColumnWidth(Table table, int gridColumnIndex, TableWidthUnit width)
        {
            RichTextBoxElement.ChangeTableGridColumnWidth(table, gridColumnIndex, width);
        }

        public void ChangeTableCellBackground(UI.Color color)
        {
            RichTextBoxElement.ChangeTableCellBackground(color);
        }

        /// <summary>
        /// There are two ChangeTableCellBorders overloads: one takes a single Border, the other a
        /// full TableCellBorders.
        /// </summary>
        public void ChangeTableCellBorders(Border border)
        {
            RichTextBoxElement.ChangeTableCellBorders(border);
        }

        public void ChangeTableCellPadding(Telerik.WinForms.Documents.Layout.Padding padding)
        {
            RichTextBoxElement.ChangeTableCellPadding(padding);
        }

        public void ChangeTableCellBorders(TableCellBorders tableCellBorders)
        {
            RichTextBoxElement.ChangeTableCellBorders(tableCellBorders);
        }

        public void ChangeTableBorders(TableBorders borders)
        {
            RichTextBoxElement.ChangeTableBorders(borders);
        }

        public void ChangeTableDefaultCellPadding(Telerik.WinForms.Documents.Layout.Padding padding)
        {
            RichTextBoxElement.ChangeTableDefaultCellPadding(padding);
        }

        public void ChangeTableCellSpacing(double cellSpacing)
        {
            RichTextBoxElement.ChangeTableCellSpacing(cellSpacing);
        }

        public void ChangeTableCellContentAlignment(RadTextAlignment textAlignment, RadVerticalAlignment verticalAlignment)
        {
            RichTextBoxElement.ChangeTableCellContentAlignment(textAlignment, verticalAlignment);
        }

        public void ChangeTableCellHorizontalContentAlignment(RadTextAlignment textAlignment)
        {
            RichTextBoxElement.ChangeTableCellHorizontalContentAlignment(textAlignment);
        }

        public void ChangeTableCellVerticalContentAlignment(RadVerticalAlignment verticalAlignment)
        {
            RichTextBoxElement.ChangeTableCellVerticalContentAlignment(verticalAlignment);
        }

        public void ChangeTableLook(TableLook tableLook)
        {
            RichTextBoxElement.ChangeTableLook(tableLook);
        }

        public void InsertTableColumn()
        {
            RichTextBoxElement.InsertTableColumn();
        }

        public void InsertTableColumnToTheLeft()
        {
            RichTextBoxElement.InsertTableColumnToTheLeft();
        }

        public void InsertTableColumnToTheRight()
        {
            RichTextBoxElement.InsertTableColumnToTheRight();
        }

        public void DeleteTableColumn()
        {
            RichTextBoxElement.DeleteTableColumn();
        }

        /// <summary>
        /// rows and columns are passed through unchecked; the other overload inserts a prepared
        /// Table instead.
        /// </summary>
        public void InsertTable(int rows, int columns)
        {
            RichTextBoxElement.InsertTable(rows, columns);
        }

        public void InsertTable(Table table)
        {
            RichTextBoxElement.InsertTable(table);
        }

        public void DeleteTable()
        {
            RichTextBoxElement.DeleteTable();
        }

        public void DeleteTable(Table table)
        {
            RichTextBoxElement.DeleteTable(table);
        }

        /// <summary>
        /// Watermarks can be set from text, image, predefined or full settings; DisableWatermark
        /// takes no argument.
        /// </summary>
        public void SetWatermarkText(WatermarkTextSettings settings)
        {
            RichTextBoxElement.SetWatermarkText(settings);
        }

        public void SetWatermarkImage(WatermarkImageSettings settings)
        {
            RichTextBoxElement.SetWatermarkImage(settings);
        }

        public void DisableWatermark()
        {
            RichTextBoxElement.DisableWatermark();
        }

        public void SetWatermark(PredefinedWatermarkType predefinedType)
        {
            RichTextBoxElement.SetWatermark(predefinedType);
        }

        public void SetWatermark(DocumentWatermarkSettings watermarkSettings)
        {
            RichTextBoxElement.SetWatermark(watermarkSettings);
        }

        /// <summary>
        /// code and settings are handed over together. Deleting a block later requires its
        /// CodeAnnotationRangeStart.
        /// </summary>
        public void InsertCodeBlock(string code, CodeFormattingSettings settings)
        {
            RichTextBoxElement.InsertCodeBlock(code, settings);
        }

        public void DeleteCodeBlock(CodeAnnotationRangeStart rangeStart)
        {
            RichTextBoxElement.DeleteCodeBlock(rangeStart);
        }

        /// <summary>
        /// Revision navigation and acceptance act on the element, which is also what
        /// IsTrackChangesEnabled above reads and writes.
        /// </summary>
        public void GoToNextRevision()
        {
            RichTextBoxElement.GoToNextRevision();
        }

        public void GoToPreviousRevision()
        {
            RichTextBoxElement.GoToPreviousRevision();
        }

        public void AcceptRevision(Revision revision)
        {
            RichTextBoxElement.AcceptRevision(revision);
        }

        public void RejectRevision(Revision revision)
        {
            RichTextBoxElement.RejectRevision(revision);
        }

        public void AcceptAllRevisions()
        {
            RichTextBoxElement.AcceptAllRevisions();
        }

        public void RejectAllRevisions()
        {
            RichTextBoxElement.RejectAllRevisions();
        }

        /// <summary>
        /// Footnote and endnote insertion each has a parameterless form and one taking a prepared
        /// Note.
        /// </summary>
        public void InsertFootnote()
        {
            RichTextBoxElement.InsertFootnote();
        }

        public void InsertFootnote(Note footnote)
        {
            RichTextBoxElement.InsertFootnote(footnote);
        }

        public void InsertEndnote()
        {
            RichTextBoxElement.InsertEndnote();
        }

        public void InsertEndnote(Note endnote)
        {
            RichTextBoxElement.InsertEndnote(endnote);
        }

        public void SetSelectedNote(Note note)
        {
            RichTextBoxElement.SetSelectedNote(note);
        }

        public void GoToNextFootnote()
        {
            RichTextBoxElement.GoToNextFootnote();
        }

        public void GoToPreviousFootnote()
        {
            RichTextBoxElement.GoToPreviousFootnote();
        }

        public void GoToNextEndnote()
        {
            RichTextBoxElement.GoToNextEndnote();
        }

        public void GoToPreviousEndnote()
        {
            RichTextBoxElement.GoToPreviousEndnote();
        }

        /// <summary>
        /// Note numbering can be set per section or for the whole document. Both sets of methods
        /// use ListNumberingFormat, written with its full namespace.
        /// </summary>
        public void ChangeSectionFootnotesNumberingFormat(Telerik.WinForms.Documents.Lists.ListNumberingFormat listNumberingFormat)
        {
            RichTextBoxElement.ChangeSectionFootnotesNumberingFormat(listNumberingFormat);
        }

        public void ChangeSectionFootnotesFirstNumber(int firstNumber)
        {
            RichTextBoxElement.ChangeSectionFootnotesFirstNumber(firstNumber);
        }

        public void ChangeSectionFootnotesNumberingRestartType(NumberingRestartType numberingRestartType)
        {
            RichTextBoxElement.ChangeSectionFootnotesNumberingRestartType(numberingRestartType);
        }

        public void ChangeSectionEndnotesNumberingFormat(Telerik.WinForms.Documents.Lists.ListNumberingFormat listNumberingFormat)
        {
            RichTextBoxElement.ChangeSectionEndnotesNumberingFormat(listNumberingFormat);
        }

        public void ChangeSectionEndnotesFirstNumber(int firstNumber)
        {
            RichTextBoxElement.ChangeSectionEndnotesFirstNumber(firstNumber);
        }

        public void ChangeSectionEndnotesNumberingRestartType(NumberingRestartType numberingRestartType)
        {
            RichTextBoxElement.ChangeSectionEndnotesNumberingRestartType(numberingRestartType);
        }

        public void ChangeDocumentFootnotesNumberingFormat(Telerik.WinForms.Documents.Lists.ListNumberingFormat listNumberingFormat)
        {
            RichTextBoxElement.ChangeDocumentFootnotesNumberingFormat(listNumberingFormat);
        }

        public void ChangeDocumentFootnotesFirstNumber(int firstNumber)
        {
            RichTextBoxElement.ChangeDocumentFootnotesFirstNumber(firstNumber);
        }

        public void ChangeDocumentFootnotesNumberingRestartType(NumberingRestartType numberingRestartType)
        {
            RichTextBoxElement.ChangeDocumentFootnotesNumberingRestartType(numberingRestartType);
        }

        public void ChangeDocumentFootnotesPosition(FootnotesPosition footnotesPosition)
        {
            RichTextBoxElement.ChangeDocumentFootnotesPosition(footnotesPosition);
        }

        public void ChangeDocumentEndnotesNumberingFormat(Telerik.WinForms.Documents.Lists.ListNumberingFormat listNumberingFormat)
        {
            RichTextBoxElement.ChangeDocumentEndnotesNumberingFormat(listNumberingFormat);
        }

        public void ChangeDocumentEndnotesFirstNumber(int firstNumber)
        {
            RichTextBoxElement.ChangeDocumentEndnotesFirstNumber(firstNumber);
        }

        public void ChangeDocumentEndnotesNumberingRestartType(NumberingRestartType numberingRestartType)
        {
            RichTextBoxElement.ChangeDocumentEndnotesNumberingRestartType(numberingRestartType);
        }

        public void ChangeDocumentEndnotesPosition(EndnotesPosition endnotesPosition)
        {
            RichTextBoxElement.ChangeDocumentEndnotesPosition(endnotesPosition);
        }

        #region IPrintable Members

        /// <summary>
        /// Explicit IPrintable implementation: these members are reachable only through an
        /// IPrintable reference. Each casts the inner element to IPrintable, so the cast throws
        /// InvalidCastException if the element does not implement that interface.
        /// </summary>
        int IPrintable.BeginPrint(RadPrintDocument sender, PrintEventArgs args)
        {
            // The element's BeginPrint result is returned unchanged to the print document.
            return ((IPrintable)RichTextBoxElement).BeginPrint(sender, args);
        }

        bool IPrintable.EndPrint(RadPrintDocument sender, PrintEventArgs args)
        {
            return ((IPrintable)RichTextBoxElement).EndPrint(sender, args);
        }

        bool IPrintable.PrintPage(int pageNumber, RadPrintDocument sender, PrintPageEventArgs args)
        {
            return ((IPrintable)RichTextBoxElement).PrintPage(pageNumber, sender, args);
        }

        System.Windows.Forms.Form IPrintable.GetSettingsDialog(RadPrintDocument document)
        {
            // Returns the element's settings form as it is; the form is neither shown nor disposed
            // here.
            return ((IPrintable)RichTextBoxElement).GetSettingsDialog(document);
        }

        /// <summary>
        /// Prints the document without showing the printer settings.
        /// </summary>
        public virtual void Print()
        {
            // Print and PrintPreview are virtual, so a derived control can change how they print.
            // The IPrintable members above still print through the element directly.
            this.RichTextBoxElement.Print();
        }

        /// <summary>
        /// Prints the document.
        /// </summary>
        /// <param name="showPrinterSettings">Set to true if the printer settings should be shown.</param>
        public virtual void Print(bool showPrinterSettings)
        {
            this.RichTextBoxElement.Print(showPrinterSettings);
        }

        /// <summary>
        /// Prints the specified document.
        /// </summary>
        /// <param name="showPrinterSettings">Set to true if the printer settings should be shown.</param>
        /// <param name="document">The document to print.</param>
        public virtual void Print(bool showPrinterSettings, RadPrintDocument document)
        {
            this.RichTextBoxElement.Print(showPrinterSettings, document);
        }

        /// <summary>
        /// Prints preview.
        /// </summary>
        public virtual void PrintPreview()
        {
            // The preview overloads mirror Print: one leaves the print document to the element,
            // the other passes a caller-supplied RadPrintDocument.
            this.RichTextBoxElement.PrintPreview();
        }

        /// <summary>
        /// Prints preview.
        /// </summary>
        /// <param name="document">The document to print.</param>
        public virtual void PrintPreview(RadPrintDocument document)
        {
            this.RichTextBoxElement.PrintPreview(document);
        }
        #endregion
    }
}
