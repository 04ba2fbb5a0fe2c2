/*
 * Event data carrying the undo stack index of a multiple-undo operation; the index stays settable
 * after construction.
 */
using System;

namespace Telerik.WinForms.Documents.RichTextBoxCommands.CommandEventArgs
{
    public class MultipleUndoExecutedEventArgs : EventArgs
    {
        public int UndoStackIndex { get; set; }

        public MultipleUndoExecutedEventArgs(int undoStackIndex)
        {
            this.UndoStackIndex = undoStackIndex;
        }
    }
}
