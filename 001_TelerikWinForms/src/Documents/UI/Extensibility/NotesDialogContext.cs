/*
 * Collects footnote and endnote edits from the notes dialog as deferred actions and then replays
 * them as one undoable step. Each Add method builds its command context right away against the
 * document read at construction, and stores a closure in pendingActions. Nothing touches the
 * document until ExecuteCommands runs the list in the order it was filled, inside a single undo
 * group. After that the context refuses to run again. DocumentEditor is exposed for immediate
 * edits on the same document outside the queue, and SelectInsertedNote forwards to the rich text
 * box.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using static Telerik.WinForms.Documents.Commands.DocumentCommands;
using Telerik.WinForms.Documents.Commands.Styles.Documents;
using Telerik.WinForms.Documents.Commands.Styles.Sections;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.UI.Extensibility
{
    /// <summary>
    /// Wraps one RadRichTextBox, its document and an editor over that document. An instance serves
    /// a single batch of queued note edits, because ExecuteCommands can succeed only once.
    /// </summary>
    public class NotesDialogContext
    {
        /// <summary>
        /// Picks whether a numbering setting is queued as a document-level command or a
        /// section-level command. An ApplyType outside these two members makes the Add methods
        /// queue nothing.
        /// </summary>
        public enum ApplyType
        {
            WholeDocument,
            CurrentSections
        }

        /// <summary>
        /// Created once in the constructor over Document, so its edits target the document that was
        /// current when the context was made, even if the rich text box later holds another.
        /// </summary>
        private readonly RadDocumentEditor documentEditor;

        public RadDocumentEditor DocumentEditor
        {
            get
            {
                return this.documentEditor;
            }
        }


        public RadRichTextBox RichTextBox { get; private set; }

        /// <summary>
        /// Read once from the editor at construction. Every queued context and the undo group use
        /// this same instance.
        /// </summary>
        public RadDocument Document { get; private set; }

        /// <summary>
        /// Queued edits in the order they were added. Each closure already holds its command
        /// context, so the values applied are fixed when the Add method is called, not when the
        /// queue runs.
        /// </summary>
        private readonly List<Action> pendingActions = new List<Action>();
        /// <summary>
        /// Set only after every queued action has returned. It keeps the queue from being replayed.
        /// </summary>
        private bool hasExecutedActions;


        /// <summary>
        /// The editor must be non-null, since its Document is read immediately.
        /// </summary>
        public NotesDialogContext(RadRichTextBox editor)
        {
            this.RichTextBox = editor;
            this.Document = editor.Document;
            this.documentEditor = new RadDocumentEditor(this.Document);
        }

        public void SelectInsertedNote()
        {
            this.RichTextBox.SelectInsertedNote();
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void AddInsertFootnoteCommand(Note footnote, FontFamily fontFamily = null) {
            // Only queues the insertion. The footnote reaches the document through the editor when
            // ExecuteCommands runs.
            this.pendingActions.Add(() => this.documentEditor.InsertFootnote(footnote));
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void AddInsertEndnoteCommand(Note endnote, FontFamily fontFamily = null) {
            // Queued like footnotes, and inserted through the editor's endnote method at execution
            // time.
            this.pendingActions.Add(() => this.documentEditor.InsertEndnote(endnote));
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void AddChangeFootnotesPositionCommand(FootnotesPosition footnotesPosition)
        {
            // The context captures the enum value now, so a caller changing its own variable
            // afterwards does not change what is applied.
            ChangeDocumentStylePropertyCommandContext<FootnotesPosition> context = new ChangeDocumentStylePropertyCommandContext<FootnotesPosition>(this.Document, footnotesPosition);
            this.pendingActions.Add(() => ChangeDocumentFootnotesPosition.Execute(context));
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void AddChangeEndnotesPositionCommand(EndnotesPosition endnotesPosition)
        {
            ChangeDocumentStylePropertyCommandContext<EndnotesPosition> context = new ChangeDocumentStylePropertyCommandContext<EndnotesPosition>(this.Document, endnotesPosition);
            this.pendingActions.Add(() => ChangeDocumentEndnotesPosition.Execute(context));
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void AddFootnotesFirstNumberCommand(int firstNumber, ApplyType applyType)
        {
            // For example, firstNumber 5 with WholeDocument queues
            // ChangeDocumentFootnotesFirstNumber carrying 5. CurrentSections queues the section
            // command instead, whose context is also built from Document.
            if (applyType == ApplyType.WholeDocument)
            {
                ChangeDocumentStylePropertyCommandContext<int> context = new ChangeDocumentStylePropertyCommandContext<int>(this.Document, firstNumber);
                this.pendingActions.Add(() => ChangeDocumentFootnotesFirstNumber.Execute(context));
            }
            else if (applyType == ApplyType.CurrentSections)
            {
                ChangeSectionStylePropertyCommandContext<int> context = new ChangeSectionStylePropertyCommandContext<int>(this.Document, firstNumber);
                this.pendingActions.Add(() => ChangeSectionFootnotesFirstNumber.Execute(context));
            }
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void AddFootnotesNumberingFormatCommand(ListNumberingFormat listNumberingFormat, ApplyType applyType)
        {
            // The same two-way choice as the first-number setting, here carrying a numbering
            // format. A third value queues nothing.
            if (applyType == ApplyType.WholeDocument)
            {
                ChangeDocumentStylePropertyCommandContext<ListNumberingFormat> context = new ChangeDocumentStylePropertyCommandContext<ListNumberingFormat>(this.Document, listNumberingFormat);
                this.pendingActions.Add(() => ChangeDocumentFootnotesNumberingFormat.Execute(context));
            }
            else if (applyType == ApplyType.CurrentSections)
            {
                ChangeSectionStylePropertyCommandContext<ListNumberingFormat> context = new ChangeSectionStylePropertyCommandContext<ListNumberingFormat>(this.Document, listNumberingFormat);
                this.pendingActions.Add(() => ChangeSectionFootnotesNumberingFormat.Execute(context));
            }
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void AddFootnotesNumberingRestartTypeCommand(NumberingRestartType numberingRestartType, ApplyType applyType)
        {
            // Restart type follows the same pattern. Only the command type and context class
            // differ between the two branches.
            if (applyType == ApplyType.WholeDocument)
            {
                ChangeDocumentStylePropertyCommandContext<NumberingRestartType> context = new ChangeDocumentStylePropertyCommandContext<NumberingRestartType>(this.Document, numberingRestartType);
                this.pendingActions.Add(() => ChangeDocumentFootnotesNumberingRestartType.Execute(context));
            }
            else if (applyType == ApplyType.CurrentSections)
            {
                ChangeSectionStylePropertyCommandContext<NumberingRestartType> context = new ChangeSectionStylePropertyCommandContext<NumberingRestartType>(this.Document, numberingRestartType);
                this.pendingActions.Add(() => ChangeSectionFootnotesNumberingRestartType.Execute(context));
            }
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void AddEndnotesFirstNumberCommand(int firstNumber, ApplyType applyType)
        {
            // Endnote counterpart of the footnote first-number method, with identical branching on
            // ApplyType.
            if (applyType == ApplyType.WholeDocument)
            {
                ChangeDocumentStylePropertyCommandContext<int> context = new ChangeDocumentStylePropertyCommandContext<int>(this.Document, firstNumber);
                this.pendingActions.Add(() => ChangeDocumentEndnotesFirstNumber.Execute(context));
            }
            else if (applyType == ApplyType.CurrentSections)
            {
                ChangeSectionStylePropertyCommandContext<int> context = new ChangeSectionStylePropertyCommandContext<int>(this.Document, firstNumber);
                this.pendingActions.Add(() => ChangeSectionEndnotesFirstNumber.Execute(context));
            }
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void AddEndnotesNumberingFormatCommand(ListNumberingFormat listNumberingFormat, ApplyType applyType)
        {
            // Endnote numbering format, queued as a document or section command depending on
            // applyType.
            if (applyType == ApplyType.WholeDocument)
            {
                ChangeDocumentStylePropertyCommandContext<ListNumberingFormat> context = new ChangeDocumentStylePropertyCommandContext<ListNumberingFormat>(this.Document, listNumberingFormat);
                this.pendingActions.Add(() => ChangeDocumentEndnotesNumberingFormat.Execute(context));
            }
            else if (applyType == ApplyType.CurrentSections)
            {
                ChangeSectionStylePropertyCommandContext<ListNumberingFormat> context = new ChangeSectionStylePropertyCommandContext<ListNumberingFormat>(this.Document, listNumberingFormat);
                this.pendingActions.Add(() => ChangeSectionEndnotesNumberingFormat.Execute(context));
            }
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void AddEndnotesNumberingRestartTypeCommand(NumberingRestartType numberingRestartType, ApplyType applyType)
        {
            // Endnote restart type, queued the same way as the footnote restart type.
            if (applyType == ApplyType.WholeDocument)
            {
                ChangeDocumentStylePropertyCommandContext<NumberingRestartType> context = new ChangeDocumentStylePropertyCommandContext<NumberingRestartType>(this.Document, numberingRestartType);
                this.pendingActions.Add(() => ChangeDocumentEndnotesNumberingRestartType.Execute(context));
            }
            else if (applyType == ApplyType.CurrentSections)
            {
                ChangeSectionStylePropertyCommandContext<NumberingRestartType> context = new ChangeSectionStylePropertyCommandContext<NumberingRestartType>(this.Document, numberingRestartType);
                this.pendingActions.Add(() => ChangeSectionEndnotesNumberingRestartType.Execute(context));
            }
        }

        [Obsolete("Use DocumentEditor methods instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public void ExecuteCommands()
        {
            // A second call throws instead of replaying, because the queue is never cleared and
            // replaying would apply every queued action again.
            if (!this.hasExecutedActions)
            {
                // All actions share one undo group named with the localized footnote command
                // string, so a single undo reverts the whole batch.
                using (UndoGroupScope undoGroupScope = new UndoGroupScope(this.Document, LocalizationManager.GetString("Documents_Commands_FootnoteCommand_Name")))
                {
                    // Actions run in queue order, so settings and inserts take effect in the
                    // sequence the dialog added them.
                    foreach (Action executeCommandAction in this.pendingActions)
                    {
                        executeCommandAction();
                    }
                }
                // Set after the using block, so an exception from an action leaves the flag false.
                this.hasExecutedActions = true;
            }
            else
            {
                throw new InvalidOperationException("Commands already executed.");
            }
        }
    }
}
