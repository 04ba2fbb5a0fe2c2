/*
 * Pairs a display text with a position in the undo stack; the parameterless constructor leaves the
 * index at 0 and the text null.
 */
namespace Telerik.WinForms.Documents.Model
{
    public class MultipleUndoPoint
    {
        public int UndoStackIndex { get; set; }

        public string DisplayText { get; set; }

        public MultipleUndoPoint()
        {

        }

        public MultipleUndoPoint(string displayText, int undoStackIndex)
        {
            this.UndoStackIndex = undoStackIndex;
            this.DisplayText = displayText;
        }
    }
}
