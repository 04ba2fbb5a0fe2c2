/*
 * Deletes a whole paragraph as an undoable step and brings it back on undo. Before execute, the
 * base class stores a deep copy of the paragraph and a hierarchical index of its layout box.
 * During execute it removes the paragraph's layout boxes, and on undo it inserts a fresh copy back
 * at the stored index. Subclasses fill four hooks, each called at a fixed point in a phase, and
 * choose where the restored paragraph goes. DeleteParagraphCommand runs only when a single
 * paragraph that is not at the document end is selected from its start through its paragraph
 * symbol.
 */
namespace Telerik.WinForms.Documents.Commands
{
    using System;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Selection;
    using Telerik.WinForms.Documents.DocumentStructure;

    internal abstract class DeleteParagraphCommandBase<T> : UndoableDocumentCommandBase<T> where T : DeleteParagraphCommandContext
    {
        protected abstract void PreserveStateBeforeExecuteCoreOverride(T context);
        protected abstract void ExecuteCoreOverride(T context);
        protected abstract void UndoCoreOverride(T context);
        protected abstract void AddDeletedParagraphToDocument(T context, Paragraph newParagraph);

        protected override void PreserveStateBeforeExecute(T context)
        {
            // The copy is taken before anything changes, so undo still has the paragraph's content
            // after its element is removed.
            context.DeletedParagraph = (Paragraph)context.SelectionRange.EndPosition.GetCurrentParagraphBox().AssociatedParagraph.CreateDeepCopy();
            context.SelectionRange.AnchorPositions();

            // The anchored positions stop following document edits, so redo can rebuild them from
            // their anchors instead of from shifted positions.
            context.SelectionRange.StartPosition.UnsubscribeFromDocumentChangeEvents();
            context.SelectionRange.EndPosition.UnsubscribeFromDocumentChangeEvents();

            // Note: HierarchicalIndex cannot be preserved in TableRowLayoutBoxes and TableCellLayoutBoxes because they are not reusable. 
            // Preserving the index does work for the paragraphs inside them but the TableRowLayoutBox and the TableCellLayoutBox will be swapped and we will run into exceptions.
            var paragraphBox = context.SelectionRange.EndPosition.GetCurrentParagraphBox();
            context.DeletedParagraphHierarchicalIndex = HierarchicalIndex.GetHierarchicalIndexByBox(paragraphBox);

            this.PreserveStateBeforeExecuteCoreOverride(context);
        }

        protected override void ExecuteOverride(T context)
        {
            // The caret is placed at the paragraph end before the subclass hook runs, so the hook
            // sees that position.
            context.Document.Selection.Clear();
            context.Document.CaretPosition.MoveToPosition(context.SelectionRange.EndPosition);
            this.ExecuteCoreOverride(context);

            context.Document.BeginStructureChange();

            Paragraph deletedParagraph = context.SelectionRange.StartPosition.GetCurrentParagraphBox().AssociatedParagraph;
            // Every layout box of the paragraph is removed and invalidated, so layout is
            // recomputed around the gap.
            foreach (var paragraphLayoutBox in deletedParagraph.GetAssociatedLayoutBoxes())
            {
                paragraphLayoutBox.DocumentCollection.RemoveChild(paragraphLayoutBox);
                paragraphLayoutBox.InvalidateLayoutAfterEdit();
            }

            deletedParagraph.CallOnRemoved();
            context.Document.CaretPosition.MoveToNext();

            context.Document.EndStructureChange(true);
            context.Document.UpdateGlobalProperties();
        }

        protected override void UndoOverride(T context)
        {
            if (context.DeletedParagraph == null)
            {
                throw new InvalidOperationException("No DeletedParagraph");
            }

            this.UndoCoreOverride(context);
            context.Document.BeginStructureChange();

            // Undo inserts a copy of the stored copy and leaves DeletedParagraph untouched, so
            // undo can run again after a redo.
            var restoredParagraph = (Paragraph)context.DeletedParagraph.CreateDeepCopy();
            context.Document.FixListForParagraph(restoredParagraph);

            this.AddDeletedParagraphToDocument(context, restoredParagraph);

            restoredParagraph.CleanEmptyFormattingSpan();

            context.Document.EndStructureChange(true);
            context.Document.UpdateGlobalProperties();
        }
        /// <summary>
        /// Before redo, the selection positions are rebuilt from their anchors and anchored again,
        /// matching the state that PreserveStateBeforeExecute left.
        /// </summary>
        protected override void PrepareRedoExecute(T context)
        {
            base.PrepareRedoExecute(context);
            context.SelectionRange.RestorePositions();
            context.SelectionRange.AnchorPositions();
        }
    }

    internal class DeleteParagraphCommand : DeleteParagraphCommandBase<DeleteParagraphCommandContext>
    {
        protected override bool CanExecuteOverride(DeleteParagraphCommandContext context)
        {
            // Example: with paragraphs P1 and P2, selecting P1 from its first position through its
            // paragraph symbol passes every check. The same selection on the last paragraph fails
            // because its end is at the document end. A selection that runs into P2 fails because
            // its two positions belong to different paragraphs.
            if (!context.SelectionRange.IsLastParagraphSymbolSelected)
            {
                return false;
            }

            if (!DocumentPosition.IsAtDocumentEnd(context.SelectionRange.EndPosition) &&
              DocumentPosition.IsAtParagraphStart(context.SelectionRange.StartPosition) &&
              DocumentPosition.IsAtParagraphEnd(context.SelectionRange.EndPosition))
            {
                if (context.SelectionRange.StartPosition.GetCurrentParagraphBox().AssociatedParagraph == context.SelectionRange.EndPosition.GetCurrentParagraphBox().AssociatedParagraph)
                {
                    return true;
                }
            }
            return false;
        }

        protected override void PreserveStateBeforeExecuteCoreOverride(DeleteParagraphCommandContext context)
        {

        }

        protected override void ExecuteCoreOverride(DeleteParagraphCommandContext context)
        {

        }

        protected override void UndoCoreOverride(DeleteParagraphCommandContext context)
        {

        }

        protected override void AddDeletedParagraphToDocument(DeleteParagraphCommandContext context, Paragraph newParagraph)
        {
            // The box now found at the stored index is the one that took the deleted paragraph's
            // place, so inserting before its element puts the paragraph back where it was.
            var paragraphLayoutBox = HierarchicalIndex.GetBoxByHierarchicalIndex(context.Document.DocumentLayoutBox, context.DeletedParagraphHierarchicalIndex);
            LayoutBox parentBox = DocumentStructureCollection.GetParent(paragraphLayoutBox);
            parentBox.AssociatedDocumentElement.Children.AddBefore(paragraphLayoutBox.AssociatedDocumentElement, newParagraph);
        }
    }

    internal class DeleteParagraphCommandContext : DocumentCommandContextBase
    {
        public DeleteParagraphCommandContext(RadDocument document, SelectionRange selectionRange) : base(document)
        {
            this.SelectionRange = selectionRange;
        }

        public SelectionRange SelectionRange
        {
            get;
            private set;
        }

        public Paragraph DeletedParagraph
        {
            get;
            set;
        }
        public HierarchicalIndex DeletedParagraphHierarchicalIndex
        {
            get;
            set;
        }
    }
}
