/*
 * Builds and keeps the sorted list of revisions for one document. Recalculate clears the list and
 * appends structure, paragraph, table and formatting revisions in that order, then sorts them by
 * selection start, selection end and type. AssureValid rebuilds the list only when it is not
 * already valid, either on first use or after Invalidate, while RecalculateRange ignores its
 * arguments and rebuilds everything. Formatting revisions come from a depth-first walk that groups
 * consecutive elements of the same kind that share the same property change.
 */
namespace Telerik.WinForms.Documents.Model.Revisions
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Model.Styles;

    internal class RevisionCollection
    {
        /// <summary>
        /// The document that is walked and queried for markers on every rebuild.
        /// </summary>
        private readonly RadDocument document;
        /// <summary>
        /// Rebuilt in place by Recalculate; Revisions exposes this same list.
        /// </summary>
        private readonly List<Revision> revisionList;

        /// <summary>
        /// Starts false, so the first AssureValid call always builds the list.
        /// </summary>
        private bool isValid;

        /// <summary>
        ///     Gets all revision in  the document.
        /// </summary>
        public IEnumerable<Revision> Revisions
        {
            get
            {
                // Returns the live list, so a later rebuild changes what earlier callers
                // enumerate.
                return this.revisionList;
            }
        }

        public RadDocument Document
        {
            get
            {
                return this.document;
            }
        }

        public RevisionCollection(RadDocument document)
        {
            this.document = document;
            this.revisionList = new List<Revision>();
        }

        public void AssureValid()
        {
            if (!this.isValid)
            {
                this.Recalculate();
                this.isValid = true;
            }
        }

        public void Invalidate()
        {
            this.isValid = false;
        }

        public void Recalculate()
        {
            // Clearing first keeps repeated rebuilds from adding duplicates.
            this.revisionList.Clear();

            this.RecalculateStructureRevisions();
            this.RecalculateParagraphRevisions();
            this.RecalculateTableRevisions();
            this.RecalculateFormattingRevisions();

            // The four passes add revisions pass by pass, so sorting is what puts them into
            // document order.
            this.revisionList.Sort(this.RevisionComparison);
        }

        private void RecalculateStructureRevisions()
        {
            /* Revisions of type structure are essentially the ranges that "wrap" any (formatting) revision.
             * Each structure revision may contain many formatting or structure revision within it.
            */
            foreach (RevisionRangeStart rangeStart in this.Document.GetAnnotationMarkersOfType<RevisionRangeStart>())
            {
                // Each insert or delete range start becomes its own Structure revision unless its
                // cell's row is already marked inserted (for inserts) or deleted (for deletes); no
                // ranges are merged here.
                if ((rangeStart is InsertRangeStart && !this.IsInInsertedRow(rangeStart)) ||
                    (rangeStart is DeleteRangeStart && !this.IsInDletedRow(rangeStart)))
                {
                    Revision current = new Revision(RevisionType.Structure);
                    current.AddLastRevisionRange(rangeStart);
                    this.revisionList.Add(current);
                }
            }
        }

        private void RecalculateParagraphRevisions()
        {
            // Each paragraph that has revisions gets its own Paragraph revision.
            foreach (Paragraph paragraph in this.document.EnumerateChildrenOfType<Paragraph>().Where((p) => p.HasRevisions))
            {
                Revision current = new Revision(RevisionType.Paragraph);
                current.AddRevisionedParagraph(paragraph);
                this.revisionList.Add(current);
            }
        }

        private bool IsInDletedRow(Inline inline)
        {
            // Only inlines whose parent's parent is a TableCell count; any other nesting returns
            // false.
            TableCell tableCell = inline.Parent.Parent as TableCell;
            if (tableCell == null)
            {
                return false;
            }

            return tableCell.Row.IsDeleted;
        }

        private bool IsInInsertedRow(Inline inline)
        {
            TableCell tableCell = inline.Parent.Parent as TableCell;
            if (tableCell == null)
            {
                return false;
            }

            return tableCell.Row.IsInserted;
        }

        private void RecalculateTableRevisions()
        {
            foreach (Table table in this.Document.EnumerateChildrenOfType<Table>())
            {
                if (this.ShouldCheckTableRowsForRevisions(table))
                {
                    // The flags remember which kind of run is open, and a switch between inserted
                    // and deleted rows flushes the run. For example, rows inserted, inserted,
                    // deleted, unchanged, inserted give [ins, ins], [del] and [ins].
                    bool hasFoundInserted = false;
                    bool hasFoundDeleted = false;
                    Revision revision = new Revision(RevisionType.Table);
                    foreach (TableRow row in table.Rows)
                    {
                        if (row.IsInserted)
                        {
                            if (hasFoundDeleted)
                            {
                                revision = this.FlushTableRevision(revision);
                                hasFoundDeleted = false;
                            }

                            revision.AddLastRevisionedRow(row);
                            hasFoundInserted = true;
                        }
                        else if (row.IsDeleted)
                        {
                            if (hasFoundInserted)
                            {
                                revision = this.FlushTableRevision(revision);
                                hasFoundInserted = false;
                            }

                            revision.AddLastRevisionedRow(row);
                            hasFoundDeleted = true;
                        }
                        else
                        {
                            // An unchanged row ends the run without clearing the flags; a stale
                            // flag only causes a later flush of an empty revision, which adds
                            // nothing.
                            revision = this.FlushTableRevision(revision);
                        }
                    }

                    // Closes a run that reaches the last row; the returned fresh revision is not
                    // needed.
                    this.FlushTableRevision(revision);
                }
            }
        }

        /// <summary>
        /// A non-empty revision is stored and replaced by a new Table revision; an empty one is
        /// handed back unchanged so that it can be reused.
        /// </summary>
        private Revision FlushTableRevision(Revision revision)
        {
            if (!revision.IsEmpty)
            {
                this.revisionList.Add(revision);
                revision = new Revision(RevisionType.Table);
            }

            return revision;
        }

        private bool ShouldCheckTableRowsForRevisions(Table table)
        {
            // Looks at the inline just before the table. When there is no such inline, or it lies
            // inside a revision range in its block container, the rows are not examined.
            DocumentPosition start = new DocumentPosition(this.Document);
            start.MoveToStartOfDocumentElement(table);
            start.MoveToPrevious();
            Inline inlineBeforeTable = start.GetCurrentInline();
            if (inlineBeforeTable == null)
            {
                return false;
            }

            RevisionRangeStart revision = this.Document.GetCurrentRevisionRangeInBlockContainer<RevisionRangeStart>(inlineBeforeTable, false);
            if (revision != null)
            {
                return false;
            }

            return true;
        }

        private void RecalculateFormattingRevisions()
        {
            // Each element kind keeps its own accumulator, so interleaved kinds do not break each
            // other's runs. Consecutive changed spans, for example, stay in one revision across a
            // paragraph boundary when no unchanged span comes between them.
            Revision spanRevision = new Revision(RevisionType.Formatting);
            Revision paragraphRevision = new Revision(RevisionType.Formatting);
            Revision cellRevision = new Revision(RevisionType.Formatting);
            Revision rowRevision = new Revision(RevisionType.Formatting);
            Revision tableRevision = new Revision(RevisionType.Formatting);
            Revision sectionRevision = new Revision(RevisionType.Formatting);

            DocumentElement currentElement = this.Document;
            while (currentElement != null)
            {
                if (currentElement is Span)
                {
                    this.ProcessDocumentElement(currentElement, ref spanRevision);
                }
                else if (currentElement is Paragraph)
                {
                    this.ProcessDocumentElement(currentElement, ref paragraphRevision);
                }
                else if (currentElement is TableCell)
                {
                    this.ProcessDocumentElement(currentElement, ref cellRevision);
                }
                else if (currentElement is TableRow)
                {
                    this.ProcessDocumentElement(currentElement, ref rowRevision);
                }
                else if (currentElement is Table)
                {
                    this.ProcessDocumentElement(currentElement, ref tableRevision);
                }
                else if (currentElement is Section)
                {
                    this.ProcessDocumentElement(currentElement, ref sectionRevision);
                }

                currentElement = this.GetNextElementForRevision(currentElement);
            }

            // Stores any runs still open when the walk reaches the end of the document.
            this.FlushRevision(ref spanRevision);
            this.FlushRevision(ref paragraphRevision);
            this.FlushRevision(ref cellRevision);
            this.FlushRevision(ref rowRevision);
            this.FlushRevision(ref tableRevision);
            this.FlushRevision(ref sectionRevision);
        }

        /// <summary>
        /// A changed element joins the open run when it carries the same change; otherwise the run
        /// is flushed first. An unchanged element only ends the run. The ref parameter lets a flush
        /// replace the caller's accumulator.
        /// </summary>
        private void ProcessDocumentElement(DocumentElement currentElement, ref Revision revision)
        {
            if (currentElement.Properties.HasRevisions)
            {
                if (!revision.IsSameFromattingRevision(currentElement))
                {
                    this.FlushRevision(ref revision);
                }

                revision.AddLastFormattedElement(currentElement);
            }
            else
            {
                this.FlushRevision(ref revision);
            }
        }

        /// <summary>
        /// Stores a non-empty revision and swaps in a new Formatting revision, leaving an empty one
        /// in place.
        /// </summary>
        private void FlushRevision(ref Revision revision)
        {
            if (!revision.IsEmpty)
            {
                this.revisionList.Add(revision);
                revision = new Revision(RevisionType.Formatting);
            }
        }

        /// <summary>
        /// Pre-order traversal: the first child if there is one, otherwise the next sibling,
        /// otherwise the nearest ancestor's next sibling, and null after the last element. For
        /// example, the last span of a paragraph leads to the paragraph's next sibling.
        /// </summary>
        private DocumentElement GetNextElementForRevision(DocumentElement de)
        {
            if (de.Children != null && de.Children.Any())
            {
                return de.Children.First();
            }
            else
            {
                DocumentElement result = de.NextSibling;
                // A sibling with a different parent is treated as no sibling, which sends the walk
                // up a level.
                if (result != null && de.Parent != result.Parent)
                {
                    result = null;
                }

                while (result == null && de.Parent != null)
                {
                    //go up one level
                    de = de.Parent;
                    result = de.NextSibling;
                }
                return result;
            }
        }

        public void RecalculateRange(DocumentPosition start, DocumentPosition end)
        {
            // The start and end positions are not used; the whole list is rebuilt without sorting
            // being skipped and without setting isValid.
            this.Recalculate();
        }

        private int RevisionComparison(Revision r1, Revision r2)
        {
            // Reading SelectionRange here can build each revision's selection lazily. Ties on both
            // start and end fall back to the RevisionType enum order.
            int result = r1.SelectionRange.StartPosition.CompareTo(r2.SelectionRange.StartPosition);

            if (result != 0)
            {
                return result;
            }

            result = r1.SelectionRange.EndPosition.CompareTo(r2.SelectionRange.EndPosition);
            if (result != 0)
            {
                return result;
            }

            return r1.Type.CompareTo(r2.Type);
        }
    }
}
