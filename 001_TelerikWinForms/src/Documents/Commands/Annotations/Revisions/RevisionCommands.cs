/*
 * Track-changes commands: they add, remove and merge revision ranges, set or clear a table row's
 * revision info, and accept or reject formatting revisions. Most derive from
 * SnapshotUndoableCommandBase and do their work in ChangeDocument. The two row commands derive
 * from UndoableDocumentCommandBase and keep their own undo state: they save the row's info in
 * PreserveStateBeforeExecute and write it back in UndoOverride. Each command calls
 * InvalidateRevisionsCache after changing revision data; the merge command does so only when a
 * merge happened. Both formatting commands share FormattingRevision.Resolve.
 */
namespace Telerik.WinForms.Documents.Commands.Annotations.Revisions
{
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.Revisions;

    /// <summary>
    /// Shared by the insert-deletion and insert-insertion range commands: the range bounds and the
    /// revision data to record.
    /// </summary>
    internal class InsertRevisionRangeCommandContext : SnapshotCommandContext
    {
        public InsertRevisionRangeCommandContext(RadDocument document, DocumentPosition startPosition, DocumentPosition endPosition, RevisionInfo revisionInfo)
            : base(document)
        {
            this.StartPosition = startPosition;
            this.EndPosition = endPosition;
            this.RevisionInfo = revisionInfo;
        }

        public DocumentPosition StartPosition { get; private set; }
        public DocumentPosition EndPosition { get; private set; }
        /// <summary>
        /// The new modifier hides a RevisionInfo member of the base context; only code reading
        /// through this type gets the value set here.
        /// </summary>
        public new RevisionInfo RevisionInfo { get; private set; }
    }

    /// <summary>Marks a range as deleted by the context's author (track changes).</summary>
    internal class InsertDeleteRevisionRangeCommand : SnapshotUndoableCommandBase<InsertRevisionRangeCommandContext>
    {
        protected override void ChangeDocument(InsertRevisionRangeCommandContext context)
        {
            context.Document.InsertDeleteRevisionRange(context.StartPosition, context.EndPosition, context.RevisionInfo);
            // The cache is invalidated only after the markers are in place.
            context.Document.InvalidateRevisionsCache();
        }
    }

    /// <summary>Marks a range as inserted by the context's author (track changes).</summary>
    internal class InsertInsertRevisionRangeCommand : SnapshotUndoableCommandBase<InsertRevisionRangeCommandContext>
    {
        protected override void ChangeDocument(InsertRevisionRangeCommandContext context)
        {
            context.Document.InsertInsertRevisionRange(context.StartPosition, context.EndPosition, context.RevisionInfo);
            context.Document.InvalidateRevisionsCache();
        }
    }

    internal class DeleteRevisionRangeCommandContext : SnapshotCommandContext
    {
        /// <summary>
        /// Only the start marker is needed, because the delete call is given the start alone.
        /// </summary>
        public DeleteRevisionRangeCommandContext(RadDocument document, RevisionRangeStart rangeStart)
            : base(document)
        {
            this.RangeStart = rangeStart;
        }

        public RevisionRangeStart RangeStart { get; private set; }
    }

    /// <summary>
    /// Removes the markers of a revision range and keeps its content: accepting an insertion, or
    /// rejecting a deletion.
    /// </summary>
    internal class DeleteRevisionRangeCommand : SnapshotUndoableCommandBase<DeleteRevisionRangeCommandContext>
    {
        protected override void ChangeDocument(DeleteRevisionRangeCommandContext context)
        {
            context.Document.DeleteAnnotationRangePublicSubstitute(context.RangeStart);
            context.Document.InvalidateRevisionsCache();
        }
    }

    /// <summary>
    /// Neither subclass adds anything; both run DeleteRevisionRangeCommand unchanged and differ
    /// only by type.
    /// </summary>
    internal class DeleteDeleteRevisionRangeCommand : DeleteRevisionRangeCommand
    {
    }

    internal class DeleteInsertRevisionRangeCommand : DeleteRevisionRangeCommand
    {
    }

    internal class MergeRevisionRangesCommandContext : SnapshotCommandContext
    {
        public MergeRevisionRangesCommandContext(RadDocument document, DocumentPosition position)
            : base(document)
        {
            this.Position = position;
        }

        public DocumentPosition Position { get; private set; }
    }

    /// <summary>
    /// Where a revision range ends right where another of the same kind, author and date starts,
    /// the two become one range. It cannot execute when there is nothing to merge at the position.
    /// </summary>
    internal class MergeRevisionRangesCommand : SnapshotUndoableCommandBase<MergeRevisionRangesCommandContext>
    {
        /// <summary>
        /// Runs the same search as ChangeDocument; the result is not kept, so ChangeDocument
        /// searches again.
        /// </summary>
        protected override bool CanExecuteOverride(MergeRevisionRangesCommandContext context)
        {
            RevisionRangeEnd end;
            RevisionRangeStart start;
            return FindMergeable(context.Position, out end, out start);
        }

        protected override void ChangeDocument(MergeRevisionRangesCommandContext context)
        {
            RevisionRangeEnd end;
            RevisionRangeStart start;
            // Searching again means nothing changes if the position no longer has a mergeable
            // pair, and the cache is invalidated only after an actual merge.
            if (FindMergeable(context.Position, out end, out start))
            {
                context.Document.MergeRevisionRanges(end, start);
                context.Document.InvalidateRevisionsCache();
            }
        }

        /// <summary>
        /// Starting from the inline just before the position's inline and walking backwards, each
        /// consecutive RevisionRangeEnd is tried in turn, nearest first. For each end, FindStart
        /// scans forward from the current inline over consecutive RevisionRangeStart siblings.
        /// Example: with siblings [text, End A, End B, Start C, Start D, text] and the position at
        /// Start C, End B is tried against C and then D, then End A against C and then D; the first
        /// match returns both. Each walk stops at the first sibling of another type.
        /// </summary>
        private static bool FindMergeable(DocumentPosition position, out RevisionRangeEnd end, out RevisionRangeStart start)
        {
            end = null;
            start = null;
            InlineLayoutBox box = position.GetCurrentInlineBox();
            // Without an inline box at the position there is nothing to inspect, so there is no
            // merge.
            if (box == null)
            {
                return false;
            }

            Inline current = box.AssociatedInline;
            Inline before = current.PreviousSibling as Inline;
            for (Inline inline = before; inline is RevisionRangeEnd; inline = inline.PreviousSibling as Inline)
            {
                end = (RevisionRangeEnd)inline;
                start = FindStart(current, end);
                if (start != null)
                {
                    return true;
                }
            }

            // The end is set on every iteration tried, so it is cleared here and a failed search
            // leaves both outs null.
            end = null;
            return false;
        }

        private static RevisionRangeStart FindStart(Inline from, RevisionRangeEnd end)
        {
            // Candidates are compared with the start belonging to this end. If that start is not a
            // RevisionRangeStart, previousStart is null, nothing matches, and the caller moves on
            // to an earlier end.
            RevisionRangeStart previousStart = end.Start as RevisionRangeStart;
            for (Inline inline = from; inline is RevisionRangeStart; inline = inline.NextSibling as Inline)
            {
                RevisionRangeStart candidate = (RevisionRangeStart)inline;
                // The match is by exact runtime type, not by assignability, and the candidate must
                // have its own End set; author and date then decide.
                if (previousStart != null && candidate.GetType() == previousStart.GetType() && candidate.End != null
                    && SameRevision(candidate.RevisionInfo, previousStart.RevisionInfo))
                {
                    return candidate;
                }
            }

            return null;
        }

        private static bool SameRevision(RevisionInfo first, RevisionInfo second)
        {
            // A null info on either side means no match; author and date must both be equal under
            // ==.
            return first != null && second != null && first.Author == second.Author && first.Date == second.Date;
        }
    }

    internal class ChangeTableRowRevisionInfoCommandContext : ChangeDocumentElementRevisionInfoCommandContext<TableRow>
    {
        public ChangeTableRowRevisionInfoCommandContext(RadDocument document, TableRow row, DocumentElementRevisionInfo revisionInfo)
            : base(document, row, revisionInfo)
        {
        }
    }

    /// <summary>Sets a row's revision info (a row inserted or deleted with track changes on); undo puts the old one back.</summary>
    internal class ChangeTableRowRevisionInfoCommand : UndoableDocumentCommandBase<ChangeTableRowRevisionInfoCommandContext>
    {
        protected override void PreserveStateBeforeExecute(ChangeTableRowRevisionInfoCommandContext context)
        {
            // The row is found again from the context's stored index against the document, not
            // held as a reference. A copy is saved only when the row has info; otherwise
            // OldRowRevisionInfo is not assigned here, and undo writes back whatever the context
            // already holds.
            TableRow row = context.IndexOfDocumentElement.GetElement<TableRow>(context.Document);
            if (row.ElementRevisionInfo != null)
            {
                context.OldRowRevisionInfo = row.ElementRevisionInfo.CreateDeepCopy();
            }
        }

        protected override void ExecuteOverride(ChangeTableRowRevisionInfoCommandContext context)
        {
            SetRevisionInfo(context, context.NewRowRevisionInfo);
        }

        protected override void UndoOverride(ChangeTableRowRevisionInfoCommandContext context)
        {
            SetRevisionInfo(context, context.OldRowRevisionInfo);
        }

        /// <summary>
        /// Execute and undo share this path: the assignment sits between BeginStructureChange and
        /// EndStructureChange(true), and the revisions cache is invalidated after it.
        /// </summary>
        private static void SetRevisionInfo(ChangeTableRowRevisionInfoCommandContext context, DocumentElementRevisionInfo info)
        {
            context.Document.BeginStructureChange();
            context.IndexOfDocumentElement.GetElement<TableRow>(context.Document).ElementRevisionInfo = info;
            context.Document.EndStructureChange(true);
            context.Document.InvalidateRevisionsCache();
        }
    }

    internal class ClearTableRowRevisionInfoCommandContext : ClearDocumentElementhRevisionInfoCommandContext<TableRow>
    {
        public ClearTableRowRevisionInfoCommandContext(RadDocument document, TableRow row)
            : base(document, row)
        {
        }
    }

    /// <summary>Takes a row's revision info away (the row's insertion or deletion accepted or rejected).</summary>
    internal class ClearTableRowRevisionInfoCommand : UndoableDocumentCommandBase<ClearTableRowRevisionInfoCommandContext>
    {
        protected override void PreserveStateBeforeExecute(ClearTableRowRevisionInfoCommandContext context)
        {
            TableRow row = context.IndexOfDocumentElement.GetElement<TableRow>(context.Document);
            // Here null is stored explicitly when the row has no info, so undo puts back exactly
            // the state seen before execution.
            context.DocumentElementRevisionInfo = row.ElementRevisionInfo != null ? row.ElementRevisionInfo.CreateDeepCopy() : null;
        }

        protected override void ExecuteOverride(ClearTableRowRevisionInfoCommandContext context)
        {
            // Clearing means setting the info to null through the same bracketed path that undo
            // uses.
            SetRevisionInfo(context, null);
        }

        protected override void UndoOverride(ClearTableRowRevisionInfoCommandContext context)
        {
            SetRevisionInfo(context, context.DocumentElementRevisionInfo);
        }

        private static void SetRevisionInfo(ClearTableRowRevisionInfoCommandContext context, DocumentElementRevisionInfo info)
        {
            context.Document.BeginStructureChange();
            context.IndexOfDocumentElement.GetElement<TableRow>(context.Document).ElementRevisionInfo = info;
            context.Document.EndStructureChange(true);
            context.Document.InvalidateRevisionsCache();
        }
    }

    internal class SpanFormattingRevisionCommandContext : SnapshotCommandContext
    {
        public SpanFormattingRevisionCommandContext(RadDocument document, bool accept)
            : base(document)
        {
            this.Accept = accept;
        }

        public bool Accept { get; private set; }
    }

    /// <summary>
    /// Accepts (keeps the new formatting) or rejects (puts back the formatting kept before the
    /// tracked change) the formatting revisions of the selected spans.
    /// </summary>
    internal class SpanFormattingRevisionCommand : SnapshotUndoableCommandBase<SpanFormattingRevisionCommandContext>
    {
        protected override void ChangeDocument(SpanFormattingRevisionCommandContext context)
        {
            // Spans come from the selected span layout boxes. Distinct keeps each span once when
            // several of its boxes are selected, and ToList completes the query before any span
            // changes. With no span box selected, the loop does nothing and the cache is still
            // invalidated.
            List<Span> spans = context.Document.Selection.GetSelectedBoxes<SpanLayoutBox>().Select(b => b.AssociatedSpan).Distinct().ToList();
            foreach (Span span in spans)
            {
                FormattingRevision.Resolve(span, context.Accept);
            }

            context.Document.InvalidateRevisionsCache();
        }
    }

    internal class DocumentElementFormattingRevisionCommandContext : SnapshotCommandContext
    {
        public DocumentElementFormattingRevisionCommandContext(RadDocument document, DocumentElement element, bool accept)
            : base(document)
        {
            this.Element = element;
            this.Accept = accept;
        }

        public DocumentElement Element { get; private set; }
        public bool Accept { get; private set; }
    }

    /// <summary>Accepts or rejects the formatting revision of one paragraph, table, row or cell.</summary>
    internal class DocumentElementFormattingRevisionCommand : SnapshotUndoableCommandBase<DocumentElementFormattingRevisionCommandContext>
    {
        protected override void ChangeDocument(DocumentElementFormattingRevisionCommandContext context)
        {
            FormattingRevision.Resolve(context.Element, context.Accept);
            context.Document.InvalidateRevisionsCache();
        }
    }

    /// <summary>
    /// Shared by both formatting commands; a span and a block-level element are handled alike,
    /// because both are passed as a DocumentElement.
    /// </summary>
    internal static class FormattingRevision
    {
        /// <summary>Rejecting puts back the properties kept before the change; either way the revision goes.</summary>
        public static void Resolve(DocumentElement element, bool accept)
        {
            // Without original properties there is no formatting revision, so the element is left
            // as it is for both accept and reject.
            if (element.OriginalProperties == null)
            {
                return;
            }

            if (!accept)
            {
                // The reference is read before ClearRevisionInfo, so the restore does not depend
                // on what clearing leaves in OriginalProperties; properties and style name are
                // then copied back from it.
                Model.Styles.DocumentElementPropertiesBase original = element.OriginalProperties;
                element.ClearRevisionInfo();
                element.Properties.CopyPropertiesFrom(original);
                element.StyleName = original.StyleName;
            }

            // This runs on both paths; on the reject path it comes after the old properties are
            // back in place.
            element.ClearRevisionInfo();
        }
    }
}
