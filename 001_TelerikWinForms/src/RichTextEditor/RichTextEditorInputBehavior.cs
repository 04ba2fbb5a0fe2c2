/*
 * Translates WinForms key events into commands on a rich text editor. ProcessKeyDown sends
 * navigation and editing keys to per-key virtual handlers and all others to ProcessKeyDownCore,
 * which maps Ctrl and Ctrl+Alt shortcuts to formatting, clipboard, undo, dialog and symbol
 * commands. ProcessKeyPress types ordinary characters through InsertText, which hands them to the
 * caret text input handler of the active presenter; InsertIMEText does the same for IME
 * composition text. The ctrlAltSymbol field links the two events: key down clears and may set it,
 * and the following key press reads it. Most handlers that change the document do nothing while it
 * is read-only.
 */
using System.Linq;
using System.Windows.Forms;

using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.RichTextEditor
{
    /// <summary>
    /// Every Process and Perform method is virtual, so a subclass can change a single key or
    /// shortcut by overriding its handler while keeping the dispatch in ProcessKeyDown and
    /// ProcessKeyDownCore.
    /// </summary>
    public class RichTextEditorInputBehavior
    {
        /// <summary>
        /// The box given to the constructor. The presenter lookups in key down and key up and the
        /// delayed refresh in ProcessBackKey use this field directly, while every command goes
        /// through the RichTextBox property instead.
        /// </summary>
        private RadRichTextBox richTextBox;

        // The symbol a Ctrl+Alt shortcut inserted on the last key down; see ProcessKeyPress.
        private string ctrlAltSymbol;

        public RichTextEditorInputBehavior(RadRichTextBox richTextBox)
        {
            this.richTextBox = richTextBox;
        }
        
        /// <summary>
        /// Returns the active editor of the wrapped box rather than the box itself, so commands,
        /// read-only checks and text insertion act on whichever editor is active when the key
        /// arrives.
        /// </summary>
        public RadRichTextBox RichTextBox
        {
            get
            {
                return this.richTextBox.ActiveEditor;
            }
        }

        /// <summary>
        /// Entry point for key down. The handler is chosen by KeyCode alone, and each handler reads
        /// the Control, Shift and Alt flags itself.
        /// </summary>
        public virtual void ProcessKeyDown(KeyEventArgs e)
        {
            // Cleared on every key down so that a symbol remembered from an earlier Ctrl+Alt
            // shortcut cannot block a later keystroke that produces the same character.
            this.ctrlAltSymbol = null;
            // Only presenters derived from DocumentPresenterBase get the Ctrl cursor update; for
            // any other presenter this step is skipped. ProcessKeyUp repeats it, so the cursor is
            // refreshed when Ctrl is released as well as when it is pressed.
            DocumentPresenterBase documentPresenter = this.richTextBox.ActiveEditorPresenter as DocumentPresenterBase;
            if (documentPresenter != null)
            {
                documentPresenter.UpdateCursorOnCtrlKey();
            }
            
            // Runs before dispatch, so any key down, plain navigation included, hides the mini
            // toolbars.
            this.RichTextBox.MiniToolBarManager.HideMiniToolBars();

            switch (e.KeyCode)
            {
                case Keys.Enter:
                    this.ProcessEnterKey(e);
                    break;
                case Keys.Escape:
                    this.ProcessEscapeKey(e);
                    break;
                case Keys.Back:
                    this.ProcessBackKey(e);
                    break;
                case Keys.Tab:
                    this.ProcessTabKey(e);
                    break;
                case Keys.PageUp:
                    this.ProcessPageUpKey(e);
                    break;
                case Keys.PageDown:
                    this.ProcessPageDownKey(e);
                    break;
                case Keys.End:
                    this.ProcessEndKey(e);
                    break;
                case Keys.Home:
                    this.ProcessHomeKey(e);
                    break;
                case Keys.Left:
                    this.ProcessLeftKey(e);
                    break;
                case Keys.Up:
                    this.ProcessUpKey(e);
                    break;
                case Keys.Right:
                    this.ProcessRightKey(e);
                    break;
                case Keys.Down:
                    this.ProcessDownKey(e);
                    break;
                case Keys.Delete:
                    this.ProcessDeleteKey(e);
                    break;
                // Keys without a dedicated handler land here; ProcessKeyDownCore ignores them
                // unless Ctrl is held.
                default:
                    this.ProcessKeyDownCore(e);
                    break;
            }
        }

        /// <summary>
        /// The caret movement handlers build a fresh MoveCaretCommand for each key and skip the
        /// read-only check, so navigation still works in a read-only editor.
        /// </summary>
        protected virtual void ProcessPageUpKey(KeyEventArgs e)
        {
            MoveCaretCommand command = new MoveCaretCommand(this.RichTextBox);
            command.Execute(MoveCaretDirections.PageUp);
        }
        
        protected virtual void ProcessPageDownKey(KeyEventArgs e)
        {
            MoveCaretCommand command = new MoveCaretCommand(this.RichTextBox);
            command.Execute(MoveCaretDirections.PageDown);
        }
        
        /// <summary>
        /// Runs the same DeleteCommand as ProcessBackKey, but passes false where Backspace passes
        /// true, and schedules no delayed refresh.
        /// </summary>
        protected virtual void ProcessDeleteKey(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            DeleteCommand command = new DeleteCommand(this.RichTextBox);
            command.Execute(false);
        }

        /// <summary>
        /// Ctrl picks the document-wide target; without it the Home direction is used.
        /// ProcessEndKey mirrors this with DocumentEnd and End.
        /// </summary>
        protected virtual void ProcessHomeKey(KeyEventArgs e)
        {
            MoveCaretCommand moveCaretCommand = new MoveCaretCommand(this.RichTextBox);
            if (e.Control)
            {
                moveCaretCommand.Execute(MoveCaretDirections.DocumentStart);
            }
            else
            {
                moveCaretCommand.Execute(MoveCaretDirections.Home);
            }
        }

        protected virtual void ProcessEndKey(KeyEventArgs e)
        {
            MoveCaretCommand moveCaretCommand = new MoveCaretCommand(this.RichTextBox);
            if (e.Control)
            {
                moveCaretCommand.Execute(MoveCaretDirections.DocumentEnd);
            }
            else
            {
                moveCaretCommand.Execute(MoveCaretDirections.End);
            }
        }

        /// <summary>
        /// Ctrl switches from single steps to word steps: Ctrl+Left runs PreviousWord, Left alone
        /// runs Previous, and ProcessRightKey does the same with NextWord and Next.
        /// </summary>
        protected virtual void ProcessLeftKey(KeyEventArgs e)
        {
            MoveCaretCommand command = new MoveCaretCommand(this.RichTextBox);
            if (e.Control)
            {
                command.Execute(MoveCaretDirections.PreviousWord);
            }
            else
            {
                command.Execute(MoveCaretDirections.Previous);
            }
        }

        protected virtual void ProcessRightKey(KeyEventArgs e)
        {
            MoveCaretCommand moveCaretCommand = new MoveCaretCommand(this.RichTextBox);
            if (e.Control)
            {
                moveCaretCommand.Execute(MoveCaretDirections.NextWord);
            }
            else
            {
                moveCaretCommand.Execute(MoveCaretDirections.Next);
            }
        }

        /// <summary>
        /// Ctrl+Up and Ctrl+Down move by paragraph, to ParagraphStart and ParagraphEnd, instead of
        /// running Up and Down.
        /// </summary>
        protected virtual void ProcessUpKey(KeyEventArgs e)
        {
            MoveCaretCommand moveCaretCommand = new MoveCaretCommand(this.RichTextBox);
            if (e.Control)
            {
                moveCaretCommand.Execute(MoveCaretDirections.ParagraphStart);
            }
            else
            {
                moveCaretCommand.Execute(MoveCaretDirections.Up);
            }
        }

        protected virtual void ProcessDownKey(KeyEventArgs e)
        {
            MoveCaretCommand moveCaretCommand = new MoveCaretCommand(this.RichTextBox);
            if (e.Control)
            {
                moveCaretCommand.Execute(MoveCaretDirections.ParagraphEnd);
            }
            else
            {
                moveCaretCommand.Execute(MoveCaretDirections.Down);
            }
        }

        /// <summary>
        /// Handles shortcuts that need Ctrl. A key pressed without Ctrl returns at once and its
        /// character is left to ProcessKeyPress.
        /// </summary>
        protected virtual void ProcessKeyDownCore(KeyEventArgs e)
        {
            if (!e.Control)
            {
                return;
            }

            // With Ctrl+Alt only R, T, C and E insert a symbol. Any other Ctrl+Alt key returns
            // here and never reaches the plain Ctrl shortcuts below, so Ctrl+Alt+B does not toggle
            // bold and Ctrl+Alt+C inserts © instead of copying.
            if (e.Control && e.Alt)
            {
                switch (e.KeyCode)
                {
                    case Keys.R:
                        this.InsertText("®");
                        // Each case stores exactly the string it inserted, because ProcessKeyPress
                        // compares the typed character with this field by string equality.
                        this.ctrlAltSymbol = "®";
                        break;
                    case Keys.T:
                        this.InsertText("™");
                        this.ctrlAltSymbol = "™";
                        break;
                    case Keys.C:
                        this.InsertText("©");
                        this.ctrlAltSymbol = "©";
                        break;
                    case Keys.E:
                        this.InsertText("€");
                        this.ctrlAltSymbol = "€";
                        break;
                }
                return;
            }

            // Plain Ctrl shortcuts. Shift is tested only for D8, Oemplus, OemPeriod and Oemcomma,
            // so Ctrl+Shift+B still toggles bold. E, J, L and R all go to
            // PerformAlignmentOperation, which reads KeyCode again to pick the alignment.
            switch (e.KeyCode)
            {
                case Keys.Space:
                    this.PerformClearFormatting(e);
                    break;
                case Keys.A:
                    this.PerformSelectAllOperation(e);
                    break;
                case Keys.B:
                    this.PerformBoldOperation(e);
                    break;
                case Keys.I:
                    this.PerformItalicOperation(e);
                    break;
                case Keys.C:
                    this.PerformCopyOperation(e);
                    break;
                case Keys.D:
                    this.PerformShowFontPropertiesDialog(e);
                    break;
                case Keys.E:
                    this.PerformAlignmentOperation(e);
                    break;
                case Keys.F:
                    this.PerformShowFindReplaceDialog(e);
                    break;
                case Keys.J:
                    this.PerformAlignmentOperation(e);
                    break;
                case Keys.K:
                    this.PerformShowInsertHyperlinkDialog(e);
                    break;
                case Keys.L:
                    this.PerformAlignmentOperation(e);
                    break;
                // Only Ctrl+Shift+8 toggles formatting symbols; Ctrl+8 alone breaks out with no
                // action.
                case Keys.D8:
                    {
                        if (!e.Shift)
                        {
                            break;
                        }
                        this.PerformFormattingSymbols(e);
                    }
                    break;
                // The same key gives superscript with Shift and subscript without it, so
                // Ctrl+Shift+plus and Ctrl+plus never both apply.
                case Keys.Oemplus:
                    {
                        if (e.Shift)
                        {
                            this.PerformSuperscript(e);
                        }
                        else
                        {
                            this.PerformSubscript(e);
                        }
                    }
                    break;
                case Keys.R:
                    this.PerformAlignmentOperation(e);
                    break;
                case Keys.U:
                    this.PerformUnderlineOperation(e);
                    break;
                case Keys.V:
                    this.PerformPasteOperation(e);
                    break;
                case Keys.X:
                    this.PerformCutOperation(e);
                    break;
                case Keys.Y:
                    this.PerformRedoOperation(e);
                    break;
                case Keys.Z:
                    this.PerformUndoOperation(e);
                    break;
                case Keys.F7:
                    this.PerformShowSpellCheckingDialog(e);
                    break;
                // Ctrl+Shift+period grows and Ctrl+Shift+comma shrinks the font size; without
                // Shift both keys do nothing.
                case Keys.OemPeriod:
                    {
                        if (!e.Shift)
                        {
                            break;
                        }
                        this.PerformIncrementFontSize(e);
                    }
                    break;
                case Keys.Oemcomma:
                    {
                        if (!e.Shift)
                        {
                            break;
                        }
                        this.PerformDecrementFontSize(e);
                    }
                    break;
            }
        }

        /// <summary>
        /// Maps KeyCode to an alignment: R gives Right, E Center, J Justify, and L or any other key
        /// keeps the default Left. For example, Ctrl+J runs the command with Justify and Ctrl+L
        /// with Left.
        /// </summary>
        protected virtual void PerformAlignmentOperation(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            ChangeTextAlignmentCommand changeTextAlignmentCommand = new ChangeTextAlignmentCommand(this.RichTextBox);
            RadTextAlignment alignment = RadTextAlignment.Left;
            if (e.KeyCode == Keys.R)
            {
                alignment = RadTextAlignment.Right;
            }
            else if (e.KeyCode == Keys.E)
            {
                alignment = RadTextAlignment.Center;
            }
            else if (e.KeyCode == Keys.J)
            {
                alignment = RadTextAlignment.Justify;
            }

            changeTextAlignmentCommand.Execute(alignment);
            // Setting SuppressKeyPress stops this key's character from reaching ProcessKeyPress as
            // typed text; Invalidate then repaints the editor with the new alignment.
            e.SuppressKeyPress = true;
            this.RichTextBox.Invalidate();
        }

        protected virtual void PerformItalicOperation(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            // The toggle commands read the current formatting themselves, so the same shortcut
            // switches italic on and off; bold and underline follow the same pattern.
            ToggleItalicCommand toggleItalicCommand = new ToggleItalicCommand(this.RichTextBox);
            toggleItalicCommand.Execute();
            e.SuppressKeyPress = true;
        }

        protected virtual void PerformUnderlineOperation(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            ToggleUnderlineCommand toggleUnderlineCommand = new ToggleUnderlineCommand(this.RichTextBox);
            toggleUnderlineCommand.Execute();
            e.SuppressKeyPress = true;
        }

        /// <summary>
        /// Select all and copy leave the document unchanged, so unlike the handlers around them
        /// they run in a read-only editor too.
        /// </summary>
        protected virtual void PerformSelectAllOperation(KeyEventArgs e)
        {
            SelectAllCommand selectAllCommand = new SelectAllCommand(this.RichTextBox);
            selectAllCommand.Execute();
            e.SuppressKeyPress = true;
        }

        protected virtual void PerformCopyOperation(KeyEventArgs e)
        {
            CopyCommand copyCommand = new CopyCommand(this.RichTextBox);
            copyCommand.Execute();
            e.SuppressKeyPress = true;
        }

        protected virtual void PerformRedoOperation(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            // Undo and redo are blocked while read-only, just like the commands that edit text
            // directly.
            RedoCommand redoCommand = new RedoCommand(this.RichTextBox);
            redoCommand.Execute();
            e.SuppressKeyPress = true;
        }

        protected virtual void PerformUndoOperation(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            UndoCommand undoCommand = new UndoCommand(this.RichTextBox);
            undoCommand.Execute();
            e.SuppressKeyPress = true;
        }

        protected virtual void PerformBoldOperation(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            ToggleBoldCommand toggleBoldCommand = new ToggleBoldCommand(this.RichTextBox);
            toggleBoldCommand.Execute();
            e.SuppressKeyPress = true;
        }

        protected virtual void PerformPasteOperation(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            // Paste and cut both change the document, so each returns early when read-only and
            // otherwise suppresses the key press after running its command.
            PasteCommand pasteCommand = new PasteCommand(this.RichTextBox);
            pasteCommand.Execute();
            e.SuppressKeyPress = true;
        }
        
        protected virtual void PerformCutOperation(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            CutCommand cutCommand = new CutCommand(this.RichTextBox);
            cutCommand.Execute();
            e.SuppressKeyPress = true;
        }

        /// <summary>
        /// The dialog handlers neither check IsReadOnly nor set SuppressKeyPress; each just creates
        /// and runs its Show command.
        /// </summary>
        protected virtual void PerformShowInsertHyperlinkDialog(KeyEventArgs e)
        {
            ShowInsertHyperlinkDialogCommand insertHyperlinkDialogCommand = new ShowInsertHyperlinkDialogCommand(this.RichTextBox);
            insertHyperlinkDialogCommand.Execute();
        }

        protected virtual void PerformShowFindReplaceDialog(KeyEventArgs e)
        {
            ShowFindReplaceDialogCommand insertHyperlinkDialogCommand = new ShowFindReplaceDialogCommand(this.RichTextBox);
            insertHyperlinkDialogCommand.Execute();
        }

        protected virtual void PerformShowFontPropertiesDialog(KeyEventArgs e)
        {
            ShowFontPropertiesDialogCommand command = new ShowFontPropertiesDialogCommand(this.RichTextBox);
            command.Execute();
        }

        protected virtual void PerformShowSpellCheckingDialog(KeyEventArgs e)
        {
            ShowSpellCheckingDialogCommand spellCheckDialogCommand = new ShowSpellCheckingDialogCommand(this.RichTextBox);
            spellCheckDialogCommand.Execute();
        }

        /// <summary>
        /// Runs regardless of IsReadOnly, like the dialog handlers, and does not suppress the key
        /// press.
        /// </summary>
        protected virtual void PerformFormattingSymbols(KeyEventArgs e)
        {
            ToggleFormattingSymbolsCommand spellCheckDialogCommand = new ToggleFormattingSymbolsCommand(this.RichTextBox);
            spellCheckDialogCommand.Execute();
        }

        /// <summary>
        /// The subscript, superscript, clear formatting and font size handlers check IsReadOnly
        /// but, unlike bold or paste, do not set SuppressKeyPress.
        /// </summary>
        protected virtual void PerformSubscript(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            ToggleSubscriptCommand command = new ToggleSubscriptCommand(this.RichTextBox);
            command.Execute();
        }

        protected virtual void PerformSuperscript(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            ToggleSuperscriptCommand command = new ToggleSuperscriptCommand(this.RichTextBox);
            command.Execute();
        }

        protected virtual void PerformClearFormatting(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            ClearFormattingCommand command = new ClearFormattingCommand(this.RichTextBox);
            command.Execute();
        }

        protected virtual void PerformDecrementFontSize(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            DecrementFontSizeCommand command = new DecrementFontSizeCommand(this.RichTextBox);
            command.Execute();
        }
        
        protected virtual void PerformIncrementFontSize(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            IncrementFontSizeCommand command = new IncrementFontSizeCommand(this.RichTextBox);
            command.Execute();
        }

        /// <summary>
        /// Every Escape runs ExitHeaderFooterEditModeCommand, with no read-only check and no
        /// modifier test.
        /// </summary>
        protected virtual void ProcessEscapeKey(KeyEventArgs e)
        {
            ExitHeaderFooterEditModeCommand experimentalCommand = new ExitHeaderFooterEditModeCommand(this.RichTextBox);
            experimentalCommand.Execute();
        }

        /// <summary>
        /// Decides by position first, then by modifiers: at a paragraph start Shift+Tab lowers the
        /// left indent and Tab, with or without Ctrl, raises it; elsewhere Ctrl+Tab types a literal
        /// tab, Shift+Tab runs TabBackwardCommand and plain Tab runs TabForwardCommand. Nothing
        /// happens when read-only or when AcceptsTab is off.
        /// </summary>
        protected virtual void ProcessTabKey(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly || !this.RichTextBox.AcceptsTab)
            {
                return;
            }

            bool isAtParagraphStart = DocumentPosition.IsAtParagraphStart(this.RichTextBox.Document.CaretPosition);
            // With a selection, the start of its first range replaces the caret as the position
            // tested, so a selection beginning at a paragraph start takes the indent branch
            // wherever the caret sits.
            if (!this.RichTextBox.Document.Selection.IsEmpty)
            {
                isAtParagraphStart = DocumentPosition.IsAtParagraphStart(this.RichTextBox.Document.Selection.Ranges.First.StartPosition);
            }

            if (isAtParagraphStart && e.Shift)
            {
                DecrementParagraphLeftIndentCommand command = new DecrementParagraphLeftIndentCommand(this.RichTextBox);
                command.Execute();
                return;
            }

            if (isAtParagraphStart)
            {
                IncrementParagraphLeftIndentCommand command = new IncrementParagraphLeftIndentCommand(this.RichTextBox);
                command.Execute();
                return;
            }

            // ProcessKeyPress ignores the tab character, so in this class this is the only path
            // that types a literal tab.
            if (e.Control)
            {
                this.InsertText("\t");
                return;
            }

            if (e.Shift)
            {
                TabBackwardCommand command = new TabBackwardCommand(this.RichTextBox);
                command.Execute();
                return;
            }

            TabForwardCommand tabForwardCommand = new TabForwardCommand(this.RichTextBox);
            tabForwardCommand.Execute();
        }

        /// <summary>
        /// Deletes through DeleteCommand with true, then, if the box is hosted in a control,
        /// schedules a Refresh of that control through DelayedExecution with a delay of 50.
        /// </summary>
        protected virtual void ProcessBackKey(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            DeleteCommand deleteCommand = new DeleteCommand(this.RichTextBox);
            deleteCommand.Execute(true);

            // Both the element tree and its control are checked, so a box not yet placed in a
            // control skips the refresh without failing.
            if (this.richTextBox.ElementTree != null && this.richTextBox.ElementTree.Control != null)
            {
                DelayedExecution delayedClipboardSetText = new DelayedExecution(() => this.richTextBox.ElementTree.Control.Refresh(), 50);
                delayedClipboardSetText.Execute();
            }
        }

        /// <summary>
        /// Only Shift+Enter, a line break, and Ctrl+Enter, a page break, are handled, each
        /// suppressing the key press; with both held, the line break wins. Plain Enter falls
        /// through, and ProcessKeyPress does not filter its carriage-return character, so if that
        /// arrives it goes to InsertText.
        /// </summary>
        protected virtual void ProcessEnterKey(KeyEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly || !this.RichTextBox.AcceptsReturn)
            {
                return;
            }

            if (e.Shift)
            {
                InsertLineBreakCommand command = new InsertLineBreakCommand(this.RichTextBox);
                command.Execute();
                e.SuppressKeyPress = true;
            }
            else if (e.Control)
            {
                InsertPageBreakCommand command = new InsertPageBreakCommand(this.RichTextBox);
                command.Execute();
                e.SuppressKeyPress = true;
            }
        }
        
        /// <summary>
        /// Repeats only the Ctrl cursor update from ProcessKeyDown; no command runs on key up.
        /// </summary>
        public virtual void ProcessKeyUp(KeyEventArgs e)
        {
            DocumentPresenterBase documentPresenter = this.richTextBox.ActiveEditorPresenter as DocumentPresenterBase;
            if (documentPresenter != null)
            {
                documentPresenter.UpdateCursorOnCtrlKey();
            }
        }
        
        /// <summary>
        /// Returns when read-only, when exactly Ctrl is held, and for the tab character and the
        /// codes 8, 11 and 27. Ctrl+Alt is not exactly Ctrl, so a character typed with Ctrl+Alt
        /// passes this test and needs the ctrlAltSymbol check below.
        /// </summary>
        public virtual void ProcessKeyPress(KeyPressEventArgs e)
        {
            if (this.RichTextBox.IsReadOnly ||
                (Control.ModifierKeys == Keys.Control || e.KeyChar == '\t' || e.KeyChar == 8 ||
                e.KeyChar == 11 || e.KeyChar == 27))
            {
                return;
            }

            // Each key press inserts its single character as a one-character string.
            char character = e.KeyChar;
            string text = character.ToString();
            // A layout whose AltGr with that key gives the same symbol the Ctrl+Alt shortcut
            // inserted on key down sends it again here; it is inserted once. Any other character
            // of the layout is still typed.
            if (text == this.ctrlAltSymbol)
            {
                return;
            }

            this.InsertText(text);
        }

        /// <summary>
        /// Routes text to a CaretTextInputHandler chosen by presenter type: in print layout the
        /// focused page, or the first visible page when none is focused; in web layout the
        /// presenter's own handler. For any other presenter, or a print layout with no visible
        /// pages, the text is dropped silently. ProcessKeyPress, the Ctrl+Alt symbols and Ctrl+Tab
        /// all insert through here.
        /// </summary>
        public virtual void InsertText(string text)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            CaretTextInputHandler handler = null;
            DocumentPrintLayoutPresenter presenter = this.RichTextBox.ActiveEditorPresenter as DocumentPrintLayoutPresenter;
            if (presenter != null)
            {
                var focusedPresenter = presenter.GetFocusedPresenter() ?? presenter.VisiblePages.FirstOrDefault();
                handler = (focusedPresenter == null) ? null : focusedPresenter.CaretTextInputHandler;
            }

            DocumentWebLayoutPresenter webLayoutPresenter = this.RichTextBox.ActiveEditorPresenter as DocumentWebLayoutPresenter;
            if (webLayoutPresenter != null)
            {
                handler = webLayoutPresenter.CaretTextInputHandler;
            }

            if (handler != null)
            {
                // The document passed is the active editor's, the same one the commands above act
                // on.
                handler.HandleTextInsertedWithoutIme(this.RichTextBox.ActiveEditor.Document, text);
            }
        }

        /// <summary>
        /// Same routing as InsertText, except that print layout has no first-page fallback: with no
        /// focused page the IME text is dropped. Both flags travel to the handler inside
        /// TextInsertedEventArgs alongside the text.
        /// </summary>
        public virtual void InsertIMEText(string text, bool shouldPersist, bool shouldStartNewComposition)
        {
            if (this.RichTextBox.IsReadOnly)
            {
                return;
            }

            CaretTextInputHandler handler = null;
            DocumentPrintLayoutPresenter presenter = this.RichTextBox.ActiveEditorPresenter as DocumentPrintLayoutPresenter;
            if (presenter != null)
            {
                DocumentPagePresenter focusedPresenter = presenter.GetFocusedPresenter();
                handler = (focusedPresenter == null) ? null : focusedPresenter.CaretTextInputHandler;
            }

            DocumentWebLayoutPresenter webLayoutPresenter = this.RichTextBox.ActiveEditorPresenter as DocumentWebLayoutPresenter;
            if (webLayoutPresenter != null)
            {
                handler = webLayoutPresenter.CaretTextInputHandler;
            }

            if (handler != null)
            {
                handler.HandleTextInsertedWithIme(this.RichTextBox.ActiveEditor.Document, text, new TextInsertedEventArgs(text, shouldPersist, shouldStartNewComposition));
            }
        }
    }
}
