/*
 * Collects the document elements that make up one revision, keeping them in the container that
 * matches its Type. Structure revisions hold revision range starts, Formatting revisions hold
 * elements whose properties changed, Table revisions hold rows, and Paragraph revisions hold a
 * single paragraph. RevisionInfo, IsEmpty, RevisionElements and the selection all read only the
 * container for the current Type, and use its first and last entries. The selection range and
 * selection are built on first read and cached. The add methods for ranges, formatted elements and
 * rows clear the cache flag, so the next read rebuilds both.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Model.Revisions
{
    /// <summary>
    /// Used for calculating <see cref="Revision"/>s.
    /// </summary>
    public class Revision
    {
        /// <summary>
        /// Starts false, so the first read of SelectionRange or Selection always runs
        /// CalculateSelectionRange, which sets selectionRange and selection together.
        /// </summary>
        private bool isSelectionRangeValid;
        private SelectionRange selectionRange;
        private DocumentSelection selection;

        /// <summary>
        /// Determines the type of revision that this instance represents.
        /// </summary>
        public RevisionType Type { get; private set; }
        /// <summary>
        /// Used only for Structure revisions, and stays null until the first range is added; the
        /// selection runs from the first start to the paired end of the last.
        /// </summary>
        internal LinkedList<RevisionRangeStart> RevisionRanges { get; private set; }

        /// <summary>
        /// Used only for Formatting revisions; IsSameFromattingRevision compares every new
        /// candidate with the first element here.
        /// </summary>
        internal LinkedList<DocumentElement> FormattedElements { get; private set; }
        /// <summary>
        /// Used only for Table revisions; rows are only appended, in document order.
        /// </summary>
        internal LinkedList<TableRow> RevisionedRows { get; private set; }

        /// <summary>
        /// Used only for Paragraph revisions; it holds at most one paragraph.
        /// </summary>
        internal Paragraph RevisionedParagraph { get; private set; }

        /// <summary>
        ///     SelectionRange that can be used to display current "revision" in the UI.
        /// </summary>
        public SelectionRange SelectionRange
        {
            get
            {
                // The getter is lazy, so reading it can walk the document to build positions;
                // later reads reuse the result until an add method invalidates it.
                if (!this.isSelectionRangeValid)
                {
                    this.CalculateSelectionRange();
                }
                return this.selectionRange;
            }
        }

        /// <summary>
        ///     DocumentSelection that can be used to display current "revision" in the UI.
        /// </summary>
        internal DocumentSelection Selection
        {
            get
            {
                if (!this.isSelectionRangeValid)
                {
                    this.CalculateSelectionRange();
                }
                return this.selection;
            }
        }

        /// <summary>
        ///     Gets the revision information associated with the current revision.
        /// </summary>
        public RevisionInfo RevisionInfo
        {
            get
            {
                // The info comes from the first element of the container matching Type, and stays
                // null when that container is missing or empty. For example, a Formatting revision
                // whose only data is RevisionRanges returns null.
                RevisionInfo info = null;
                if (this.Type == RevisionType.Structure)
                {
                    if (this.RevisionRanges != null && this.RevisionRanges.Any())
                    {
                        info = this.RevisionRanges.First.Value.RevisionInfo;
                    }
                }
                else if (this.Type == RevisionType.Formatting)
                {
                    if (this.FormattedElements != null && this.FormattedElements.Any())
                    {
                        info = this.FormattedElements.First.Value.RevisionInfo;
                    }
                }
                else if (this.Type == RevisionType.Table)
                {
                    if (this.RevisionedRows != null && this.RevisionedRows.Any())
                    {
                        // Rows and paragraphs keep their info inside ElementRevisionInfo rather
                        // than directly on the element.
                        info = this.RevisionedRows.First.Value.ElementRevisionInfo.RevisionInfo;
                    }
                }
                else if (this.Type == RevisionType.Paragraph)
                {
                    if (this.RevisionedParagraph != null)
                    {
                        info = this.RevisionedParagraph.ElementRevisionInfo.RevisionInfo;
                    }
                }

                return info;
            }
        }

        /// <summary>
        /// Gets whether there are any revisions of the specified type inthe document.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                // A revision counts as empty unless the container for its own Type has content.
                // For example, a Table revision with FormattedElements filled but no rows still
                // returns true.
                if (this.Type == RevisionType.Structure && this.RevisionRanges != null && this.RevisionRanges.Any())
                {
                    return false;
                }
                else if (this.Type == RevisionType.Formatting && this.FormattedElements != null &&
                    this.FormattedElements.Any())
                {
                    return false;
                }
                else if (this.Type == RevisionType.Table && this.RevisionedRows != null && this.RevisionedRows.Any())
                {
                    return false;
                }
                else if (this.Type == RevisionType.Paragraph && this.RevisionedParagraph != null)
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Gets the current revision elements.
        /// </summary>
        public IEnumerable<DocumentElement> RevisionElements
        {
            get
            {
                // The Formatting branch returns the live list, while the other branches wrap or
                // cast it; null comes back when the matching container was never created.
                if (this.Type == RevisionType.Structure && this.RevisionRanges != null)
                {
                    return this.RevisionRanges.CastCovariant<RevisionRangeStart, DocumentElement>();
                }
                else if (this.Type == RevisionType.Formatting && this.FormattedElements != null)
                {
                    return this.FormattedElements;
                }
                else if (this.Type == RevisionType.Table && this.RevisionedRows != null)
                {
                    return this.RevisionedRows.CastCovariant<TableRow, DocumentElement>();
                }
                else if (this.Type == RevisionType.Paragraph && this.RevisionedParagraph != null)
                {
                    // The single paragraph is wrapped in a one-element list so that callers always
                    // get a sequence.
                    LinkedList<Paragraph> list = new LinkedList<Paragraph>();
                    list.AddLast(this.RevisionedParagraph);
                    return list.CastCovariant<Paragraph, DocumentElement>();
                }

                return null;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Revision"/> class.
        /// </summary>
        public Revision(RevisionType type)
        {
            this.Type = type;
        }

        /// <summary>
        /// Builds a start and end position in the root document of the revision's elements, using
        /// rules that depend on Type, then wraps the range in a DocumentSelection and marks the
        /// cache valid.
        /// </summary>
        private void CalculateSelectionRange()
        {
            if (this.Type == RevisionType.Structure)
            {
                this.selectionRange = new SelectionRange();
                if (this.RevisionRanges != null)
                {
                    RevisionRangeStart firstStart = this.RevisionRanges.First();
                    // The end comes from the last range start's paired End, not from a stored end
                    // marker; the cast expects that pair to be a RevisionRangeEnd.
                    RevisionRangeEnd lastEnd = (RevisionRangeEnd)this.RevisionRanges.Last().End;
                    RadDocument doc = firstStart.GetRootDocument();
                    this.selectionRange.StartPosition = new DocumentPosition(doc);
                    this.selectionRange.StartPosition.MoveToInline(firstStart);
                    this.selectionRange.EndPosition = new DocumentPosition(doc);
                    this.selectionRange.EndPosition.MoveToInline(lastEnd);
                    // Stepping past the end marker makes the range cover the marker itself, not
                    // stop just before it.
                    this.selectionRange.EndPosition.MoveToNext();
                    // When the range ends at the end of a deleted paragraph, the paragraph symbol
                    // is flagged as selected so the deleted paragraph mark is shown as part of the
                    // revision.
                    if (DocumentPosition.IsAtParagraphEnd(this.selectionRange.EndPosition) &&
                       this.selectionRange.EndPosition.GetCurrentParagraphBox().AssociatedParagraph.IsDeleted)
                    {
                        this.selectionRange.IsLastParagraphSymbolSelected = true;
                    }
                }
            }
            else if (this.Type == RevisionType.Formatting)
            {
                this.selectionRange = new SelectionRange();
                if (this.FormattedElements != null)
                {
                    DocumentElement firstElement = this.FormattedElements.First();
                    DocumentElement lastElement = this.FormattedElements.Last();
                    RadDocument doc = firstElement.GetRootDocument();
                    this.selectionRange.StartPosition = new DocumentPosition(doc);
                    this.selectionRange.StartPosition.MoveToStartOfDocumentElement(firstElement);
                    this.selectionRange.EndPosition = new DocumentPosition(doc);
                    // The end goes to the start of the element after the last one, so the last
                    // formatted element is fully covered.
                    this.selectionRange.EndPosition.MoveToStartOfNextDocumentElement(lastElement);
                }
            }
            else if (this.Type == RevisionType.Table)
            {
                this.selectionRange = new SelectionRange();
                if (this.RevisionedRows != null)
                {
                    TableRow firstElement = this.RevisionedRows.First();
                    TableRow lastElement = this.RevisionedRows.Last();
                    RadDocument doc = firstElement.GetRootDocument();
                    this.selectionRange.StartPosition = new DocumentPosition(doc);
                    this.selectionRange.StartPosition.MoveToStartOfDocumentElement(firstElement);
                    this.selectionRange.EndPosition = new DocumentPosition(doc);
                    // For rows, the end is placed at the end of the last row instead of at the
                    // start of what follows.
                    this.selectionRange.EndPosition.MoveToEndOfDocumentElement(lastElement);
                }
            }
            else if (this.Type == RevisionType.Paragraph)
            {
                this.selectionRange = new SelectionRange();
                if (this.RevisionedParagraph != null)
                {
                    RadDocument doc = this.RevisionedParagraph.GetRootDocument();
                    this.selectionRange.StartPosition = new DocumentPosition(doc);
                    // Both positions sit at the paragraph end, giving an empty range at the
                    // paragraph mark, which is where a paragraph revision is shown.
                    this.selectionRange.StartPosition.MoveToEndOfDocumentElement(this.RevisionedParagraph);
                    this.selectionRange.EndPosition = new DocumentPosition(doc);
                    this.selectionRange.EndPosition.MoveToEndOfDocumentElement(this.RevisionedParagraph);
                }
            }

            this.selection = null;
            if (this.selectionRange != null)
            {
                // The selection is tied to the document that owns the range's start position.
                this.selection = new DocumentSelection(this.selectionRange.StartPosition.DocumentBox.AssociatedDocument);
                this.selection.AddSelectionRange(this.selectionRange);
            }

            // Set only after both fields are rebuilt, so a read that fails partway leaves the
            // cache invalid.
            this.isSelectionRangeValid = true;
        }

        private void InvalidateSelectionrange()
        {
            this.isSelectionRangeValid = false;
        }

        /// <summary>
        /// Prepending lets a caller grow the range list backwards; the list is created on first
        /// use.
        /// </summary>
        internal void AddFirstRevisionRange(RevisionRangeStart start)
        {
            InvalidateSelectionrange();

            if (this.RevisionRanges == null)
            {
                this.RevisionRanges = new LinkedList<RevisionRangeStart>();
            }

            this.RevisionRanges.AddFirst(start);
        }

        /// <summary>
        /// Appends a range start, creating the list on first use and invalidating the cached
        /// selection.
        /// </summary>
        internal void AddLastRevisionRange(RevisionRangeStart start)
        {
            InvalidateSelectionrange();

            if (this.RevisionRanges == null)
            {
                this.RevisionRanges = new LinkedList<RevisionRangeStart>();
            }

            this.RevisionRanges.AddLast(start);
        }

        /// <summary>
        /// Appends at the end, so the selection end moves to the element after this one on the next
        /// read.
        /// </summary>
        internal void AddLastFormattedElement(DocumentElement element)
        {
            InvalidateSelectionrange();

            if (this.FormattedElements == null)
            {
                this.FormattedElements = new LinkedList<DocumentElement>();
            }

            this.FormattedElements.AddLast(element);
        }

        /// <summary>
        /// Prepends, which moves the selection start to this element on the next read.
        /// </summary>
        internal void AddFirstFormattedElement(DocumentElement element)
        {
            InvalidateSelectionrange();

            if (this.FormattedElements == null)
            {
                this.FormattedElements = new LinkedList<DocumentElement>();
            }

            this.FormattedElements.AddFirst(element);
        }

        /// <summary>
        /// Appends a row; RevisionCollection calls this only with rows of a single kind, either all
        /// inserted or all deleted, per revision.
        /// </summary>
        internal void AddLastRevisionedRow(TableRow row)
        {
            InvalidateSelectionrange();

            if (this.RevisionedRows == null)
            {
                this.RevisionedRows = new LinkedList<TableRow>();
            }

            this.RevisionedRows.AddLast(row);
        }

        /// <summary>
        /// Throws unless Type is Formatting. An empty revision accepts any element; otherwise the
        /// element must carry the same property change as the first element already stored, judged
        /// by DocumentElementPropertiesBase.HasSameChange.
        /// </summary>
        internal bool IsSameFromattingRevision(DocumentElement element)
        {
            if (this.Type != RevisionType.Formatting)
            {
                throw new InvalidOperationException("Cannot add formatting element to a revision of type: " + this.Type.ToString());
            }

            if (this.FormattedElements == null || !this.FormattedElements.Any())
            {
                return true;
            }

            DocumentElement firstFormatted = this.FormattedElements.First.Value;
            bool samePropertyChange = DocumentElementPropertiesBase.HasSameChange(firstFormatted.Properties, element.Properties);
            return samePropertyChange;
        }

        /// <summary>
        /// Replaces any earlier paragraph, so each Paragraph revision refers to exactly one
        /// paragraph.
        /// </summary>
        internal void AddRevisionedParagraph(Paragraph paragraph)
        {
            this.RevisionedParagraph = paragraph;
        }
    }
}
