/*
 * Moves document data between its live form (list styles, lists, variables, captions, styles) and
 * flat collections used for serialization: each Populate method fills a collection from live
 * state, and each static Rebuild method restores live state from that collection and then clears
 * it. Counters track nested command execution and structure changes; they decide whether undo
 * history is cleared and when presentation and content change notifications are raised. The
 * remaining helpers work through layout boxes: they split spans at range boundaries, apply a span
 * update, and merge neighbouring spans whose style matches. They also insert inlines or text at a
 * position, splitting the span at the caret first.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents the entire collection such as a list of paragraphs, sections, tables, headers, footers, document variables.
    /// </summary>
    public partial class RadDocument
    {
        /// <summary>
        /// Replaces ListStyles and Lists with new lists built from the styles in use and the
        /// document lists. It then recurses into comment bodies and header/footer documents, so
        /// each nested RadDocument fills its own collections.
        /// </summary>
        internal void PopulateListSerializationData()
        {
            this.ListStyles = this.ListStylesInUse.Values.ToList();
            this.Lists = new List<ListSerializationData>();
            foreach (var documentList in this.DocumentLists.Values)
            {
                // Only IDs and the NewListOnInsert flag are stored; the style is referenced by its
                // ID, and RebuildListDataMultiLevel resolves it against ListStyles.
                this.Lists.Add(new ListSerializationData(documentList.ID, documentList.Style.ID, documentList.NewListOnInsert));
            }
            
            // Comment bodies will not be reachable when going through Sections -> Paragraphs, so we should do a special comments sweep.
            foreach (var commentRangeEnd in this.EnumerateChildrenOfType<Telerik.WinForms.Documents.Model.CommentRangeEnd>())
            {
                // Comment ends whose comment or body is null are skipped and contribute no list
                // data.
                if (commentRangeEnd.Comment != null && commentRangeEnd.Comment.Body != null)
                {
                    commentRangeEnd.Comment.Body.PopulateListSerializationData();
                }
            }

            // Header footer documents will not be reachable when going through Sections -> Paragraphs, so we should do a special doc properties sweep.
            foreach (RadDocument headerFooterDocument in this.GetAllHeaderFooterDocuments())
            {
                headerFooterDocument.PopulateListSerializationData();
            }
        }

        /// <summary>
        /// Handles the single-level form, where each paragraph carries ListItemSerializationInfo.
        /// Paragraphs with the same ListID join one list, which is created when that ID first
        /// appears, and every paragraph is added at level 0. For example, three paragraphs with
        /// ListID 5 and type Bulleted produce one BulletedList holding all three.
        /// </summary>
        private static void RebuildListDataOld(RadDocument document)
        {
            // The variable is shared across iterations; TryGetValue assigns it on both hit and
            // miss, and on a miss the switch replaces it.
            DocumentList list = null;
            Dictionary<int, DocumentList> lists = new Dictionary<int, DocumentList>();
            foreach (var paragraph in document.EnumerateChildrenOfType<Paragraph>())
            {
                if (paragraph.ListItemSerializationInfo != null)
                {
                    var serializationInfo = paragraph.ListItemSerializationInfo;
                    if (!lists.TryGetValue(serializationInfo.ListID, out list))
                    {
                        switch (serializationInfo.ListType)
                        {
                            case ListType.Bulleted:
                                list = new BulletedList(serializationInfo.ListSymbol, document);
                                break;
                            case ListType.Numbered:
                                list = new NumberedList(document);
                                break;
                            default:
                                // Any type other than Bulleted or Numbered throws here, after
                                // earlier paragraphs have already been attached and had their info
                                // cleared.
                                throw new InvalidOperationException("Unsupported list type exception: " + serializationInfo.ListType);
                        }

                        lists[serializationInfo.ListID] = list;
                    }

                    list.AddParagraph(paragraph, 0);
                    // Clearing the info means a later pass over the same paragraph finds nothing
                    // to add.
                    paragraph.ListItemSerializationInfo = null;
                }
            }
        }

        /// <summary>
        /// Handles the multi-level form. It indexes list styles by ID, then creates one
        /// DocumentList per serialized list using its style, ID and flag, and attaches each
        /// paragraph at its stored level. The dictionary indexers throw KeyNotFoundException if a
        /// list names a style ID that is absent, or a paragraph names a list ID that is absent.
        /// </summary>
        private static void RebuildListDataMultiLevel(RadDocument document)
        {
            Dictionary<int, ListStyle> listStyles = new Dictionary<int, ListStyle>();
            if (document.ListStyles != null)
            {
                foreach (var listStyle in document.ListStyles)
                {
                    // If two styles share an ID, the later one replaces the earlier in the lookup.
                    listStyles[listStyle.ID] = listStyle;
                }

                // The serialized collections are emptied once consumed, so they hold no stale
                // entries after loading.
                document.ListStyles.Clear();
            }

            Dictionary<int, DocumentList> lists = new Dictionary<int, DocumentList>();
            if (document.Lists != null)
            {
                foreach (var serializedList in document.Lists)
                {
                    // This depends on listStyles being filled first, which is why styles are read
                    // before lists.
                    lists[serializedList.ID] = new DocumentList(listStyles[serializedList.StyleID], document, serializedList.ID, serializedList.NewListOnInsert);
                }

                document.Lists.Clear();
            }
             
            foreach (var paragraph in document.EnumerateChildrenOfType<Paragraph>())
            {
                if (paragraph.ListItemSerializationData != null)
                {
                    DocumentList list = lists[paragraph.ListItemSerializationData.ListID];
                    int level = paragraph.ListItemSerializationData.ListLevel;
                    list.AddParagraph(paragraph, level);
                    paragraph.ListItemSerializationData = null;
                }

                // A number skip is applied only when the paragraph's ListId matches a rebuilt
                // list. NumberSkip is reset to 0 in either case, so it is never applied twice.
                if (paragraph.NumberSkip > 0)
                {
                    DocumentList list = null;
                    if (lists.TryGetValue(paragraph.ListId, out list))
                    {
                        list.AddNumberSkip(paragraph, paragraph.NumberSkip);
                    }

                    paragraph.NumberSkip = 0;
                }
            }
        }

        /// <summary>
        /// Both forms run in sequence. Each pass touches only paragraphs that carry its own kind of
        /// data, and clears that data as it goes.
        /// </summary>
        internal static void RebuildListsData(RadDocument document)
        {
            RebuildListDataOld(document);
            RebuildListDataMultiLevel(document);
        }

        /// <summary>
        /// Copies the variable dictionary into a list of name/value pairs for serialization.
        /// </summary>
        internal void PopulateDocumentVariablesData()
        {
            var documentVariables = this.DocumentVariables;
            this.DocumentVariableList = documentVariables.Select(pair => new DocumentVariableInfo() { Name = pair.Key, Value = pair.Value }).ToList();
        }

        /// <summary>
        /// Writes through the indexer, so a repeated name keeps the last value seen; the list is
        /// cleared afterwards.
        /// </summary>
        internal static void RebuildDocumentVariables(RadDocument document)
        {
            foreach (var item in document.DocumentVariableList)
            {
                document.DocumentVariables[item.Name] = item.Value;
            }

            document.DocumentVariableList.Clear();
        }

        /// <summary>
        /// Only the dictionary values are kept; the key is recovered from each definition's Label
        /// when rebuilding.
        /// </summary>
        internal void PopulateCaptionData()
        {
            var captionDefinitions = this.CaptionDefinitions;
            this.Captions = captionDefinitions.Select(pair => pair.Value).ToList();
        }

        /// <summary>
        /// Keys each definition by Label, so definitions with the same label leave only the last
        /// one. The list is then cleared.
        /// </summary>
        internal static void RebuildCaptionDefinitions(RadDocument document)
        {
            foreach (var item in document.Captions)
            {
                document.CaptionDefinitions[item.Label] = item;
            }

            document.Captions.Clear();
        }

        /// <summary>
        /// Takes every style except the one with ID "Normal" and sorts the result by ID using
        /// culture-sensitive string.Compare, which makes the serialized order independent of the
        /// repository's order.
        /// </summary>
        internal void PopulateStylesData()
        {
            StyleCollection styleCollection = this.StyleRepository;
            this.Styles = styleCollection.Where((styleDefinition) => styleDefinition.ID != "Normal").ToList();
            this.Styles.Sort((a, b) => string.Compare(a.ID, b.ID));

            //Populate styles data used for serialization
            var listsManager = new DocumentListSerializationManager(this.Styles);
            // The sorted list is handed to DocumentListSerializationManager so conditional table
            // style data is prepared alongside the styles.
            listsManager.PopulateConditionalTableStylesData();
        }

        /// <summary>
        /// Returns without touching the repository when Styles is null or empty.
        /// </summary>
        internal static void RebuildStyleRepository(RadDocument document)
        {
            if (document.Styles == null || document.Styles.Count == 0)
            {
                return;
            }

            // Adds are bracketed by BeginStylesUpdate and EndStylesUpdate; the finally block
            // ensures EndStylesUpdate runs even if an Add throws.
            document.BeginStylesUpdate();
            try
            {
                foreach (var styleDefinition in document.Styles)
                {
                    if (styleDefinition.Type == StyleType.Table)
                    {
                        // For table styles, serialized conditional entries are moved into the
                        // keyed collection by their Type, and the list is emptied.
                        foreach (var item in styleDefinition.ConditionalTableStylesList)
                        {
                            styleDefinition.ConditionalTableStylesCollection.Add(item.Type, item.Style);
                        }

                        styleDefinition.ConditionalTableStylesList.Clear();
                    }

                    document.StyleRepository.Add(styleDefinition);
                }
            }
            finally
            {
                document.EndStylesUpdate();
            }

            // This line is reached only if every style was added; if an exception is thrown,
            // Styles keeps its entries.
            document.Styles.Clear();
        }

        /// <summary>
        /// Passes true, so undo history may be cleared but no measure or arrange pass is forced.
        /// </summary>
        internal void CallOnDocumentCollectionChanged()
        {
            this.ClearStackIfDirectChange(true);
        }

        /// <summary>
        /// Calls can nest; ClearStackIfDirectChange treats the count being 0 as meaning no command
        /// is executing.
        /// </summary>
        internal void BeginCommandExecute()
        {
            this.commandsInProgressCount++;
        }

        internal void EndCommandExecute()
        {
            this.commandsInProgressCount--;
        }

        /// <summary>
        /// Undo history is cleared only for changes made while no command is executing and
        /// header/footers are not being updated. Unless suspendInitialLayout is true, the document
        /// is then measured and arranged.
        /// </summary>
        private void ClearStackIfDirectChange(bool suspendInitialLayout = false)
        {
            if (this.commandsInProgressCount == 0 && !this.isUpdatingHeaderFooters)
            {
                this.History.Clear();
            }

            if (!suspendInitialLayout)
            {
                this.EnsureDocumentMeasuredAndArranged();
            }
        }
        
        /// <summary>
        /// Structure changes nest. Only the outermost Begin raises OnPresentationChanging, and only
        /// the matching outermost End raises the completion notifications.
        /// </summary>
        internal void BeginStructureChange()
        {
            //If we are in change transaction (=== structureChangeInProgressCount>0) then
            //OnPresentationChanging was already called by an earlier cache deferring operation
            if (this.structureChangeInProgressCount == 0)
            {
                //Make sure there are no pending change notifications
                this.OnPresentationChanging(); 
            }

            this.structureChangeInProgressCount++;
        }

        /// <summary>
        /// Ends a structure change, executed by <see cref="BeginStructureChange()"/>
        /// </summary>
        /// <param name="shouldUpdateLayout">
        /// Specifies whether or not the UpdateLayout should be called for the whole document
        /// </param>
        internal void EndStructureChange(bool shouldUpdateLayout = false)
        {
            #region FlushDeferedEvents

            //Push change events upward
            // We need to do it after all XML changes for all change transaction have completed
            // Otherwise, the structure will be in inconsistent state (mix of post and pre-edit) during the OnPresentationChanging phase
            this.FlushParentChangeEvents(this);

            #endregion

            // Worked example: two nested Begin calls raise the count to 2. The first End brings it
            // to 1 and raises nothing; the second brings it to 0 and raises the notifications.
            this.structureChangeInProgressCount--;
            if (shouldUpdateLayout)
            {
                // Layout is updated on any End call that asks for it, nested or not, unless layout
                // is suspended.
                this.UpdateDocumentLayoutIfNotSuspended();
            }

            if (this.structureChangeInProgressCount == 0)
            {
                if (this.suspendLayoutCount == 0)
                {
                    this.OnPresentationChanged(new PresentationChangedEventArgs());
                }
                else
                {
                    this.presentationChangeSuspended = true;
                }

                // Content-changed is raised at the outermost End whether or not presentation
                // notification was deferred.
                this.CallOnDocumentContentChanged();
            }

            // Runs on every End call, including nested ones.
            this.InvalidateRevisionsCache();
        }

        /// <summary>
        /// Runs the action with undo recording turned off. History is cleared beforehand and stays
        /// cleared, and the previous IsEnabled value is restored even if the action throws.
        /// </summary>
        private bool ExecuteDirectChange(Func<bool> action)
        {
            EnsureDocumentMeasuredAndArranged();
            bool isHistoryEnabled = this.History.IsEnabled;
            this.History.Clear();
            this.History.IsEnabled = false;

            bool result;
            try
            {
                result = action();
            }
            finally
            {
                this.History.IsEnabled = isHistoryEnabled;
            }

            return result;
        }

        /// <summary>
        /// Push change events upward
        /// We need to do it after all XML changes for all change transaction have completed
        /// Otherwise, the structure will be in inconsistent state (mix of post and pre-edit) during the OnPresentationChanging phase
        /// </summary>
        private void FlushParentChangeEvents(DocumentElement documentElement)
        {
            //Set events for the current item
            documentElement.FlushCachedParent();

            //Set events for the item's children
            foreach (DocumentElement child in documentElement.Children)
            {
                // Depth-first recursion: each element flushes its cached parent before any of its
                // children do.
                this.FlushParentChangeEvents(child);
            }
        }

        /// <summary>
        /// Does nothing while suspendLayoutCount is non-zero.
        /// </summary>
        private void UpdateDocumentLayoutIfNotSuspended()
        {
            if (this.suspendLayoutCount == 0)
            {
                this.DocumentLayoutBox.UpdateLayout();
            }
        }
        
        #region RecreateSpansHelperMethods

        /// <summary>
        /// Returns the leaf layout box whose ControlBoundingRectangle contains the point, taking
        /// the first matching child in order at each level. It returns null when the root misses
        /// the point, and also when a containing box has children but none of them contains it.
        /// </summary>
        private LayoutBox GetLayoutBoxByPosition(PointF position, LayoutBox root)
        {
            RectangleF rect = root.ControlBoundingRectangle;
            if (!rect.Contains(position))
            {
                return null;
            }

            if (!root.ChildLayoutBoxes.HasChildren)
            {
                return root;
            }

            LayoutBox box = null;

            foreach (var item in root.ChildLayoutBoxes)
            {
                box = GetLayoutBoxByPosition(position, item);
                if (box != null)
                {
                    return box;
                }
            }

            return null;
        }

        /// <summary>
        /// Applies UpdateSpan to every span between startBox at startBoxIndex and endBox at
        /// endBoxIndex. It first splits the boundary spans and gives the text outside the range its
        /// own Span objects, so only text inside the range is affected. Afterwards it merges the
        /// edges with neighbours of the same style.
        /// </summary>
        private void CreateNewSpan(UpdateDocumentElementDelegate<Span> UpdateSpan, InlineLayoutBox startBox, int startBoxIndex, InlineLayoutBox endBox, int endBoxIndex)
        {
            // An end index of 0 means the range stops before endBox, so the end moves to the full
            // length of the previous box. If there is no previous box, there is nothing to change.
            if (endBoxIndex == 0)
            {
                InlineLayoutBox previousBox = (InlineLayoutBox)endBox.GetPreviousSiblingForDocumentElement(null);
                if (previousBox == null)
                {
                    return;
                }

                endBox = previousBox;
                endBoxIndex = endBox.Text.Length;
            }

            // The end box is split only when the index falls strictly inside its text: with text
            // length 5, index 3 splits the box, while 0 or 5 does not.
            if (endBoxIndex > 0 && endBoxIndex < endBox.Text.Length && endBox is SpanLayoutBox)
            {
                ((SpanLayoutBox)endBox).SplitSpanByIndex(endBoxIndex, false);
            }

            if (startBoxIndex > 0 && startBox is SpanLayoutBox)
            {
                ((SpanLayoutBox)startBox).SplitSpanByIndex(startBoxIndex, true);
                // After splitting, the range is treated as starting at the beginning of startBox.
                startBoxIndex = 0;
            }


            Span startSpanToChange = startBox.AssociatedDocumentElement as Span;
            Span endSpanToChange = endBox.AssociatedDocumentElement as Span;

            Span spanToClone = null;


            // Boxes after endBox that still belong to the end span are moved onto a copy of that
            // span, so updating the end span does not restyle text past the range.
            InlineLayoutBox startBoxToCheck = (InlineLayoutBox)endBox.GetNextAssociatedLayoutBox(endSpanToChange);
            InlineLayoutBox cloneStartBox = startBoxToCheck;
            if (endSpanToChange != null && cloneStartBox != null)
            {
                // Create new span based on the endSpan
                spanToClone = new Span(endSpanToChange);
                spanToClone.FirstLayoutBox = cloneStartBox;

                while (cloneStartBox != null)
                {
                    cloneStartBox.AssociatedDocumentElement = spanToClone;
                    cloneStartBox = (SpanLayoutBox)cloneStartBox.GetNextAssociatedLayoutBox(endSpanToChange);
                }
            }

            // If startBox is not the first box of its span, boxes from startBox onward move to a
            // copy of the span. The loop stops at the first tail box detached above, so those tail
            // boxes are not reassigned again.
            if (startSpanToChange != null && startBox != startSpanToChange.FirstLayoutBox)
            {
                spanToClone = new Span(startSpanToChange);
                spanToClone.FirstLayoutBox = startBox;
                cloneStartBox = startBox;
                while (cloneStartBox != null && cloneStartBox.AssociatedDocumentElement == startSpanToChange && cloneStartBox != startBoxToCheck)
                {
                    cloneStartBox.AssociatedDocumentElement = spanToClone;
                    cloneStartBox = cloneStartBox.GetNextSiblingForDocumentElement(null) as SpanLayoutBox;
                }
            }

            // Consecutive boxes often share one span; comparing each box's span with the span
            // returned by the last UpdateSpan call avoids updating it again for each box.
            Span lastChangedSpan = null;

            startBoxToCheck = startBox;
            InlineLayoutBox boxAfterEnd = (InlineLayoutBox)endBox.GetNextSiblingForDocumentElement(null);
            // Walks from startBox up to the box after endBox, skipping inline boxes whose element
            // is not a Span.
            while (startBoxToCheck != boxAfterEnd)
            {
                Span spanToCheck = startBoxToCheck.AssociatedDocumentElement as Span;
                if (spanToCheck != null)
                {
                    if (lastChangedSpan != spanToCheck)
                    {
                        spanToCheck = UpdateSpan(spanToCheck);
                        lastChangedSpan = spanToCheck;
                    }
                }

                startBoxToCheck = (InlineLayoutBox)startBoxToCheck.GetNextSiblingForDocumentElement(null);
            }

            // Both edges of the range are merged with their neighbours; the second merge is
            // skipped when start and end belong to one span.
            MergeSpansWithSameStyle(startBox as SpanLayoutBox);
            if (startBox.AssociatedDocumentElement != endBox.AssociatedDocumentElement)
            {
                MergeSpansWithSameStyle(endBox as SpanLayoutBox);
            }
        }

        /// <summary>
        /// This method will recreate the internal representation of the spans in the document in a manner that will create a minimum number of spans. 
        /// Two subsequent spans will be merged if they have the same visible style.
        /// </summary>
        public void MergeSpansWithSameStyles()
        {
            // Merging the containers is needed in cases like: When spans with same, but not associated styles, surround a hyperlink/fieldchar/bookmark.
            this.DocumentLayoutBox.DocumentCollection.MergeContainers();

            // Spans are copied into a list before any merging, so the loop visits the spans that
            // existed at that moment.
            List<Span> spans = new List<Span>(this.EnumerateChildrenOfType<Span>());
            foreach (var span in spans)
            {
                // Each span absorbs only matching spans before it. Because every span is visited,
                // every adjacent pair of spans is still considered.
                MergeSpansWithSameStyle((SpanLayoutBox)span.FirstLayoutBox, true);
            }
        }

        /// <summary>
        /// This method will recreate the internal representation of the spans in the document in a manner that will create a minimum number of spans. 
        /// Two subsequent spans will be merged if they have the same visible style.
        /// </summary>
        private void MergeSpansWithSameStyle(SpanLayoutBox startBox)
        {
            // Merges in both directions around startBox.
            this.MergeSpansWithSameStyle(startBox, false);
        }

        /// <summary>
        /// Gathers the boxes of startBox's paragraph across all its paragraph layout boxes. Boxes
        /// before startBox go onto a stack and boxes after it into a queue, so each side yields the
        /// nearest box first. Contiguous same-style span boxes are then absorbed in each direction
        /// until a style differs or a box is not a SpanLayoutBox. Example: for A B [S] C D, where B
        /// and C match S, B and C move to S's span and its FirstLayoutBox becomes B.
        /// </summary>
        internal void MergeSpansWithSameStyle(SpanLayoutBox startBox, bool mergeOnlyWithPrevious)
        {
            // Null boxes and boxes associated with a break are left unmerged.
            if (startBox == null || SpanLayoutBox.IsAssociatedWithBreak(startBox))
            {
                return;
            }

            Stack<InlineLayoutBox> boxUpTheLine = new Stack<InlineLayoutBox>();
            Queue<InlineLayoutBox> boxDownTheLine = new Queue<InlineLayoutBox>();

            var paragraph = (Paragraph)startBox.GetParent().AssociatedDocumentElement;
            bool pastStart = false;
            foreach (ParagraphLayoutBox box in paragraph.GetAssociatedLayoutBoxes())
            {
                foreach (InlineLayoutBox child in box.ChildLayoutBoxes)
                {
                    if (child == startBox)
                    {
                        pastStart = true;
                    }
                    else if (!pastStart)
                    {
                        boxUpTheLine.Push(child);
                    }
                    else
                    {
                        boxDownTheLine.Enqueue(child);
                    }
                }
            }


            bool hasChanges = false;

            Span startSpan = (Span)startBox.AssociatedDocumentElement;
            SpanLayoutBox boxToProcess = boxUpTheLine.ProbePop() as SpanLayoutBox;
            while (boxToProcess != null)
            {
                Span span = (Span)boxToProcess.AssociatedDocumentElement;
                if (!startSpan.HasSameStyle(span, true, false))
                {
                    break;
                }

                boxToProcess.AssociatedDocumentElement = startSpan;
                // FirstLayoutBox moves back with each absorbed earlier box, ending at the earliest
                // one.
                startSpan.FirstLayoutBox = boxToProcess;

                hasChanges = true;
                boxToProcess = boxUpTheLine.ProbePop() as SpanLayoutBox;
            }

            // With mergeOnlyWithPrevious set, boxes after startBox are not considered.
            if (!mergeOnlyWithPrevious)
            {
                boxToProcess = boxDownTheLine.ProbeDequeue() as SpanLayoutBox;
                while (boxToProcess != null)
                {
                    Span span = (Span)boxToProcess.AssociatedDocumentElement;
                    if (!startSpan.HasSameStyle(span, true, false))
                    {
                        break;
                    }

                    boxToProcess.AssociatedDocumentElement = startSpan;

                    hasChanges = true;
                    boxToProcess = boxDownTheLine.ProbeDequeue() as SpanLayoutBox;
                }
            }

            // Only when something merged are long-word fragmentation and layout invalidated in
            // every paragraph box. Long words in startBox's own paragraph box are then merged
            // again.
            if (hasChanges)
            {
                foreach (ParagraphLayoutBox box in paragraph.GetAssociatedLayoutBoxes())
                {
                    box.InvalidateLongWordsFragmentation();
                    box.ChildLayoutBoxes.First.InvalidateLayoutAfterEdit();
                }

                startBox.DocumentCollection.MergeLongWords((ParagraphLayoutBox)startBox.Parent);
            }
        }

        /// <summary>
        /// Forward-only variant: following sibling span boxes with the same style are moved onto
        /// startBox's span, and each moved box's paragraph fragmentation and layout is invalidated.
        /// FirstLayoutBox is untouched because only later boxes are absorbed.
        /// </summary>
        private void MergeSpanWithNextIfSameStyle(SpanLayoutBox startBox)
        {
            SpanLayoutBox box = (DocumentStructureCollection.GetNextSiblingForDocumentElement(startBox, startBox.Parent.AssociatedDocumentElement) as SpanLayoutBox);
            Span startSpan = startBox.AssociatedSpan;
            while (box != null)
            {
                Span span = (Span)box.AssociatedDocumentElement;
                if (!startSpan.HasSameStyle(span, true, false))
                {
                    break;
                }

                box.AssociatedDocumentElement = startSpan;
                ((ParagraphLayoutBox)box.Parent).InvalidateLongWordsFragmentation();
                box.InvalidateLayoutAfterEdit();
                box = (DocumentStructureCollection.GetNextSiblingForDocumentElement(box, startBox.Parent.AssociatedDocumentElement) as SpanLayoutBox);
            }
        }
        #endregion

        #region InsertHelperMethods

        /// <summary>
        /// Inserts the inline's layout boxes before the box at the caret. If the caret is inside a
        /// span's text, the span box is split first, so the inline lands exactly at the caret.
        /// Measure is then invalidated up to the root, and an inserted Span is merged with matching
        /// neighbours.
        /// </summary>
        private void InsertInlineInternal(Inline inline)
        {
            this.DocumentLayoutBox.DocumentCollection.MergeContainers(this.DocumentLayoutBox.ChildLayoutBoxes.First);

            DocumentPosition currentPosition = new DocumentPosition(CaretPosition);
            InlineLayoutBox currentInlineBox = currentPosition.GetCurrentInlineBox();
            SpanLayoutBox spanBox = currentInlineBox as SpanLayoutBox;
            SpanLayoutBox frontSpanBox;

            if (spanBox != null)
            {
                frontSpanBox = spanBox;
                if (currentPosition.GetCurrentPositionInSpan() > 0)
                {
                    spanBox.SplitSpanByIndex(currentPosition.GetCurrentPositionInSpan(), false);
                    // After the split, both variables point to the box that follows the original
                    // one, and the insertion anchor becomes that box.
                    spanBox = DocumentStructureCollection.GetNextSiblingForDocumentElement(currentInlineBox, currentInlineBox.Parent.AssociatedDocumentElement) as SpanLayoutBox;
                    frontSpanBox = DocumentStructureCollection.GetNextSiblingForDocumentElement(currentInlineBox, currentInlineBox.Parent.AssociatedDocumentElement) as SpanLayoutBox;
                    currentInlineBox = spanBox;
                }

                // This also holds when no split happened, since frontSpanBox then equals spanBox.
                // If no following box exists after a split, frontSpanBox is null and linking is
                // skipped.
                if (frontSpanBox != null && spanBox.AssociatedSpan == frontSpanBox.AssociatedSpan)
                {
                    this.LinkSpanLayoutBoxesWithSameAssociatedSpan(frontSpanBox);
                }
            }

            inline.EnsureFirstLayoutBox();
            foreach (InlineLayoutBox box in inline.GetAssociatedLayoutBoxes())
            {
                // Every box is added before the same anchor, so their order is kept: boxes 1, 2, 3
                // inserted before X give 1, 2, 3, X.
                box.DocumentCollection.AddLeafSiblingBefore(currentInlineBox, box);
            }

            currentInlineBox.InvalidateMeasureUpToTheRoot();
            if (inline is Span)
            {
                this.MergeSpansWithSameStyle((SpanLayoutBox)inline.FirstLayoutBox);
            }
        }


        /// <summary>
        /// Inserts the text and sets its style to the current
        /// </summary>
        /// <param name="text">The text to insert</param>
        /// <param name="selectedSpanStyle">The style of the text</param>
        private void InsertInternal(string text, Span selectedSpanStyle)
        {
            // Delegates using the caret position, with true for the ignore-style argument.
            InsertInernal(text, selectedSpanStyle, this.CaretPosition, true);
        }

        /// <summary>
        /// Insert the text from the given span and set its style to the given one.
        /// Ignores the CaretPosition.
        /// </summary>
        /// <param name="span">The span source of text</param>
        /// <param name="positionToInsert">The destination position for the text</param>
        private void InsertSpanInternal(Span span, DocumentPosition positionToInsert)
        {
            // Passes the span both as text source and as style, with false for ignoring style, and
            // uses the given position rather than the caret.
            this.InsertInternal(span.Text, span, span, positionToInsert, false);
        }

        /// <summary>
        /// Inserts the text and sets its style to the current
        /// </summary>
        /// <param name="text">The text to insert</param>
        /// <param name="selectedSpanStyle">The style of the text</param>
        /// <param name="positionToInsert">The document position from which to</param>
        /// <param name="ignoreStyle">Specified whether the current text style should be ignored</param>
        private void InsertInernal(string text, Span selectedSpanStyle, DocumentPosition positionToInsert, bool ignoreStyle)
        {
            // A new empty Span is passed alongside the selected style to the five-argument
            // InsertInternal overload.
            this.InsertInternal(text, new Span(), selectedSpanStyle, positionToInsert, ignoreStyle);
        }

        #endregion
    }
}
