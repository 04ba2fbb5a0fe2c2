/*
 * Common base for the editor's commands, implementing ICommand on a RadRichTextBox. CanExecute
 * runs a fixed chain of checks (editor present, Enabled, cached permission result, read-only mode,
 * header/footer mode, selected comment, selected note) and only then asks the subclass through
 * CanExecuteOverride. Execute raises the editor's executing event, which can cancel, runs
 * ExecuteOverride, optionally focuses the active editor and raises the executed event; any
 * exception is reported as a command error instead of propagating. Editor events and context
 * listeners keep the cached permission result and the subclasses' style-tracking hooks up to date.
 */
using System;
using System.Windows.Input;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public abstract class RichTextBoxCommandBase : ICommand
    {
        #region Fields

        private RadRichTextBox associatedRichTextBox;
        /// <summary>
        /// Cached PermissionChecker result; it is refreshed by UpdateCanExecute on selection, caret
        /// and protection changes, not on each CanExecute call.
        /// </summary>
        private bool canExecuteRespectingRanges;
        /// <summary>
        /// Kept in a field so the listener lives as long as the command.
        /// </summary>
        private readonly DocumentContextListener contextListener;
        private bool enabled;

        #endregion

        #region Constructor

        public RichTextBoxCommandBase(RadRichTextBox editor)
        {
            this.Enabled = true;
            // The setter attaches the editor's event handlers. Its CanExecute calls see the cached
            // permission flag still false, so both return false and no change event fires during
            // construction.
            this.AssociatedRichTextBox = editor;
            // Must come after the editor is set, because the check reads the editor's document and
            // a null editor throws here. The virtual properties it reads are evaluated before any
            // subclass constructor body runs.
            this.canExecuteRespectingRanges = this.CanExecuteRespectingRanges();

            // Only commands that may always run in protected documents skip the subscription;
            // every other command re-checks permissions when protection changes.
            if (this.CanExecuteBehaviorInProtectedDocument != CanExecuteBehaviorInProtectedDocument.Always)
            {
                this.AssociatedRichTextBox.ProtectionStateChanged += this.radRichTextBox_ProtectionStateChanged;
            }

            // Selection and caret moves re-run the permission check through UpdateCanExecute.
            this.contextListener = new SelectionAndPositionContextListener(editor, this.UpdateCanExecute);
        }

        #endregion

        #region Events

        public event EventHandler CanExecuteChanged;

        #endregion

        #region Properties

        public RadRichTextBox AssociatedRichTextBox
        {
            get
            {
                return this.associatedRichTextBox;
            }
            private set
            {
                if (this.associatedRichTextBox != value)
                {
                    // CanExecute is sampled before and after the switch, so listeners hear only
                    // about a real change.
                    bool oldCanExecute = this.CanExecute(null);

                    // The old editor is detached first so it stops calling this command's
                    // handlers.
                    if (this.associatedRichTextBox != null)
                    {
                        this.DetachFromEvents(this.associatedRichTextBox);
                    }

                    this.associatedRichTextBox = value;

                    if (this.associatedRichTextBox != null)
                    {
                        this.AttachToEvents(this.associatedRichTextBox);
                    }

                    bool newCanExecute = this.CanExecute(null);

                    if (oldCanExecute != newCanExecute)
                    {
                        this.OnCanExecuteChanged();
                    }
                }
            }
        }

        protected virtual bool CanExecuteInReadOnlyMode
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// When false, the permission check is told that read-only ranges block the command (the
        /// flag is passed negated).
        /// </summary>
        protected virtual bool CanExecuteInReadOnlyRange
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Forwarded to PermissionChecker as its last argument.
        /// </summary>
        protected virtual bool IsDeletingCommand
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Read in the constructor; only Always skips the protection-changed subscription.
        /// </summary>
        protected virtual CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
            get
            {
                return CanExecuteBehaviorInProtectedDocument.InPermissionRange;
            }
        }

        /// <summary>
        /// Execute(object) uses this to decide whether to focus the active editor after running.
        /// </summary>
        protected virtual bool ShouldFocusCaretAfterExecute
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// The default allows notes only. CanExecute blocks the command in header/footer edit mode
        /// or while a comment is selected unless the flags include HeaderFooter or Comment; for
        /// example, Note | HeaderFooter passes in header/footer mode.
        /// </summary>
        protected virtual CommandTargets SupportedTargets
        {
            get
            {
                return CommandTargets.Note;
            }
        }

        public bool Enabled
        {
            get
            {
                return this.enabled;
            }
            set
            {
                // An event is raised only on a real change, so setting the same value twice
                // notifies once.
                if (this.enabled != value)
                {
                    this.enabled = value;
                    this.OnCanExecuteChanged();
                }
            }
        }

        #endregion

        #region Methods

        protected abstract void ExecuteOverride(object parameter);

        public bool CanExecute(object parameter)
        {
            if (this.AssociatedRichTextBox == null)
            {
                return false;
            }

            if (!this.Enabled)
            {
                return false;
            }

            // The cached value is used as is; it is not recomputed here.
            if (!this.canExecuteRespectingRanges)
            {
                return false;
            }

            if (this.AssociatedRichTextBox.IsReadOnly && !this.CanExecuteInReadOnlyMode)
            {
                return false;
            }

            if (this.AssociatedRichTextBox.IsInHeaderFooterEditMode && !this.SupportedTargets.HasFlag(CommandTargets.HeaderFooter))
            {
                return false;
            }

            if (this.AssociatedRichTextBox.SelectedComment != null && !this.SupportedTargets.HasFlag(CommandTargets.Comment))
            {
                return false;
            }

            if (this.AssociatedRichTextBox.SelectedNote != null && !this.SupportedTargets.HasFlag(CommandTargets.Note))
            {
                return false;
            }

            // The subclass is asked last, only after every shared check has passed.
            return this.CanExecuteOverride(parameter);
        }

        protected virtual bool CanExecuteOverride(object parameter)
        {
            return true;
        }

        public void Execute()
        {
            this.Execute((object)null);
        }

        public void Execute(object parameter)
        {
            this.Execute(parameter, this.ShouldFocusCaretAfterExecute);
        }

        /// <summary>
        /// CanExecute is not consulted here; callers that need the checks must call it first.
        /// </summary>
        public void Execute(object parameter, bool focusCaret)
        {
            try
            {
                CommandExecutingEventArgs executingArgs = new CommandExecutingEventArgs(this, parameter);
                this.AssociatedRichTextBox.OnCommandExecuting(executingArgs);

                // A handler that sets Cancel stops the run: neither ExecuteOverride nor the
                // executed event happens.
                if (executingArgs.Cancel)
                {
                    return;
                }

                this.ExecuteOverride(parameter);

                if (focusCaret)
                {
                    this.AssociatedRichTextBox.ActiveEditor.Focus();
                }

                // Reached only when nothing above threw.
                this.AssociatedRichTextBox.OnCommandExecuted(new CommandExecutedEventArgs(this, parameter));
            }
            catch (Exception ex)
            {
                // Exceptions from the executing handlers, ExecuteOverride, focusing or the
                // executed handlers are reported through OnCommandError and not rethrown.
                CommandErrorEventArgs errorArgs = new CommandErrorEventArgs(ex);
                this.AssociatedRichTextBox.OnCommandError(errorArgs);
            }
        }

        /// <summary>
        /// Hook for span-style tracking; the base runs it on span and paragraph style changes at
        /// the caret and does nothing itself.
        /// </summary>
        protected virtual void UpdateSpanStyle()
        {
        }

        /// <summary>
        /// Hook for section-style tracking, run on active editor and presentation changes; empty
        /// here.
        /// </summary>
        protected virtual void UpdateSectionStyle()
        {
        }

        protected Paragraph GetCurrentParagraphStyle()
        {
            // With no editor attached, a new default Paragraph is returned so callers get an
            // object rather than null in that case.
            if (this.AssociatedRichTextBox == null)
            {
                return new Paragraph();
            }

            return this.AssociatedRichTextBox.CurrentParagraphStyle;
        }

        protected Span GetCurrentSpanStyle()
        {
            if (this.AssociatedRichTextBox == null)
            {
                return new Span();
            }

            return this.AssociatedRichTextBox.CurrentSpanStyle;
        }

        protected Section GetCurrentSectionStyle()
        {
            Section section = null;

            if (this.AssociatedRichTextBox != null)
            {
                section = this.AssociatedRichTextBox.GetCurrentSection();
            }

            // The fallback also covers an attached editor that has no current section.
            return section ?? new Section();
        }

        protected void OnCanExecuteChanged()
        {
            if (this.CanExecuteChanged != null)
            {
                this.CanExecuteChanged(this, EventArgs.Empty);
            }
        }

        private bool CanExecuteRespectingRanges()
        {
            // Arguments in order: the document, the protected-document behavior, whether read-only
            // ranges block the command, a constant true, and the deleting flag.
            return PermissionChecker.CanExecuteRespectingRanges(this.associatedRichTextBox.Document, this.CanExecuteBehaviorInProtectedDocument, !this.CanExecuteInReadOnlyRange, true, this.IsDeletingCommand);
        }

        private void UpdateCanExecute()
        {
            bool newValue = this.CanExecuteRespectingRanges();
            bool changed = this.canExecuteRespectingRanges != newValue;
            // The cache is updated before raising, so handlers that call CanExecute see the new
            // value.
            this.canExecuteRespectingRanges = newValue;

            if (changed)
            {
                this.OnCanExecuteChanged();
            }
        }

        private void AttachToEvents(RadRichTextBox radRichTextBox)
        {
            radRichTextBox.CurrentSpanStyleChanged += this.radRichTextBox_CurrentSpanStyleChanged;
            radRichTextBox.CurrentParagraphStyleChanged += this.radRichTextBox_CurrentParagraphStyleChanged;
            radRichTextBox.IsReadOnlyChanged += this.radRichTextBox_IsReadOnlyChanged;
            radRichTextBox.ActiveDocumentEditorChanged += this.radRichTextBox_ActiveDocumentEditorChanged;
            radRichTextBox.DocumentPresentationChanged += this.radRichTextBox_DocumentPresentationChanged;
        }

        /// <summary>
        /// Mirrors AttachToEvents, so switching editors leaves none of these handlers on the old
        /// one.
        /// </summary>
        private void DetachFromEvents(RadRichTextBox radRichTextBox)
        {
            radRichTextBox.CurrentSpanStyleChanged -= this.radRichTextBox_CurrentSpanStyleChanged;
            radRichTextBox.CurrentParagraphStyleChanged -= this.radRichTextBox_CurrentParagraphStyleChanged;
            radRichTextBox.IsReadOnlyChanged -= this.radRichTextBox_IsReadOnlyChanged;
            radRichTextBox.DocumentPresentationChanged -= this.radRichTextBox_DocumentPresentationChanged;
            radRichTextBox.ActiveDocumentEditorChanged -= this.radRichTextBox_ActiveDocumentEditorChanged;
        }

        #endregion

        #region Event Handlers

        private void radRichTextBox_CurrentSpanStyleChanged(object sender, EventArgs e)
        {
            // The hook is skipped when the caret has no inline box.
            if (this.associatedRichTextBox.Document.CaretPosition.GetCurrentInlineBox() != null)
            {
                this.UpdateSpanStyle();
            }
        }

        private void radRichTextBox_CurrentParagraphStyleChanged(object sender, EventArgs e)
        {
            if (this.associatedRichTextBox.Document.CaretPosition.GetCurrentParagraphBox() != null)
            {
                // Calls UpdateSpanStyle, not a paragraph hook, so span-tracking subclasses also
                // refresh when the paragraph style changes.
                this.UpdateSpanStyle();
            }
        }

        private void radRichTextBox_IsReadOnlyChanged(object sender, EventArgs e)
        {
            // Commands allowed in read-only mode are unaffected by the switch, so they don't
            // notify.
            if (!this.CanExecuteInReadOnlyMode)
            {
                this.OnCanExecuteChanged();
            }
        }

        private void radRichTextBox_ActiveDocumentEditorChanged(object sender, ActiveDocumentEditorChangedEventArgs e)
        {
            this.UpdateSectionStyle();

            // Commands whose target set is exactly Note don't notify here; every other target set
            // raises CanExecuteChanged.
            if (this.SupportedTargets != CommandTargets.Note)
            {
                this.OnCanExecuteChanged();
            }
        }

        private void radRichTextBox_DocumentPresentationChanged(object sender, EventArgs e)
        {
            // The section hook runs only when the caret has a section box.
            if (this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentSectionBox() != null)
            {
                this.UpdateSectionStyle();
            }
        }

        private void radRichTextBox_ProtectionStateChanged(object sender, EventArgs e)
        {
            // A protection change re-runs the cached permission check and notifies if the result
            // flipped.
            this.UpdateCanExecute();
        }

        #endregion
    }
}
