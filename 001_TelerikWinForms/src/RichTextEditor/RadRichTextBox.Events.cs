/*
 * Declares the rich text box's public and internal events and the methods that raise them. Each
 * raiser checks whether any handler is attached and, if so, invokes it, nearly always passing the
 * control itself as sender. A few raisers do more than forward: the static spell-check callback
 * refreshes layout and header/footer editors around the event, and the key-down raiser hides
 * selection markers first. ShouldExecuteUntrackableCommand combines the untrackable-command event
 * with an OK/Cancel prompt to decide whether a command that track changes cannot record may run.
 */
using System;
using System.Windows.Forms;

using Telerik.WinControls;
using Telerik.WinControls.Data;
using Telerik.WinControls.Elements;
using Telerik.WinControls.Design;
using Telerik.WinControls.UI;
using Telerik.WinControls.Themes;

using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI;

using DocumentModel = Telerik.WinForms.Documents.Model.RadDocument;
using Telerik.WinControls.RichTextEditor;
using System.ComponentModel.Design;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents;
using System.Windows.Forms.VisualStyles;
using System.ComponentModel.Composition;

namespace Telerik.WinForms.RichTextEditor
{
    /// <summary>
    /// Specifies the a control which displays and edits styled Rich Text Format content.
    /// </summary>
    public partial class RadRichTextBox : FrameworkElement, IDocumentEditorPresenterContainer, IDocumentEditor, ITextInputCommandsHandler, IPrintable
    {
        #region Events

        /// <summary>
        /// Occurs when an attempt to execute command returns execution fail.
        /// </summary>
        public event EventHandler<CommandErrorEventArgs> CommandError;

        /// <summary>
        /// Protected internal so command infrastructure in the same assembly can report failures;
        /// with no subscribers the call does nothing.
        /// </summary>
        protected internal virtual void OnCommandError(CommandErrorEventArgs args)
        {
            if (this.CommandError != null)
            {
                this.CommandError(this, args);
            }
        }

        /// <summary>
        /// Called before comment is shown.
        /// </summary>
        public event EventHandler<CommentShowingEventArgs> CommentShowing;

        protected virtual void OnCommentShowing(CommentShowingEventArgs e)
        {
            if (this.CommentShowing != null)
            {
                this.CommentShowing(this, e);
            }
        }

        /// <summary>
        /// Occurs before a new command is executed.
        /// </summary>
        public event EventHandler<CommandExecutingEventArgs> CommandExecuting;

        /// <summary>
        /// Handlers run before the command executes, so any state they set on the args is in place
        /// before the command proceeds.
        /// </summary>
        protected internal virtual void OnCommandExecuting(CommandExecutingEventArgs e)
        {
            if (this.CommandExecuting != null)
            {
                this.CommandExecuting(this, e);
            }
        }

        /// <summary>
        /// Occurs when new command is executed.
        /// </summary>
        public event EventHandler<CommandExecutedEventArgs> CommandExecuted;

        protected internal virtual void OnCommandExecuted(CommandExecutedEventArgs e)
        {
            if (this.CommandExecuted != null)
            {
                this.CommandExecuted(this, e);
            }
        }

        /// <summary>
        /// Occurs when a <see cref="FieldDocumentElement" /> with <see cref="FieldType.Hyperlink"/> type is clicked.
        /// </summary>
        public event EventHandler<HyperlinkClickedEventArgs> HyperlinkClicked;

        /// <summary>
        /// Unlike most raisers here, the caller's sender is forwarded unchanged rather than
        /// replaced by this control.
        /// </summary>
        protected virtual void OnHyperlinkClicked(object sender, HyperlinkClickedEventArgs eventArgs)
        {
            if (this.HyperlinkClicked != null)
            {
                this.HyperlinkClicked(sender, eventArgs);
            }
        }

        /// <summary>
        /// Occurs when <see cref="MergeFieldElement"/> should be converted to the string representation.
        /// </summary>
        public event EventHandler<MergeFieldToStringConvertingEventArgs> MergeFieldToStringConverting;

        /// <summary>
        /// Handlers always receive this control as sender, whatever sender argument the caller
        /// supplies.
        /// </summary>
        protected virtual void OnMergeFieldToStringConverting(object sender, MergeFieldToStringConvertingEventArgs e)
        {
            if (this.MergeFieldToStringConverting != null)
            {
                this.MergeFieldToStringConverting(this, e);
            }
        }

        /// <summary>
        /// Occurs when the value of the <see cref="IsReadOnly"/> property is changed.
        /// </summary>
        public event EventHandler IsReadOnlyChanged;
        protected virtual void OnIsReadOnlyChanged(EventArgs e)
        {
            if (this.IsReadOnlyChanged != null)
            {
                this.IsReadOnlyChanged(this, e);
            }
        }

        /// <summary>
        /// Occurs when printing start
        /// </summary>
        public event EventHandler PrintStarted;

        protected virtual void OnPrintStarted(EventArgs e)
        {
            if (this.PrintStarted != null)
            {
                this.PrintStarted(this, e);
            }
        }

        /// <summary>
        /// Occurs when printing completed.
        /// </summary>
        public event EventHandler<PrintCompletedEventArgs> PrintCompleted;

        protected virtual void OnPrintCompleted(PrintCompletedEventArgs e)
        {
            if (this.PrintCompleted != null)
            {
                this.PrintCompleted(this, e);
            }
        }

        /// <summary>
        /// Internal, so only code in the same assembly can subscribe to spell-checking changes.
        /// </summary>
        internal event EventHandler IsSpellCheckingEnabledChanged;
        /// <summary>
        /// Instance raiser, invoked by the static property callback below after the layout has been
        /// invalidated.
        /// </summary>
        private void OnIsSpellCheckingEnabledChanged(EventArgs e)
        {
            if (this.IsSpellCheckingEnabledChanged != null)
            {
                this.IsSpellCheckingEnabledChanged(this, e);
            }
        }
        /// <summary>
        /// Static property-changed callback; the cast assumes the owning object is a RadRichTextBox
        /// and throws InvalidCastException otherwise.
        /// </summary>
        private static void OnIsSpellCheckingEnabledChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox panel = (RadRichTextBox)o;

            // Layout is invalidated before handlers run, so subscribers see a control already
            // marked for re-layout; header/footer editors are synchronized only after the handlers
            // return.
            panel.InvalidateEditorLayout();
            panel.OnIsSpellCheckingEnabledChanged(EventArgs.Empty);
            panel.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        public event EventHandler IsInHeaderFooterEditModeChanged;
        /// <summary>
        /// Private and non-virtual, so derived controls can subscribe to the event but cannot
        /// override how it is raised.
        /// </summary>
        private void OnIsInHeaderFooterEditModeChanged(EventArgs e)
        {
            if (this.IsInHeaderFooterEditModeChanged != null)
            {
                this.IsInHeaderFooterEditModeChanged(this, e);
            }
        }

        /// <summary>
        /// Occurs when HTTP or HTTPS stream should be resolved to a local stream.
        /// </summary>
        public event EventHandler<StreamFromUriResolvingEventArgs> StreamFromUriResolving;
        /// <summary>
        /// Handlers get a chance to supply a local stream for an HTTP or HTTPS address through the
        /// args before loading continues.
        /// </summary>
        protected virtual void OnStreamFromUriResolving(StreamFromUriResolvingEventArgs e)
        {
            if (this.StreamFromUriResolving != null)
            {
                this.StreamFromUriResolving(this, e);
            }
        }

        /// <summary>
        /// Internal counterpart of the merge field highlight setting, raised through the private
        /// method below.
        /// </summary>
        internal event EventHandler ShowMergeFieldsHighlightChanged;
        private void OnShowMergeFieldsHighlightChanged(EventArgs e)
        {
            if (this.ShowMergeFieldsHighlightChanged != null)
            {
                this.ShowMergeFieldsHighlightChanged(this, e);
            }
        }

        /// <summary>
        /// Occurs when <see cref="DocumentEditor.ActiveEditor"/> is changed.
        /// </summary>
        public event EventHandler<ActiveDocumentEditorChangedEventArgs> ActiveDocumentEditorChanged;

        /// <summary>
        /// Private and non-virtual; derived classes observe active editor switches only by
        /// subscribing.
        /// </summary>
        private void OnActiveDocumentEditorChanged(ActiveDocumentEditorChangedEventArgs e)
        {
            if(this.ActiveDocumentEditorChanged != null)
            {
                this.ActiveDocumentEditorChanged(this, e);
            }
        }

        public event PreviewEditorKeyEventHandler PreviewEditorKeyDown;

        /// <summary>
        /// Selection markers are hidden on every key press, even when no handler is attached, so
        /// this base call must be kept by overrides that want that behavior.
        /// </summary>
        protected virtual void OnPreviewEditorKeyDown(PreviewEditorKeyEventArgs e)
        {
            this.HideSelectionMarkers();
            if (PreviewEditorKeyDown != null)
            {
                this.PreviewEditorKeyDown(this, e);
            }
        }

        /// <summary>
        /// In track changes mode when an untrackable command such as <see cref="RadRichTextBox.SplitMergedCells()"/>
        /// running this event is raised.
        /// </summary>
        public event EventHandler<UntrackableCommandExecutingEventArgs> UntrackableCommandExecuting;

        /// <summary>
        /// Raised only from ShouldExecuteUntrackableCommand, and only while track changes is
        /// enabled.
        /// </summary>
        protected internal virtual void OnUntrackableCommandExecuting(UntrackableCommandExecutingEventArgs e)
        {
            if (this.UntrackableCommandExecuting != null)
            {
                this.UntrackableCommandExecuting(this, e);
            }
        }

        /// <summary>
        /// Returns whether a command that track changes cannot record should run; the description
        /// is passed to handlers through the event args.
        /// </summary>
        private bool ShouldExecuteUntrackableCommand(string description)
        {
            // With track changes off nothing needs confirming, so the event is not raised and no
            // prompt appears.
            if (!this.IsTrackChangesEnabled)
            {
                return true;
            }

            var e = new UntrackableCommandExecutingEventArgs(description);
            this.OnUntrackableCommandExecuting(e);

            // A handler that sets Handled takes over the decision: its ShouldContinue value is
            // returned and no message box is shown.
            if (!e.Handled)
            {
                var notTrackAbleMessage = LocalizationManager.GetString("Documents_TrackChanges_UntrackableChange");
                // Any result other than OK, including closing the box, cancels the command;
                // choosing OK leaves ShouldContinue as the args and handlers left it.
                if (RadMessageBox.Show(notTrackAbleMessage, LocalizationManager.GetString("Documents_TrackChanges_UntrackableChangeTitle"), MessageBoxButtons.OKCancel) != DialogResult.OK)
                {
                    e.ShouldContinue = false;
                }
            }

            // Example: track changes on, no handler marks Handled, user presses Cancel, so false
            // is returned and the caller should skip the command.
            return e.ShouldContinue;
        }
		#endregion

		/// <summary>
		/// Internal event for clicks on footnote or endnote references, carrying the mouse button
		/// args of the click.
		/// </summary>
		internal event EventHandler<MouseButtonEventArgs> NoteReferenceClicked;
		protected virtual void OnNoteReferenceClicked(MouseButtonEventArgs args)
		{
			if (this.NoteReferenceClicked != null)
			{
				this.NoteReferenceClicked(this, args);
			}
		}

		/// <summary>
		/// Public event whose args describe the initialized provider UI layer; subscribers attach
		/// as with the other events here.
		/// </summary>
		public event EventHandler<ProviderUILayerInitilizedEventArgs> ProviderUILayerInitialized;
    }
}
