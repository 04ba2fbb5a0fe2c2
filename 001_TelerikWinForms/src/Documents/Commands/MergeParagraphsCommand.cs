/*
 * Joins a paragraph with the one after it as an undoable step. Execute deep-copies the first
 * paragraph, removes it, inserts the copy's inlines at the start of the second paragraph, and
 * merges adjacent spans of the same style. The context keeps a deep copy of the removed paragraph
 * and a hierarchical index of its box. Undo deletes the moved content from the second paragraph
 * and inserts a fresh copy of the saved paragraph before the box at that index.
 */
namespace Telerik.WinForms.Documents.Commands
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Selection;
    using Telerik.WinForms.Documents.DocumentStructure;

    internal class MergeParagraphsCommand : UndoableDocumentCommandBase<MergeParagraphsCommandContext>
    {
        protected override bool CanExecuteOverride(MergeParagraphsCommandContext context)
        {
            // The command runs only with a collapsed selection on a paragraph symbol that is not
            // at the document end, and only when no annotation marker in the paragraph is paired
            // with one in another paragraph; the helper returns true in just that case.
            if (context.SelectionRange.IsLastParagraphSymbolSelected
                    && context.SelectionRange.StartPosition == context.SelectionRange.EndPosition
                    && !DocumentPosition.IsAtDocumentEnd(context.SelectionRange.EndPosition))
            {
                // do not execute the command when a pair of annotation markers spans two paragraphs
                // otherwise, the command will fail to undo.
                var hasAnnotationInTwoParagraphs = this.HasAnnotationPairedToAnotherAnnotationInDifferentParagraph(context.SelectionRange.EndPosition.GetCurrentParagraphBox().AssociatedParagraph);
                return hasAnnotationInTwoParagraphs;
            }
            return false;
        }

        protected override void PreserveStateBeforeExecute(MergeParagraphsCommandContext context)
        {
            // Note: HierarchicalIndex cannot be preserved in TableRowLayoutBoxes and TableCellLayoutBoxes because they are not reusable. 
            // Preserving the index does work for the paragraphs inside them but the TableRowLayoutBox and the TableCellLayoutBox will be swapped and we will run into exceptions.
            var paragraphBox = context.SelectionRange.EndPosition.GetCurrentParagraphBox();
            // The copy and the index refer to the first paragraph, which is the one removed during
            // execute.
            context.DeletedParagraph = paragraphBox.AssociatedParagraph.CreateDeepCopy() as Paragraph;
            context.DeletedParagraphHierarchicalIndex = HierarchicalIndex.GetHierarchicalIndexByBox(paragraphBox);
            context.SelectionRange.AnchorPositions();

            context.SelectionRange.StartPosition.UnsubscribeFromDocumentChangeEvents();
            context.SelectionRange.EndPosition.UnsubscribeFromDocumentChangeEvents();
        }

        protected override void ExecuteOverride(MergeParagraphsCommandContext context)
        {
            context.Document.Selection.Clear();

            context.Document.BeginStructureChange();
            context.Document.DocumentLayoutBox.DocumentCollection.MergeContainers(context.Document.DocumentLayoutBox.ChildLayoutBoxes.First);
            // A separate position is used so that stepping into the next paragraph leaves the
            // selection's own end position in place; the using block disposes it.
            DocumentPosition position = new DocumentPosition(context.SelectionRange.EndPosition, false);
            
            Paragraph firstParagraph;
            Paragraph secondParagraph;
            
            using (position)
            {
                firstParagraph = position.GetCurrentParagraphBox().AssociatedParagraph;
                position.MoveToNext();
                secondParagraph = position.GetCurrentParagraphBox().AssociatedParagraph;
            }

            // The caret is set before the new inlines go in, so it ends up at the join between the
            // moved content and the second paragraph's own content.
            context.Document.CaretPosition.MoveToStartOfDocumentElement(secondParagraph);

            Paragraph clonedFirstParagraph = firstParagraph.CreateDeepCopy() as Paragraph;
            clonedFirstParagraph.CleanEmptySpans();

            firstParagraph.Remove();
            
            // insert inlines in reversed order
            Inline[] inlines = clonedFirstParagraph.Inlines.ToArray().Reverse().ToArray();

            foreach (var inline in inlines)
            {
                Break breakInline = inline as Break;
                // Page breaks from the first paragraph are dropped rather than moved.
                if (breakInline != null && breakInline.BreakType == BreakType.PageBreak)
                {
                    //skip this, paragraph has dealt with it all
                    continue;
                }

                secondParagraph.Children.AddBefore(secondParagraph.Children.First.AssociatedDocumentElement, inline);

                Span span = inline as Span;
                if (span != null)
                {
                    var layoutBox = span.FirstLayoutBox as SpanLayoutBox;
                    string wholeText = span.Text;
                    // The span's layout box is refreshed with its full text once the span is in
                    // the second paragraph.
                    layoutBox.Update(wholeText, true);
                }
            }

            // The spans are copied into a list first, so the loop does not walk the paragraph's
            // children while merging alters them.
            List<Span> correctSpans = new List<Span>(secondParagraph.EnumerateChildrenOfType<Span>());

            foreach (var span in correctSpans)
            {
                context.Document.MergeSpansWithSameStyle((SpanLayoutBox)span.FirstLayoutBox, true);
            }

            context.Document.EndStructureChange(true);          

            // The caret and selection after the merge are kept here; undo restores them first and
            // deletes back from CaretPositionAfter.
            this.PreserveCaretPositionAndSelectionAfterExecute(context);
        }

        protected override void UndoOverride(MergeParagraphsCommandContext context)
        {
            if (context.DeletedParagraph == null)
            {
                throw new InvalidOperationException("No DeletedParagraph");
            }

            this.RestoreCaretPositionAndSelectionBeforeUndo(context);

            context.Document.BeginStructureChange();

            SelectionRange tempSelection = new SelectionRange();
            // The temporary range runs from the caret after execute back to the start of its
            // paragraph, which covers the content moved in from the first paragraph.
            tempSelection.EndPosition = new DocumentPosition(context.CaretPositionAfter);
            tempSelection.StartPosition = new DocumentPosition(tempSelection.EndPosition);
            tempSelection.StartPosition.MoveToFirstPositionInParagraph();

            context.Document.DeleteRangePublicSubstitute(tempSelection);
            tempSelection.UnsubscribeFromEvents();

            var restoredParagraph = (Paragraph)context.DeletedParagraph.CreateDeepCopy();
            context.Document.FixListForParagraph(restoredParagraph);

            // After the deletion, the box at the stored index belongs to the merged paragraph, so
            // the restored paragraph goes back in front of it.
            LayoutBox paragraphLayoutBox = HierarchicalIndex.GetBoxByHierarchicalIndex(context.Document.DocumentLayoutBox, context.DeletedParagraphHierarchicalIndex);
            LayoutBox parentBox = DocumentStructureCollection.GetParent(paragraphLayoutBox);
            parentBox.AssociatedDocumentElement.Children.AddBefore(paragraphLayoutBox.AssociatedDocumentElement, restoredParagraph);

            restoredParagraph.CleanEmptyFormattingSpan();

            context.Document.EndStructureChange(true);
            context.Document.UpdateGlobalProperties();
        }

        /// <summary>
        /// Redo rebuilds the selection positions from their anchors and anchors them again, as they
        /// were after PreserveStateBeforeExecute.
        /// </summary>
        protected override void PrepareRedoExecute(MergeParagraphsCommandContext context)
        {
            base.PrepareRedoExecute(context);
            context.SelectionRange.RestorePositions();
            context.SelectionRange.AnchorPositions();
        }

        private bool HasAnnotationPairedToAnotherAnnotationInDifferentParagraph(Paragraph paragraph)
        {
            // Returns false at the first start or end marker whose paired marker has a parent
            // other than this paragraph, and true otherwise, including for a paragraph with no
            // markers.
            foreach (var inline in paragraph.Inlines)
            {
                var start = inline as AnnotationRangeStart;
                if (start != null && start.IsPaired && start.End.Parent != paragraph)
                {
                    return false;
                }
                var end = inline as AnnotationRangeEnd;
                if (end != null && end.IsPaired && end.Start.Parent != paragraph)
                {
                    return false;
                }
            }
            return true;
        }
    }

    internal class MergeParagraphsCommandContext : DocumentCommandContextBase
    {
        public MergeParagraphsCommandContext(RadDocument document, SelectionRange selectionRange) : base(document)
        {
            this.SelectionRange = selectionRange;
        }

        internal SelectionRange SelectionRange
        {
            get;
            set;
        }
        internal Paragraph DeletedParagraph
        {
            get;
            set;
        }
        internal HierarchicalIndex DeletedParagraphHierarchicalIndex
        {
            get;
            set;
        }
    }
}
