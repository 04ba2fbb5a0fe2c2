namespace Telerik.WinForms.Documents.Commands
{
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// The context of a command whose undo puts the document's content back as it was: copies of
    /// the sections are taken before the first execution.
    /// </summary>
    internal abstract class SnapshotCommandContext : DocumentCommandContextBase
    {
        protected SnapshotCommandContext(RadDocument document)
            : base(document)
        {
        }

        internal List<Section> SectionsBefore { get; set; }
    }

    /// <summary>
    /// An undoable command that changes the document's structure directly (elements added, removed
    /// or rearranged); its undo replaces the sections with the copies taken before it ran.
    /// </summary>
    internal abstract class SnapshotUndoableCommandBase<T> : UndoableDocumentCommandBase<T>
        where T : SnapshotCommandContext
    {
        protected override void PreserveStateBeforeExecute(T context)
        {
            context.SectionsBefore = context.Document.Sections.Select(s => (Section)s.CreateDeepCopy()).ToList();
        }

        protected override void ExecuteOverride(T context)
        {
            RadDocument document = context.Document;
            document.BeginStructureChange();
            try
            {
                this.ChangeDocument(context);
            }
            finally
            {
                document.EndStructureChange(true);
            }

            document.UpdateGlobalProperties();
        }

        protected abstract void ChangeDocument(T context);

        protected override void UndoOverride(T context)
        {
            RestoreSections(context.Document, context.SectionsBefore);
        }

        internal static void RestoreSections(RadDocument document, List<Section> sections)
        {
            document.Selection.Clear();
            document.BeginStructureChange();
            List<Section> current = document.Sections.ToList();
            foreach (Section section in sections)
            {
                document.Sections.Add((Section)section.CreateDeepCopy());
            }

            foreach (Section section in current)
            {
                document.Sections.Remove(section);
            }

            document.PairAnnotationRanges();
            document.EndStructureChange(true);
            document.UpdateGlobalProperties();
            document.CaretPosition.MoveToFirstPositionInDocument();
        }
    }

    internal class InsertFragmentCommandContext : InsertCommandBaseContext
    {
        public InsertFragmentCommandContext(RadDocument document, DocumentFragment fragment)
            : base(document)
        {
            this.Fragment = fragment;
        }

        public DocumentFragment Fragment { get; private set; }
    }

    internal class InsertFragmentCommand : InsertCommandBase<InsertFragmentCommandContext>
    {
        protected override void ExecuteInsertCore(InsertFragmentCommandContext context)
        {
            context.Document.InsertFragmentPublicSubstitute(context.Fragment);
        }
    }

    internal class InsertFieldCommandContext : InsertCommandBaseContext
    {
        public InsertFieldCommandContext(RadDocument document, Field field, Span style)
            : base(document)
        {
            this.Field = field;
            this.Style = style;
        }

        public Field Field { get; private set; }

        /// <summary>The formatting the field's fragments take (the span style at the caret).</summary>
        public Span Style { get; private set; }
    }

    internal class InsertFieldCommand : InsertCommandBase<InsertFieldCommandContext>
    {
        protected override void ExecuteInsertCore(InsertFieldCommandContext context)
        {
            // The undoable path: the public substitute would run as a direct change and clear the history.
            context.Document.InsertFieldRange(context.Field);
            if (context.Field.FieldStart != null && context.Style != null)
            {
                context.Field.FieldStart.UpdateDefaultSpanStyle(context.Style);
            }
        }
    }

    internal class DeleteRangeCommandContext : SnapshotCommandContext
    {
        public DeleteRangeCommandContext(RadDocument document, Selection.SelectionRange selectionRange)
            : base(document)
        {
            this.SelectionRange = selectionRange;
        }

        public Selection.SelectionRange SelectionRange { get; private set; }

        /// <summary>
        /// Set by the command: the deleted range took a paragraph's end with it, so the position
        /// after the range is deleted too (the next paragraph joins the range's).
        /// </summary>
        public bool ShouldEndPositionOfSelectionRangeMoveToNext { get; internal set; }
    }

    /// <summary>Deletes the content of a selection range.</summary>
    internal class DeleteRangeCommand : SnapshotUndoableCommandBase<DeleteRangeCommandContext>
    {
        protected override void ChangeDocument(DeleteRangeCommandContext context)
        {
            context.ShouldEndPositionOfSelectionRangeMoveToNext = context.SelectionRange.IsLastParagraphSymbolSelected
                && context.SelectionRange.StartPosition != context.SelectionRange.EndPosition
                && DocumentPosition.IsAtParagraphStart(context.SelectionRange.StartPosition);
            context.Document.DeleteRangePublicSubstitute(context.SelectionRange);
        }
    }

    internal class MergeSectionsCommandContext : SnapshotCommandContext
    {
        public MergeSectionsCommandContext(RadDocument document, Selection.SelectionRange selectionRange)
            : base(document)
        {
            this.SelectionRange = selectionRange;
        }

        public Selection.SelectionRange SelectionRange { get; private set; }
    }

    /// <summary>
    /// Deleting a section break: the section that ends at the range and the next one become one.
    /// The next section's blocks move to the end of the first one, which keeps its page settings.
    /// It cannot execute when the range is not at the end of a section.
    /// </summary>
    internal class MergeSectionsCommand : SnapshotUndoableCommandBase<MergeSectionsCommandContext>
    {
        protected override bool CanExecuteOverride(MergeSectionsCommandContext context)
        {
            Section first, second;
            return GetSections(context, out first, out second);
        }

        protected override void ChangeDocument(MergeSectionsCommandContext context)
        {
            Section first, second;
            if (!GetSections(context, out first, out second))
            {
                return;
            }

            foreach (Block block in second.Blocks.ToList())
            {
                second.Blocks.Remove(block);
                first.Blocks.Add(block);
            }

            context.Document.Sections.Remove(second);
        }

        private static bool GetSections(MergeSectionsCommandContext context, out Section first, out Section second)
        {
            first = second = null;
            DocumentPosition end = context.SelectionRange.EndPosition;
            Layout.SectionLayoutBox sectionBox = end.GetCurrentSectionBox();
            if (sectionBox == null || !context.SelectionRange.IsLastParagraphSymbolSelected)
            {
                return false;
            }

            first = sectionBox.AssociatedSection;
            second = first.NextSibling as Section;
            Paragraph lastParagraph = first.Blocks.LastOrDefault() as Paragraph;
            Layout.ParagraphLayoutBox paragraphBox = end.GetCurrentParagraphBox();
            return second != null && lastParagraph != null && paragraphBox != null && paragraphBox.AssociatedParagraph == lastParagraph;
        }
    }

    internal class InsertParagraphBeforeTableCommandContext : SnapshotCommandContext
    {
        public InsertParagraphBeforeTableCommandContext(RadDocument document, Table table)
            : base(document)
        {
            this.Table = table;
        }

        public Table Table { get; private set; }
    }

    /// <summary>A new empty paragraph right before a table (typing at the very start of a table that opens its container); the caret goes into it.</summary>
    internal class InsertParagraphBeforeTableCommand : SnapshotUndoableCommandBase<InsertParagraphBeforeTableCommandContext>
    {
        protected override void ChangeDocument(InsertParagraphBeforeTableCommandContext context)
        {
            Paragraph paragraph = new Paragraph();
            context.Table.Parent.Children.AddBefore(context.Table, paragraph);
            context.Document.EndStructureChange(true);
            context.Document.BeginStructureChange();
            context.Document.CaretPosition.MoveToStartOfDocumentElement(paragraph);
        }
    }
}
