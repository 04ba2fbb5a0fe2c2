using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// The ways the caret keys move the caret.
    /// </summary>
    public enum MoveCaretDirections
    {
        Previous,
        Next,
        PreviousWord,
        NextWord,
        Up,
        Down,
        Home,
        End,
        ParagraphStart,
        ParagraphEnd,
        PageUp,
        PageDown,
        DocumentStart,
        DocumentEnd,
    }

    /// <summary>
    /// Moves the caret of the editor's active document in the direction given as the parameter. Extending the
    /// selection with Shift is done by the selection handler, which follows the caret.
    /// </summary>
    public class MoveCaretCommand : RichTextBoxCommandBase
    {
        public MoveCaretCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            DocumentPosition caret = this.AssociatedRichTextBox.Document.CaretPosition;
            switch ((MoveCaretDirections)parameter)
            {
                case MoveCaretDirections.Previous:
                    caret.MoveToPrevious();
                    break;
                case MoveCaretDirections.Next:
                    caret.MoveToNext();
                    break;
                case MoveCaretDirections.PreviousWord:
                    caret.MoveToPreviousWordStart();
                    break;
                case MoveCaretDirections.NextWord:
                    caret.MoveToNextWordStart();
                    break;
                case MoveCaretDirections.Up:
                    caret.MoveUp();
                    break;
                case MoveCaretDirections.Down:
                    caret.MoveDown();
                    break;
                case MoveCaretDirections.Home:
                    caret.MoveToCurrentLineStart();
                    break;
                case MoveCaretDirections.End:
                    caret.MoveToCurrentLineEnd();
                    break;
                case MoveCaretDirections.ParagraphStart:
                    // Already at the start: on to the start of the paragraph before.
                    if (DocumentPosition.IsAtParagraphStart(caret))
                    {
                        caret.MoveToFirstPositionInPreviousParagraph();
                    }
                    else
                    {
                        caret.MoveToFirstPositionInParagraph();
                    }

                    break;
                case MoveCaretDirections.ParagraphEnd:
                    // Already at the end: on to the end of the paragraph after.
                    if (DocumentPosition.IsAtParagraphEnd(caret))
                    {
                        caret.MoveToFirstPositionInNextParagraph();
                    }

                    caret.MoveToLastPositionInParagraph();
                    break;
                case MoveCaretDirections.PageUp:
                    this.AssociatedRichTextBox.ActiveEditorPresenter.HandlePageUp();
                    break;
                case MoveCaretDirections.PageDown:
                    this.AssociatedRichTextBox.ActiveEditorPresenter.HandlePageDown();
                    break;
                case MoveCaretDirections.DocumentStart:
                    caret.MoveToFirstPositionInDocument();
                    break;
                case MoveCaretDirections.DocumentEnd:
                    caret.MoveToLastPositionInDocument();
                    break;
            }
        }
    }
}
