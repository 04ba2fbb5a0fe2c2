/*
 * Changes the starting number of every level of the list that holds the caret paragraph, and
 * undoes it. The context turns the caret paragraph into a hierarchical index at first execution,
 * so each later execute or undo finds that paragraph again, and through its ListId the list,
 * instead of holding object references. Before executing, each level's current starting index is
 * copied into OldStartingIndexes. Execute writes NewStartingIndexes level by level, undo writes
 * the saved values back, and both then refresh the layout.
 */
using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;


namespace Telerik.WinForms.Documents.Commands.Lists
{
    internal class ChangeListStyleStartingIndexesCommand : UndoableDocumentCommandBase<ChangeListStyleStartingIndexesCommandContext>
    {
        protected override bool CanExecuteOverride(ChangeListStyleStartingIndexesCommandContext context)
        {
            Paragraph currentParagraph = context.Document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;

            // The command is offered only while the caret is in a paragraph that belongs to a
            // list, since only such a paragraph has list levels to renumber.
            if (!currentParagraph.IsInList)
            {
                return false;
            }

            return base.CanExecuteOverride(context);
        }

        protected override void PreserveStateBeforeExecute(ChangeListStyleStartingIndexesCommandContext context)
        {
            Paragraph paragraph = context.Index.GetElement<Paragraph>(context.Document);

            DocumentList documentList = context.Document.ListManager.GetDocumentListById(paragraph.ListId);

            // The array is sized to the level count of the list's actual style, replacing the
            // default array set in the context constructor.
            context.OldStartingIndexes = new int[documentList.ActualStyle.Levels.Count];

            for (int i = 0; i < documentList.ActualStyle.Levels.Count; ++i)
            {
                context.OldStartingIndexes[i] = documentList.ActualStyle.Levels[i].StartingIndex;
            }
        }

        protected override void ExecuteOverride(ChangeListStyleStartingIndexesCommandContext context)
        {
            Paragraph paragraph = context.Index.GetElement<Paragraph>(context.Document);

            DocumentList documentList = context.Document.ListManager.GetDocumentListById(paragraph.ListId);

            for (int i = 0; i < documentList.ActualStyle.Levels.Count; ++i)
            {
                // NewStartingIndexes is read by level position, so it needs at least as many
                // entries as the style has levels; entry i becomes the first number of level i,
                // and any extra entries are ignored.
                documentList.ActualStyle.Levels[i].StartingIndex = context.NewStartingIndexes[i];
            }

            // Layout is refreshed so the numbers drawn for the list reflect the new starting
            // values.
            context.Document.UpdateLayout();
        }

        protected override void UndoOverride(ChangeListStyleStartingIndexesCommandContext context)
        {
            Paragraph paragraph = context.Index.GetElement<Paragraph>(context.Document);

            DocumentList documentList = context.Document.ListManager.GetDocumentListById(paragraph.ListId);

            for (int i = 0; i < documentList.ActualStyle.Levels.Count; ++i)
            {
                documentList.ActualStyle.Levels[i].StartingIndex = context.OldStartingIndexes[i];
            }

            context.Document.UpdateLayout();
        }
    }

    internal class ChangeListStyleStartingIndexesCommandContext : DocumentCommandContextBase
    {
        public int[] NewStartingIndexes
        {
            get;
            private set;
        }

        public int[] OldStartingIndexes
        {
            get;
            set;
        }

        public HierarchicalIndex Index
        {
            get;
            private set;
        }

        public ChangeListStyleStartingIndexesCommandContext(RadDocument document, int[] startindIndexes)
            : base(document)
        {
            Guard.ThrowExceptionIfNull(startindIndexes, "startindIndexes");
            this.NewStartingIndexes = startindIndexes;

            // Default value; PreserveStateBeforeExecute replaces this array with the list's real
            // starting indexes before they are needed by undo.
            this.OldStartingIndexes = new int[] { 1, 1, 1, 1, 1, 1, 1, 1, 1 };
        }

        protected override void InitializeContextBeforeFirstExecute()
        {
            ParagraphLayoutBox currentParagraphBox = this.Document.CaretPosition.GetCurrentParagraphBox();
            // The index is taken at first execution, from the paragraph the caret is in at that
            // moment rather than at construction.
            this.Index = HierarchicalIndex.GetHierarchicalIndexByBox(currentParagraphBox, 0);
        }
    }
}
