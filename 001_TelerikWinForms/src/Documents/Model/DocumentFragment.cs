namespace Telerik.WinForms.Documents.Model
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Linq;
    using Telerik.WinForms.Documents.DocumentStructure;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Lists;
    using Telerik.WinForms.Documents.Model.Fields;
    using Telerik.WinForms.Documents.Model.Revisions;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.Selection;

    /// <summary>
    /// Represents a collection of DocumentElements.
    /// </summary>
    public class DocumentFragment
    {
        /// <summary>
        /// When false, FixUncopyableElements and FixAnnotationRanges remove every inline or
        /// annotation marker whose IsCopyable is false. Only the selection constructors change it;
        /// the whole-document constructor keeps the default of true.
        /// </summary>
        private bool includeNonCopyableAnnotationMarkers = true;
        /// <summary>
        /// When true, a range that starts or ends inside an insert or delete revision gets shallow
        /// copies of that revision's start or end marker, so the copied text stays inside a
        /// matching revision range.
        /// </summary>
        private bool expandPartialRevisionRanges;

        /// <summary>
        /// Only creates empty collections. CreateDeepCopy and CreateFromInline start from here, so
        /// their style dictionaries stay empty unless Add finds a root document.
        /// </summary>
        internal DocumentFragment()
        {
            this.DocumentElementsList = new List<DocumentElement>();
            this.Styles = new Dictionary<string, StyleDefinition>();
            this.ListStyles = new Dictionary<int, ListStyle>();
            this.DocumentLists = new Dictionary<int, DocumentList>();
            this.NumberingStyles = new Dictionary<string, StyleDefinition>();
        }

        /// <summary>
        /// The task of initializing a DocumentFragment is of O(1) complexity.
        /// However if the RadDocument has many Styles, ListStyles and DocumentLists, many of these Styles, ListStyles and DocumentLists will be included in the DocumentFragment.
        /// 
        /// The task of adding a DocumentElement is also of O(1) complexity.
        /// To build a DocumentFragment using the Add method is near to the most efficient build method. The only more efficient building method is to get the 
        /// mutable children list of a DocumentFragment with the Children property and then add the elements to it.
        /// </summary>
        /// <param name="document">The document, where the elements are selected from.</param>
        public DocumentFragment(RadDocument document)
            : this()
        {
            // Only the blocks of each section are added, not the sections themselves, so the
            // fragment holds one flat run of deep-copied blocks.
            foreach (Section currentSection in document.Sections)
            {
                foreach (Block block in currentSection.Blocks)
                {
                    this.Add(block.CreateDeepCopy());
                }
            }

            // Every style, list style and list of the document is copied, whatever Add may already
            // have collected, so the fragment carries the full style set even when few of them are
            // used.
            this.AddAllStylesFromDocument(document);
            this.AddAllListStylesFromDocument(document);
            this.AddAllDocumentListsFromDocument(document);

            // Starting at index 0 scans every copied block, so the copied start and end markers
            // are paired among themselves through RadDocument.PairAnnotationRanges.
            this.PairAnnotationRanges(0);

            // True only when the last block of the last section is a paragraph; a document ending
            // in a table gives false. The "is Section" test also yields false when Sections.Last
            // is null.
            this.IsLastParagraphClosed = document.Sections.Last is Section && document.Sections.Last.Blocks.Last is Paragraph;
        }

        /// <summary>
        /// Creates a DocumentFragment from the current DocumentSelection.
        /// </summary>
        /// <param name="documentSelection">The selection, where the elements are selected from.</param>
        public DocumentFragment(DocumentSelection documentSelection)
            : this(documentSelection, true, false)
        {
        }

        /// <summary>
        /// Creates a DocumentFragment from the current DocumentSelection..
        /// </summary>
        /// <param name="documentSelection">The selection, where the elements are selected from.</param>
        /// <param name="includeNonCopyableAnnotationMarkers">Copies or not NonCopyable Annotation Markers.</param>
        public DocumentFragment(DocumentSelection documentSelection, bool includeNonCopyableAnnotationMarkers)
            : this(documentSelection, includeNonCopyableAnnotationMarkers, false)
        {
        }

        /// <summary>
        /// Creates a DocumentFragment from the current DocumentSelection..
        /// </summary>
        /// <param name="documentSelection">The selection, where the elements are selected from.</param>
        /// <param name="includeNonCopyableAnnotationMarkers">Copies or not NonCopyable Annotation Markers.</param>
        internal DocumentFragment(DocumentSelection documentSelection, bool includeNonCopyableAnnotationMarkers, bool expandPartialRevisionRanges)
            : this()
        {
            // Both flags must be set before AddDocumentSelection runs, because the revision
            // expansion and the marker cleanup read them during that call.
            this.expandPartialRevisionRanges = expandPartialRevisionRanges;
            this.includeNonCopyableAnnotationMarkers = includeNonCopyableAnnotationMarkers;

            this.AddDocumentSelection(documentSelection);
            // Runs only after all ranges are copied, so tables assembled from separate cell or row
            // selections are adjusted with their final rows and cells.
            this.FixTableRowsAndColumnsCount();

            // Styles and lists are looked up in the document of the first range only. An empty
            // selection gives a null range, GetDocumentFromSelectionRange then returns null, and
            // AddUsedDocumentStyles does nothing.
            SelectionRange firstRange = documentSelection.Ranges.First;
            RadDocument document = this.GetDocumentFromSelectionRange(firstRange);
            this.AddUsedDocumentStyles(document);
        }

        /// <summary>
        /// Passing null neighbours means a selected table cell is copied as its children only,
        /// because ShouldCopyOnlyTableCellChildren returns true when both neighbours are null. This
        /// path runs neither annotation pairing nor the uncopyable and unpaired marker cleanup.
        /// </summary>
        internal DocumentFragment(SelectionRange selectionRange, bool includeNonCopyableAnnotationMarkers, bool expandPartialRevisionRanges)
            : this()
        {
            this.expandPartialRevisionRanges = expandPartialRevisionRanges;
            this.includeNonCopyableAnnotationMarkers = includeNonCopyableAnnotationMarkers;

            this.SplitAndAddSelectionRange(selectionRange, null, null);
            this.FixTableRowsAndColumnsCount();

            RadDocument document = this.GetDocumentFromSelectionRange(selectionRange);
            this.AddUsedDocumentStyles(document);
        }

        /// <summary>
        /// Holds the top-level copies in order. Adding directly to this list, as CreateDeepCopy
        /// does, skips the style lookup that Add performs.
        /// </summary>
        internal IList<DocumentElement> DocumentElementsList { get; private set; }

        internal Dictionary<string, StyleDefinition> Styles { get; private set; }
        internal Dictionary<int, ListStyle> ListStyles { get; private set; }
        internal Dictionary<int, DocumentList> DocumentLists { get; private set; }
        /// <summary>
        /// Filled only by AddListsFromElement, with the styles that list styles reach through
        /// NumStyleLink. Unlike the other dictionaries, its setter is internal.
        /// </summary>
        internal Dictionary<string, StyleDefinition> NumberingStyles { get; set; }

        /// <summary>
        /// Set when the copied content ends with a paragraph end: a copied span ending in "\r\n", a
        /// selected last paragraph of a section, or a whole document whose last block is a
        /// paragraph.
        /// </summary>
        public bool IsLastParagraphClosed { get; internal set; }

        /// <summary>
        /// The list is assigned in every constructor, so in practice this is a count check; the
        /// null branch only reports true.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                if (this.DocumentElementsList != null)
                {
                    return this.DocumentElementsList.Count == 0;
                }

                return true;
            }
        }

        internal DocumentElement Last
        {
            get
            {
                if (!this.IsEmpty)
                {
                    return this.DocumentElementsList[this.DocumentElementsList.Count - 1];
                }

                return null;
            }
        }

        internal DocumentElement First
        {
            get
            {
                if (!this.IsEmpty)
                {
                    return this.DocumentElementsList[0];
                }

                return null;
            }
        }

        /// <summary>
        /// An empty selection leaves the fragment untouched, and the marker cleanup below is
        /// skipped too.
        /// </summary>
        private void AddDocumentSelection(DocumentSelection documentSelection)
        {
            if (!documentSelection.IsEmpty)
            {
                var lastIndexOfPairingAnnotationRanges = 0;

                // The ranges are copied to an array so each range can be passed together with its
                // previous and next neighbour, which the table-cell merging logic needs.
                var ranges = documentSelection.Ranges.ToArray();
                var rangesCount = ranges.Length;

                for (int i = 0; i < rangesCount; i++)
                {
                    var previousRange = i > 0 ? ranges[i - 1] : null;
                    var nextRange = i + 1 < rangesCount ? ranges[i + 1] : null;

                    SplitAndAddSelectionRange(ranges[i], previousRange, nextRange);

                    // A row selection, or a cell merged into the table already at the end of the
                    // list, adds no new element. Pairing from the saved index would then rescan the
                    // whole table or find nothing, so only the newest row is paired.
                    if (ranges[i].SelectedElement is TableRow || this.DocumentElementsList.Count == lastIndexOfPairingAnnotationRanges)
                    {
                        this.PairAnnotationRangesForLastRow();
                    }
                    else
                    {
                        // Pairs only the elements this range appended, so markers added by earlier
                        // ranges are not paired a second time.
                        this.PairAnnotationRanges(lastIndexOfPairingAnnotationRanges);
                    }

                    // Records where the next range's elements will begin.
                    lastIndexOfPairingAnnotationRanges = this.DocumentElementsList.Count;
                }

                // Both fixes run once, after every range has been added and paired, so the
                // IsPaired checks in FixAnnotationRanges see the final pairing state.
                this.FixUncopyableElements();
                this.FixAnnotationRanges();
            }
        }

        /// <summary>
        /// Only the element's own StyleName is collected here, and only when the element has a root
        /// document; styles of descendants and lists are gathered later by AddUsedDocumentStyles.
        /// </summary>
        internal void Add(DocumentElement element)
        {
            this.DocumentElementsList.Add(element);

            RadDocument document = element.GetRootDocument();

            if (document != null)
            {
                this.AddStyleFromElement(element, document);
            }
        }

        internal void AddRange(IEnumerable<DocumentElement> range)
        {
            foreach (DocumentElement e in range)
            {
                this.Add(e);
            }
        }

        private void RemoveLast()
        {
            this.DocumentElementsList.RemoveAt(this.DocumentElementsList.Count - 1);
        }

        /// <summary>
        /// Elements are deep-copied straight into the new list, bypassing Add, so the copy has no
        /// styles, list styles or lists; only IsLastParagraphClosed is carried over. The markers
        /// are then paired within the copy.
        /// </summary>
        internal DocumentFragment CreateDeepCopy()
        {
            var documentFragment = new DocumentFragment
            {
                IsLastParagraphClosed = this.IsLastParagraphClosed
            };

            foreach (DocumentElement element in this.DocumentElementsList)
            {
                documentFragment.DocumentElementsList.Add(element.CreateDeepCopy());
            }
            documentFragment.PairAnnotationRanges(0);

            return documentFragment;
        }

        public IEnumerable<T> EnumerateChildrenOfType<T>() where T : DocumentElement
        {
            foreach (var item in this.DocumentElementsList)
            {
                foreach (var child in item.EnumerateChildrenOfType<T>())
                {
                    yield return child;
                }
            }
        }

        /// <summary>
        /// Builds a complete RadDocument from the fragment and selects all of it, so the text
        /// follows the document's own selection-text rules at the cost of a full insert.
        /// </summary>
        public string GetText()
        {
            var document = this.ToDocument();
            document.Selection.SelectAll();

            return document.Selection.GetSelectedText();
        }

        /// <summary>
        /// Returns a new RadDocument object built from the DocumentFragment.
        /// </summary>
        public RadDocument ToDocument()
        {
            var document = new RadDocument();
            // The new document is empty, so it receives exactly the fragment's elements and
            // whatever styles InsertFragmentPublicSubstitute takes from it.
            document.InsertFragmentPublicSubstitute(this);

            return document;
        }

        [Conditional("DEBUG")]
        private void PrintDebug()
        {
        }

        [Conditional("DEBUG")]
        private static void PrintDebugDocumentElement(DocumentElement element, string spaces = "")
        {
            foreach (var item in element.Children)
            {
            }
        }

        /// <summary>
        /// Lazily flattens every top-level element into its inlines, depth first and in document
        /// order.
        /// </summary>
        internal IEnumerable<Inline> GetInlines()
        {
            foreach (var item in this.DocumentElementsList)
            {
                foreach (var inline in GetInlinesElement(item))
                {
                    yield return inline;
                }
            }
        }

        /// <summary>
        /// Recursion stops at the first Inline it meets, so children of an inline are not visited;
        /// elements with null Children yield nothing.
        /// </summary>
        private static IEnumerable<Inline> GetInlinesElement(DocumentElement element)
        {
            if (element is Inline)
            {
                yield return (Inline)element;
            }
            else
            {
                if (element.Children != null)
                {
                    foreach (var item in element.Children)
                    {
                        foreach (var inline in GetInlinesElement(item))
                        {
                            yield return inline;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Creates a document fragment containing the inline.
        /// </summary>
        public static DocumentFragment CreateFromInline(Inline inline)
        {
            // The inline itself is added, not a copy and not wrapped in a paragraph, and styles
            // are gathered only if the inline already belongs to a document.
            if (inline == null)
            {
                throw new ArgumentNullException("inline");
            }

            var documentFragment = new DocumentFragment();
            documentFragment.Add(inline);
            return documentFragment;
        }

        private void SplitAndAddSelectionRange(SelectionRange range, SelectionRange previousRange, SelectionRange nextRange)
        {
            // The count before this range lets the revision expansion find the first element this
            // range appended.
            int currentDocumentElementCount = this.DocumentElementsList.Count;

            if (range.SelectedElement == null)
            {
                //// the whole range should be copied
                List<SelectionRange> subRanges = SelectionRangeCollection.SplitRangeToParagraphsAndTables(range, false);
                // Plain ranges are split into paragraph and table pieces; the last piece is
                // flagged because AddSelectionRange handles an empty trailing paragraph copy
                // differently for it.
                var lastRange = subRanges.Last();
                foreach (var subRange in subRanges)
                {
                    // The object casts force a reference comparison, so only the very last piece
                    // gets true.
                    this.AddSelectionRange(subRange, (object)lastRange == (object)subRange);
                }
            }
            else
            {
                this.AddRangeSelectedElement(range.SelectedElement, previousRange, nextRange);
            }

            // Expansion is skipped when the range appended nothing, since there would be no
            // paragraph to hold the copied markers.
            if (this.expandPartialRevisionRanges && this.DocumentElementsList.Count > currentDocumentElementCount)
            {
                this.ExpandRevisionRanges(range, currentDocumentElementCount);
            }
        }

        /// <summary>
        /// The enclosing revisions are looked up in the source document at the range's start and
        /// end inlines. If the first and last new elements are the same paragraph, it receives both
        /// the start and the end marker.
        /// </summary>
        private void ExpandRevisionRanges(SelectionRange range, int index)
        {
            RadDocument document = range.StartPosition.DocumentBox.AssociatedDocument;

            Inline startInline = range.StartPosition.GetCurrentInline();
            Inline endInline = range.EndPosition.GetCurrentInline();

            Paragraph paragraph = this.DocumentElementsList[index] as Paragraph;
            if (paragraph != null)
            {
                this.AddRevisionsRangesAtStartIfNeeded(startInline, paragraph, document);
            }

            paragraph = this.DocumentElementsList.Last() as Paragraph;
            if (paragraph != null)
            {
                this.AddRevisionsRangesAtEndIfNeeded(endInline, paragraph, document);
            }
        }

        /// <summary>
        /// A delete revision wins over an insert one. The start marker copy goes before the
        /// paragraph's first inline, so the whole copied start lies inside the revision.
        /// </summary>
        private void AddRevisionsRangesAtStartIfNeeded(Inline startInline, Paragraph parent, RadDocument document)
        {
            if (!this.expandPartialRevisionRanges)
            {
                return;
            }

            DeleteRangeStart deleteRangeStart = document.GetCurrentRevisionRangeInBlockContainer<DeleteRangeStart>(startInline, false);
            if (deleteRangeStart != null)
            {
                parent.Children.AddBefore(parent.Inlines.First, deleteRangeStart.CreateShallowCopy());
                return;
            }

            InsertRangeStart insertRangeStart = document.GetCurrentRevisionRangeInBlockContainer<InsertRangeStart>(startInline, false);
            if (insertRangeStart != null)
            {
                parent.Children.AddBefore(parent.Inlines.First, insertRangeStart.CreateShallowCopy());
            }
        }

        /// <summary>
        /// The end marker copy is appended after the paragraph's last inline, closing the revision
        /// range the copied text ended inside.
        /// </summary>
        private void AddRevisionsRangesAtEndIfNeeded(Inline endInline, Paragraph parent, RadDocument document)
        {
            if (!this.expandPartialRevisionRanges)
            {
                return;
            }

            DeleteRangeStart deleteRangeStart = document.GetCurrentRevisionRangeInBlockContainer<DeleteRangeStart>(endInline, false);
            if (deleteRangeStart != null)
            {
                parent.Children.Add(deleteRangeStart.End.CreateShallowCopy());
                return;
            }

            InsertRangeStart insertRangeStart = document.GetCurrentRevisionRangeInBlockContainer<InsertRangeStart>(endInline, false);
            if (insertRangeStart != null)
            {
                parent.Children.Add(insertRangeStart.End.CreateShallowCopy());
            }
        }

        // the text only ranges will be copied and the blocks will be copied during the next iteration
        private void AddSelectionRange(SelectionRange range, bool isLastRangeFromSecondarySplit)
        {
            // Pieces produced by the split that carry a selected element, such as tables, are
            // copied whole with no neighbours.
            if (range.SelectedElement != null)
            {
                this.AddRangeSelectedElement(range.SelectedElement, null, null);
            }
            else
            {
                DocumentPosition startPosition = range.StartPosition;
                DocumentPosition endPosition = range.EndPosition;
                Inline startInline = startPosition.GetCurrentInline();
                Inline endInline = endPosition.GetCurrentInline();

                // A collapsed range at the last paragraph of a section copies no text; at most a
                // section copy is added.
                if (startPosition == endPosition && range.IsLastParagraphInSectionSelected)
                {
                    this.AddSectionIfLastParagraphInSection(startInline.Parent);
                }
                else
                {
                    // The start paragraph's shallow copy is added at once; later inlines are added
                    // to the same object, so it fills in place.
                    DocumentElement startinlineParentCopy = startInline.Parent.CreateShallowCopy();
                    this.Add(startinlineParentCopy);

                    // Copies only the part of the start inline from the start position onward,
                    // clipped to the end position.
                    Inline importantInline = startInline.CopyFromPositionToEndOfInline(startPosition, endPosition);
                    if (importantInline != null)
                    {
                        this.AddInlineToParent(startinlineParentCopy, importantInline);
                    }

                    // Single-inline case: the start paragraph counts as closed if the copied piece
                    // ends with "\r\n" or the range selects the section's last paragraph.
                    if (startInline == endInline)
                    {
                        if (CheckIfInlineEndsWithNewLine(importantInline) || range.IsLastParagraphInSectionSelected)
                        {
                            this.IsLastParagraphClosed = true;
                            this.AddSectionIfLastParagraphInSection(startInline.Parent);
                        }
                    }
                    else
                    {
                        // When the range crosses into another section, the start paragraph may end
                        // its section, so a section copy is recorded after it.
                        if (startPosition.GetCurrentSectionBox().AssociatedSection != endPosition.GetCurrentSectionBox().AssociatedSection)
                        {
                            this.AddSectionIfLastParagraphInSection(startInline.Parent);
                        }

                        // Copies the remaining inlines of the start paragraph, stopping at the end
                        // inline or at the paragraph's end.
                        var copiedInline = startInline.NextSibling as Inline;

                        while (copiedInline != null && copiedInline.Parent == startInline.Parent && copiedInline != endInline)
                        {
                            this.AddInlineToParent(startinlineParentCopy, copiedInline.CreateShallowCopy());
                            copiedInline = copiedInline.NextSibling as Inline;
                        }

                        // Example: from the middle of P1 to the middle of P4, P1 is partial, P2
                        // and P3 are deep-copied whole, and P4 gets a shallow copy holding its
                        // inlines before the end inline plus the clipped end inline. Each whole
                        // block may be followed by a section copy.
                        if (startInline.Parent != endInline.Parent)
                        {
                            Block currentBlock = (Block)startInline.Parent.NextSibling;
                            while (currentBlock != endInline.Parent)
                            {
                                this.Add(currentBlock.CreateDeepCopy());

                                this.AddSectionIfLastParagraphInSection(currentBlock);

                                currentBlock = (Block)currentBlock.NextSibling;
                            }

                            // The variable now holds the end paragraph's copy, which is not added
                            // yet; the checks below decide whether it is added.
                            startinlineParentCopy = endInline.Parent.CreateShallowCopy();

                            copiedInline = ((Paragraph)endInline.Parent).Inlines.First;
                            while (copiedInline != endInline)
                            {
                                this.AddInlineToParent(startinlineParentCopy, copiedInline.CreateShallowCopy());

                                copiedInline = copiedInline.NextSibling as Inline;
                            }
                        }

                        // Copies the end inline from its start up to the end position.
                        importantInline = endInline.CopyFromStartOfInlineToEndPosition(endPosition);
                        if (importantInline != null)
                        {
                            this.AddInlineToParent(startinlineParentCopy, importantInline);

                            if (CheckIfInlineEndsWithNewLine(importantInline))
                            {
                                this.IsLastParagraphClosed = true;
                            }
                        }

                        // A different end paragraph is kept when it received inlines, or when it
                        // is empty and this is not the last split piece.
                        if ((!startinlineParentCopy.Children.IsEmpty && startInline.Parent != endInline.Parent)
                             || (!isLastRangeFromSecondarySplit && startinlineParentCopy.Children.IsEmpty))
                        {
                            this.Add(startinlineParentCopy);

                            if (this.IsLastParagraphClosed || range.IsLastParagraphInSectionSelected)
                            {
                                this.AddSectionIfLastParagraphInSection(endInline.Parent);
                            }
                        }
                        else
                        {
                            // if the last paragraph in section is selected we should add copy of the section
                            if (this.IsLastParagraphClosed || (range.IsLastParagraphInSectionSelected && !range.IsLastRange))
                            {
                                if (range.IsLastParagraphInSectionSelected && !range.IsLastRange)
                                {
                                    this.Add(startinlineParentCopy);
                                }

                                this.AddSectionIfLastParagraphInSection(endInline.Parent);
                            }
                            else
                            {
                                // Fix for selection on Shift+Enter in EndParagraph
                                if (startinlineParentCopy.Children.IsEmpty && range.IsLastParagraphSymbolSelected && this.DocumentElementsList.Last() is Section)
                                {
                                    this.Add(startinlineParentCopy);
                                }
                            }

                            // An empty end copy means the range stopped right at a paragraph
                            // boundary, so the fragment is marked as ending with a closed
                            // paragraph.
                            this.IsLastParagraphClosed = startinlineParentCopy.Children.IsEmpty;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Spans with null or empty text are dropped, so clipping at an inline boundary leaves no
        /// empty runs; non-span inlines such as markers are always kept.
        /// </summary>
        private void AddInlineToParent(DocumentElement parent, DocumentElement inline)
        {
            var currentSpan = inline as Span;
            if (currentSpan != null)
            {
                if (!string.IsNullOrEmpty(currentSpan.Text))
                {
                    parent.Children.Add(currentSpan);
                }
            }
            else
            {
                parent.Children.Add(inline);
            }
        }

        /// <summary>
        /// Cells are either unwrapped into their children or merged into a table at the end of the
        /// list. Example: two consecutive cells of one row; the first starts a new table and row,
        /// the second finds the previous cell in the same table and row and joins that row.
        /// </summary>
        private void AddRangeSelectedElement(DocumentElement element, SelectionRange previousRange, SelectionRange nextRange)
        {
            if (element is TableCell)
            {
                var cell = (TableCell)element;
                var cellCopy = (TableCell)cell.CreateDeepCopy();

                var shouldCopyOnlyTableCellChildren = this.ShouldCopyOnlyTableCellChildren(cell, previousRange, nextRange);

                if (shouldCopyOnlyTableCellChildren)
                {
                    foreach (DocumentElement child in cellCopy.Children)
                    {
                        var paragraph = child as Paragraph;
                        if (paragraph != null)
                        {
                            paragraph.CleanEmptySpans();
                        }

                        this.Add(child);
                    }
                }
                else
                {
                    var currentTable = this.Last as Table;
                    if (currentTable == null)
                    {
                        currentTable = new Table();
                        // The new table and row take the source table's and row's properties, so
                        // the copied cell keeps its table formatting.
                        currentTable.CopyPropertiesFrom(cell.Row.Table);

                        var row = new TableRow();
                        row.Cells.Add(cellCopy);
                        row.CopyPropertiesFrom(cell.Row);

                        currentTable.AddRow(row);
                        this.Add(currentTable);
                    }
                    else if (previousRange != null && previousRange.SelectedElement is TableCell previousRangeTableCell && previousRangeTableCell.Parent != null && previousRangeTableCell.Parent.Parent != null)
                    {
                        // A cell from another source table starts a new table. Its row differs
                        // from the previous cell's too, so the next check also adds a new row.
                        if (cell.Parent.Parent != previousRangeTableCell.Parent.Parent)
                        {
                            currentTable = new Table();
                            currentTable.CopyPropertiesFrom(cell.Row.Table);
                            this.Add(currentTable);
                        }

                        if (cell.Parent != previousRangeTableCell.Parent)
                        {
                            var row = new TableRow();
                            row.CopyPropertiesFrom(cell.Row);
                            currentTable.Rows.Add(row);
                        }

                        currentTable.Rows.Last.Cells.Add(cellCopy);
                    }
                }
            }
            else if (element is TableRow)
            {
                // A row joins the table at the end of the list unless the previous range was a row
                // of another table or a different table; then a new table is started.
                var row = (TableRow)element;
                var rowCopy = (TableRow)row.CreateDeepCopy();

                var currentTable = this.Last as Table;
                if (currentTable == null)
                {
                    currentTable = new Table();
                    currentTable.AddRow(rowCopy);
                    currentTable.CopyPropertiesFrom(row.Table);
                    this.Add(currentTable);
                }
                else
                {
                    if (previousRange != null && previousRange.SelectedElement != null)
                    {
                        if ((previousRange.SelectedElement is TableRow previousRangeTableRow && previousRangeTableRow.Parent != null && row.Parent != previousRangeTableRow.Parent) ||
                            (previousRange.SelectedElement is Table previousRangeTable && previousRangeTable != row.Parent))
                        {
                            currentTable = new Table();
                            currentTable.CopyPropertiesFrom(row.Table);
                            this.Add(currentTable);
                        }
                    }

                    currentTable.AddRow(rowCopy);
                }
            }
            else if (element is Table)
            {
                // Whole tables are deep-copied as they are, with no merging.
                var table = (Table)element.CreateDeepCopy();
                this.Add(table);
            }
            else
            {
                this.Add(element.CreateDeepCopy());
            }
        }

        /// <summary>
        /// Cells are unwrapped when they stand alone or when a neighbouring range is a whole table,
        /// a row, or a cell of another table. Example: a lone cell selection gives true and pastes
        /// as plain paragraphs, while a neighbouring cell from the same table gives false.
        /// </summary>
        private bool ShouldCopyOnlyTableCellChildren(TableCell actualCell, SelectionRange previousRange, SelectionRange nextRange)
        {
            var copyOnlyTableCellChildren = previousRange == null && nextRange == null;
            if (copyOnlyTableCellChildren)
            {
                return true;
            }

            if (previousRange != null)
            {
                if (previousRange.RangeType == SelectionRangeType.Table ||
                    previousRange.RangeType == SelectionRangeType.TableRow ||
                    (previousRange.RangeType == SelectionRangeType.TableCell && actualCell.Row.Table != (((TableCell)previousRange.SelectedElement).Row.Table)))
                {
                    return true;
                }
            }

            if (nextRange != null)
            {
                if (nextRange.RangeType == SelectionRangeType.Table ||
                    nextRange.RangeType == SelectionRangeType.TableRow ||
                    (nextRange.RangeType == SelectionRangeType.TableCell && actualCell.Row.Table != (((TableCell)nextRange.SelectedElement).Row.Table)))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Adds an empty section copy as a section break when the paragraph is the last block of
        /// its section and that section is not the document's last one. The check reads layout
        /// boxes, so the source must already be laid out.
        /// </summary>
        private void AddSectionIfLastParagraphInSection(DocumentElement paragraph)
        {
            Section section = paragraph.Parent as Section;

            if (section != null
                && DocumentStructureCollection.GetLastChild(section.Parent.FirstLayoutBox).AssociatedDocumentElement != section
                && DocumentStructureCollection.GetLastChild(section.LastLayoutBox).AssociatedDocumentElement == paragraph)
            {
                this.Add(section.CreateElementCopy());
            }
        }

        /// <summary>
        /// Only spans count; a span whose text ends with "\r\n" marks a closed paragraph.
        /// </summary>
        private static bool CheckIfInlineEndsWithNewLine(Inline inline)
        {
            var span = inline as Span;
            if (span == null)
            {
                return false;
            }

            return span.Text.EndsWith("\r\n");
        }

        /// <summary>
        /// Inlines are gathered into a list before removing, because removing from a parent while
        /// enumerating it would change the collection being enumerated.
        /// </summary>
        private void FixUncopyableElements()
        {
            if (!this.includeNonCopyableAnnotationMarkers)
            {
                for (int i = this.DocumentElementsList.Count - 1; i >= 0; i--)
                {
                    DocumentElement element = this.DocumentElementsList[i];
                    List<Inline> inlines = new List<Inline>();
                    inlines.AddRange(element.EnumerateChildrenOfType<Inline>());
                    foreach (Inline inline in inlines)
                    {
                        if (!inline.IsCopyable)
                        {
                            inline.Parent.Children.Remove(inline);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rules: non-copyable markers go when they are excluded; an unpaired start is removed; an
        /// unpaired end is removed unless CreatePairedStartOnCopy is set. In that case it gets a
        /// new ID and a paired start right before it, so a copy that began inside such a range
        /// keeps a range that starts at the end marker.
        /// </summary>
        private void FixAnnotationRanges()
        {
            for (int i = this.DocumentElementsList.Count - 1; i >= 0; i--)
            {
                DocumentElement element = this.DocumentElementsList[i];
                List<AnnotationRangeMarkerBase> annotationRanges = new List<AnnotationRangeMarkerBase>();
                annotationRanges.AddRange(element.EnumerateChildrenOfType<AnnotationRangeMarkerBase>());
                foreach (AnnotationRangeMarkerBase annotationRange in annotationRanges)
                {
                    if (!this.includeNonCopyableAnnotationMarkers && !annotationRange.IsCopyable)
                    {
                        annotationRange.Parent.Children.Remove(annotationRange);
                    }
                    else if (!annotationRange.IsPaired)
                    {
                        if (annotationRange is AnnotationRangeStart)
                        {
                            annotationRange.Parent.Children.Remove(annotationRange);
                        }
                        else
                        {
                            AnnotationRangeEnd annotationRangeEnd = (AnnotationRangeEnd)annotationRange;
                            if (!annotationRangeEnd.CreatePairedStartOnCopy)
                            {
                                annotationRangeEnd.Parent.Children.Remove(annotationRangeEnd);
                            }
                            else
                            {
                                annotationRangeEnd.UpdateAnnotationID();

                                AnnotationRangeStart startAnnotation = annotationRangeEnd.CreatePairedStart();
                                annotationRangeEnd.Parent.Children.AddBefore(annotationRangeEnd, startAnnotation);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// It is expected that AnnotationRangeMarkers from same ranges will be always added together.
        /// </summary>
        private void PairAnnotationRanges(int firstIndexInRange)
        {
            // Nothing was appended since that index, so there is nothing to pair.
            if (firstIndexInRange == this.DocumentElementsList.Count)
            {
                return;
            }

            List<AnnotationRangeMarkerBase> annotationRangeMarkers = new List<AnnotationRangeMarkerBase>();

            for (int i = firstIndexInRange; i < this.DocumentElementsList.Count; i++)
            {
                DocumentElement documentElement = this.DocumentElementsList[i];
                annotationRangeMarkers.AddRange(documentElement.EnumerateChildrenOfType<AnnotationRangeMarkerBase>());
            }

            RadDocument.PairAnnotationRanges(annotationRangeMarkers);
        }

        /// <summary>
        /// Used when a range extended an existing table, where only the last row holds the new
        /// markers.
        /// </summary>
        private void PairAnnotationRangesForLastRow()
        {
            Table lastTable = this.DocumentElementsList.LastOrDefault() as Table;
            if (lastTable == null)
            {
                return;
            }

            TableRow lastTableRow = lastTable.Rows.LastOrDefault();
            if (lastTableRow == null)
            {
                return;
            }

            List<AnnotationRangeMarkerBase> annotationRangeMarkers = new List<AnnotationRangeMarkerBase>(lastTableRow.EnumerateChildrenOfType<AnnotationRangeMarkerBase>());
            RadDocument.PairAnnotationRanges(annotationRangeMarkers);
        }

        /// <summary>
        /// Collects styles and lists for each top-level element and all of its descendants, so
        /// nested paragraphs and table content bring their styles too.
        /// </summary>
        private void AddUsedDocumentStyles(RadDocument document)
        {
            if (document == null)
            {
                return;
            }

            foreach (var element in this.DocumentElementsList)
            {
                this.AddStyleFromElement(element, document);
                this.AddListsFromElement(element, document);

                foreach (var child in element.EnumerateChildrenOfType<DocumentElement>())
                {
                    this.AddStyleFromElement(child, document);
                    this.AddListsFromElement(child, document);
                }
            }
        }

        private void AddAllListStylesFromDocument(RadDocument document)
        {
            foreach (var listStyle in document.ListStylesInUse.Values)
            {
                // Keys are IDs, so later entries overwrite earlier ones instead of throwing on
                // duplicates.
                this.ListStyles[listStyle.ID] = listStyle;
            }
        }

        private void AddAllDocumentListsFromDocument(RadDocument document)
        {
            foreach (var documentList in document.DocumentLists.Values)
            {
                this.DocumentLists[documentList.ID] = documentList;
            }
        }

        private void AddAllStylesFromDocument(RadDocument document)
        {
            foreach (var style in document.StyleRepository)
            {
                // Each style is wrapped in a new StyleDefinition, so the fragment's entries are
                // separate objects from the repository's.
                this.Styles[style.Name] = new StyleDefinition(style);
            }
        }

        private void AddListsFromElement(DocumentElement element, RadDocument document)
        {
            // Lists are added only for paragraphs with a list ID above -1 that the source document
            // knows and the fragment does not yet hold.
            if (element is Paragraph paragraph)
            {
                int listId = paragraph.ListId;
                if (listId > -1 && !this.DocumentLists.ContainsKey(listId) && document.DocumentLists.ContainsKey(listId))
                {
                    DocumentList list = document.DocumentLists[listId];
                    if (!this.ListStyles.ContainsKey(list.StyleId))
                    {
                        this.ListStyles[list.StyleId] = new ListStyle(list.StyleId, list.Style);
                    }

                    // A list whose actual style differs from its declared style is reached through
                    // NumStyleLink. That link must name a style, or an ArgumentException is
                    // thrown.
                    if (list.Style != list.ActualStyle && !this.ListStyles.ContainsKey(list.ActualStyle.ID))
                    {
                        if (string.IsNullOrEmpty(list.Style.NumStyleLink))
                        {
                            throw new ArgumentException("numStyleLink cannot be empty on a List Style");
                        }

                        if (!this.Styles.ContainsKey(list.Style.NumStyleLink))
                        {
                            var styleDefinition = document.StyleRepository.GetValueOrNull(list.Style.NumStyleLink, true);
                            this.NumberingStyles.Add(styleDefinition.Name, styleDefinition);

                            //// ooxml compatablility - preserve <w:lsid> elements in numbered styles
                            var linkedStyleList = document.DocumentLists[styleDefinition.ParagraphProperties.ListId];
                            // The list used by the linked numbering style's paragraph properties
                            // is recreated as well, so the linked style's own list survives in the
                            // copy.
                            this.DocumentLists[linkedStyleList.ID] = new DocumentList(linkedStyleList.Style, null, linkedStyleList.ID, linkedStyleList.NewListOnInsert);
                        }

                        if (!this.ListStyles.ContainsKey(list.ActualStyle.ID))
                        {
                            this.ListStyles[list.ActualStyle.ID] = new ListStyle(list.ActualStyle.ID, list.ActualStyle);
                        }
                    }

                    // Added last, after its list styles, so later paragraphs with the same ID skip
                    // all of this through the ContainsKey check.
                    this.DocumentLists[list.ID] = new DocumentList(list.Style, null, list.ID, list.NewListOnInsert);
                }
            }
        }

        /// <summary>
        /// Elements without a style name are skipped, and a style already collected is not looked
        /// up again.
        /// </summary>
        private void AddStyleFromElement(DocumentElement element, RadDocument document)
        {
            if (string.IsNullOrEmpty(element.StyleName))
            {
                return;
            }

            if (!this.Styles.ContainsKey(element.StyleName))
            {
                var styleDefinition = document.StyleRepository.GetValueOrNull(element.StyleName, true);
                this.AddStyleRecursive(styleDefinition);
            }
        }

        /// <summary>
        /// Each style is stored before recursing, and already-present names stop the recursion, so
        /// chains of LinkedStyle and BasedOn that point back to each other end instead of looping.
        /// Example: a paragraph style and its linked character style each add the other exactly
        /// once.
        /// </summary>
        private void AddStyleRecursive(StyleDefinition style)
        {
            if (style == null || this.Styles.ContainsKey(style.Name))
            {
                return;
            }

            this.Styles[style.Name] = new StyleDefinition(style);
            this.AddStyleRecursive(style.LinkedStyle);
            this.AddStyleRecursive(style.BasedOn);
        }

        /// <summary>
        /// The selected element's root document is preferred; for text ranges, or when that root is
        /// null, the start position's document box supplies the document.
        /// </summary>
        private RadDocument GetDocumentFromSelectionRange(SelectionRange range)
        {
            RadDocument document = null;

            if (range != null)
            {
                if (range.SelectedElement != null)
                {
                    document = range.SelectedElement.GetRootDocument();
                }

                if (document == null && range.StartPosition != null)
                {
                    document = range.StartPosition.DocumentBox.AssociatedDocument;
                }
            }

            return document;
        }

        internal static void VerifyAnnotationRanges(DocumentFragment fragment)
        {
        }

        /// <summary>
        /// Creates a new DocumentFragment witout revisions from a current DocumentFragment.
        /// All tracked insert and delete revisions are applied. Revisions for other types of changes are removed.
        /// Note, that this method can operate with non-imported DocumentFragments, thus, inserted and deleted ranges are not be accepted.
        /// Use RadDocumentEditor.AcceptAllRevisions() method to achieve this functionality.
        /// </summary>
        internal DocumentFragment CreateFragmentWithoutRevisions()
        {
            return this.CreateFragmentWithoutRevisions(null);
        }

        internal DocumentFragment CreateFragmentForInsert(RevisionInfo insertInfoForTableRows)
        {
            return this.CreateFragmentWithoutRevisions(insertInfoForTableRows);
        }

        /// <summary>
        /// Rebuilds the fragment in a scratch document with change tracking off, so the edits below
        /// change content directly instead of being recorded as new revisions.
        /// </summary>
        private DocumentFragment CreateFragmentWithoutRevisions(RevisionInfo insertInfoForTableRows = null)
        {
            RadDocument document = new RadDocument();
            document.IsTrackChangesEnabled = false;
            RadDocumentEditor editor = new RadDocumentEditor(document);
            document.InsertFragmentPublicSubstitute(this);

            ////All table rows, which were inserted and then deleted, can be removed completely.
            List<DeleteRangeStart> deleteRangeStart = document.GetAnnotationMarkersOfType<DeleteRangeStart>().Where(r => !document.IsInAnnotationRange<DeleteRangeStart>(r, false)).ToList();
            foreach (DeleteRangeStart range in deleteRangeStart)
            {
                // An earlier deletion may already have removed this range, so its layout box is
                // checked first; UpdateLayout after each delete keeps that check current for the
                // next range.
                if (!range.FirstLayoutBox.IsRemoved)
                {
                    document.Selection.Clear();
                    document.Selection.SelectAnnotationRange(range);
                    editor.Delete(true);
                    document.UpdateLayout();
                }
            }

            ////Existing DeleteRangeStart and InsertRangeStart are removed. Removing of DeleteRangeStart will make the struckout text appear with normal formatting.
            ////We don't have to worry later about leftover End elements, because the (enumerator/processor) used to delete contents from a document will ignore them.
            foreach (InsertRangeStart range in document.GetAnnotationMarkersOfType<InsertRangeStart>().ToList())
            {
                document.DeleteAnnotationRangePublicSubstitute(range);
            }

            ////Document element revision info is removed from both inserted and deleted elements (and formatting revision info for some elements as well)
            foreach (DocumentElement element in document.EnumerateChildrenOfType<DocumentElement>())
            {
                if (element.Properties.HasRevisions)
                {
                    element.Properties.ClearRevisionInfo();
                }
            }

            ////Deleted table rows become non deleted after the deleted content itself was removed and deleted runs become non-deleted
            ////However inserted table rows become regular table rows.
            foreach (Section section in document.Sections)
            {
                Block[] blocks = section.Blocks.ToArray();
                for (int i = 0; i < blocks.Length; i++)
                {
                    Block block = blocks[i];
                    Table table = block as Table;
                    if (table == null)
                    {
                        continue;
                    }

                    // A table whose rows are all deleted is dropped whole, since removing each row
                    // would leave an empty table.
                    if (table.Rows.All(r => r.IsDeleted))
                    {
                        section.Blocks.Remove(table);
                        continue;
                    }

                    // Rows are snapshotted into an array so removing rows during the loop does not
                    // disturb the iteration.
                    TableRow[] tableRows = table.Rows.ToArray();
                    for (int j = 0; j < tableRows.Length; j++)
                    {
                        TableRow tableRow = tableRows[j];
                        if (tableRow.IsDeleted)
                        {
                            table.Rows.Remove(tableRow);
                        }
                        else if (insertInfoForTableRows != null)
                        {
                            // With an insert revision supplied, every surviving row is marked as
                            // inserted under that revision, which CreateFragmentForInsert relies
                            // on.
                            tableRow.ElementRevisionInfo = new DocumentElementRevisionInfo(insertInfoForTableRows);
                            tableRow.ElementRevisionInfo.IsInserted = true;
                        }
                    }
                }
            }

            document.Selection.SelectAll();
            // Copying the whole scratch document produces a new fragment built from the cleaned
            // content.
            DocumentFragment fragment = document.Selection.CopySelectedDocumentElements(false);
            return fragment;
        }

        /// <summary>
        /// Only top-level tables are visited; each one's cell row and column spans are adjusted to
        /// its actual size.
        /// </summary>
        private void FixTableRowsAndColumnsCount()
        {
            foreach (DocumentElement element in this.DocumentElementsList)
            {
                Table table = element as Table;
                if (table != null)
                {
                    table.FixTableCellRowAndColumnSpanMaxValue();
                }
            }
        }
    }
}
