/*
 * Splits one annotation range into two adjacent ranges at a stored position, as an undoable step.
 * Execute copies the range's start and end markers and re-pairs them, so the original start closes
 * at the end copy and the start copy opens the original end. It inserts both copies at the split
 * position and records where they landed in SplitPositionAfter. Undo reads both markers back from
 * that position, pairs the original end with the original start again, and deletes the copies.
 */
namespace Telerik.WinForms.Documents.Commands.Annotations
{
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// Represents a command that splits an annotation range in two.
    /// </summary>
    internal class SplitAnnotationRangeCommand<T> : UndoableDocumentCommandBase<SplitAnnotationRangeCommandContext<T>> where T:AnnotationRangeStart
    {
        /// <summary>
        /// Preserves state needed for Undo before executing the command.
        /// </summary>
        protected override void PreserveStateBeforeExecute(SplitAnnotationRangeCommandContext<T> context)
        { }

        /// <summary>
        /// Executes the command.
        /// </summary>
        protected override void ExecuteOverride(SplitAnnotationRangeCommandContext<T> context)
        {
            T range = context.RangeStartIndex.GetElement<T>(context.Document);
            AnnotationRangeEnd rangeEnd = range.End;

            // The stored position is rebuilt from its box index, because layout boxes may have
            // changed since the context was created, and is then anchored again for later steps.
            context.SplitPosition.RestorePositionFromBoxIndex();
            context.SplitPosition.AnchorToCurrentBoxIndex();

            Inline split = context.SplitPosition.GetCurrentInline();
            DocumentPosition caretPositionBeforeExecute = null;

            if (context.ShouldPreserveCaretPosition && context.SplitPosition != context.Document.CaretPosition)
            {
                caretPositionBeforeExecute = new DocumentPosition(context.Document.CaretPosition, true);
            }

            //split range
            T newPart = (T)range.CreateElementCopy();
            AnnotationRangeEnd newPartEnd = (AnnotationRangeEnd)range.End.CreateElementCopy();
            // Example: a range over "abcdef" split before "d" becomes the original start through
            // the new end over "abc", and the new start through the original end over "def".
            newPartEnd.PairWithStart(range);

            rangeEnd.PairWithStart(newPart);

            context.Document.BeginStructureChange();
            context.Document.CaretPosition.MoveToPosition(context.SplitPosition);
            // The end copy goes in before the start copy, so the first part closes ahead of the
            // point where the second part opens.
            context.Document.InsertAnnotationMarker(newPartEnd);
            context.Document.InsertAnnotationMarker(newPart);
            context.Document.EndStructureChange(false);
            context.Document.UpdateGlobalProperties();

            // Stepping back puts the position on the inserted start copy, which UndoOverride
            // expects as the current inline, with the end copy just before it.
            context.Document.CaretPosition.MoveToPrevious();

            context.SplitPositionAfter = new DocumentPosition(context.Document.CaretPosition);
            context.SplitPositionAfter.AnchorToCurrentBoxIndex();

            if (caretPositionBeforeExecute != null)
            {
                context.Document.CaretPosition.MoveToPosition(caretPositionBeforeExecute);
                caretPositionBeforeExecute.Dispose();
            }
        }

        /// <summary>
        /// Undoes the command if possible.
        /// </summary>
        protected override void UndoOverride(SplitAnnotationRangeCommandContext<T> context)
        {
            context.SplitPositionAfter.RestorePositionFromBoxIndex();
            T newPart = context.SplitPositionAfter.GetCurrentInline() as T;
            AnnotationRangeEnd rangeEnd = newPart.End;
            AnnotationRangeEnd newPartEnd = context.SplitPositionAfter.GetPreviousInline() as AnnotationRangeEnd;
            T originalPart = (T)newPartEnd.Start;

            rangeEnd.PairWithStart(originalPart);

            context.Document.BeginStructureChange();
            context.Document.DeleteAnnotationMarker(newPartEnd);
            context.Document.DeleteAnnotationMarker(newPart);
            context.Document.EndStructureChange(false);
            context.Document.UpdateGlobalProperties();
        }
    }
}
