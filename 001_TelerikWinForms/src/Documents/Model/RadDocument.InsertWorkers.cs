/*
 * Inserts text, document fragments, paragraphs, tables and section breaks into the document by
 * editing its layout boxes directly, then keeps spans, lists, sections and annotation markers
 * consistent afterwards. Text insertion works on a copy of the target position: it extends a
 * neighbouring span box of the same style, or splits the current span and adds a new span box
 * before the current box, and only at the end moves the caller's position past the new text.
 * Fragment insertion walks the fragment's top-level elements and sends each one through
 * InsertDocumentElementInternal. The inline children of the first paragraph, and of an open last
 * paragraph, are merged into the surrounding paragraphs, with the paragraph split between them.
 * After a fragment is pasted, annotation markers left without a partner are paired by ID. Deep
 * copying rebuilds lists that belong to another document and clones styles, lists and
 * bibliographic sources into the copy.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.UI.TextDecorations;

namespace Telerik.WinForms.Documents.Model
{
    public partial class RadDocument : DocumentElement, ISupportShouldSerialize, ISupportInitialize, INotifyPropertyChanged
    {
		#region InsertWorkers

        /// <summary>
        /// Inserts a text in specific document position overriding the default actual properties from the position
        /// </summary>
        /// <param name="text">Text</param>
        /// <param name="newSpanInstance">New span instance that will be applied only if needed</param>
        /// <param name="selectedSpanStyle">Span style from selected text (an option normal to allow not using selection style)</param>
        /// <param name="positionToInsert">Document position</param>
        /// <param name="ignoreStyle">Note if you are NOT using selection style - text properties should be explicitly defined</param>
        void InsertInternal(string text, Span newSpanInstance, Span selectedSpanStyle, DocumentPosition positionToInsert, bool ignoreStyle)
        {
            ignoreStyle = false;
            // The layout containers are merged, starting from the first child box, before any
            // layout box is read or changed below.
            this.DocumentLayoutBox.DocumentCollection.MergeContainers(this.DocumentLayoutBox.ChildLayoutBoxes.First);

            // The method works on its own copy of the position, so the caller's positionToInsert
            // is only changed by the MoveToInline calls at the exits.
            DocumentPosition position = new DocumentPosition(positionToInsert);

            if (selectedSpanStyle != null)
            {
                // The caller's style span is copied, so later comparisons and CopyPropertiesFrom
                // read this method's own instance.
                selectedSpanStyle = new Span(selectedSpanStyle);
            }

            // box is the inline box at the position; prevBox is the same box only when it is a
            // span box, and prevSiblingBox is the span box just before it within the same parent
            // element.
            InlineLayoutBox box = position.GetCurrentInlineBox();
            SpanLayoutBox prevBox = box as SpanLayoutBox;
            SpanLayoutBox prevSiblingBox = DocumentStructureCollection.GetPreviousSiblingForDocumentElement(box, box.Parent.AssociatedDocumentElement) as SpanLayoutBox;

            SpanLayoutBox boxWeInsertIn = prevBox;

            // Hyperlink text cannot hold paragraph breaks, so ENTER symbols are stripped; if
            // nothing is left, the method returns without inserting and without moving
            // positionToInsert.
            if(selectedSpanStyle != null && selectedSpanStyle.IsHyperlinkInternal)
            {
                text = text.Replace(FormattingSymbolLayoutBox.ENTER, string.Empty);
                if(string.IsNullOrEmpty(text))
                {
                    return;
                }
            }

            // The position lies inside a span rather than at its start.
            if (prevBox != null && position.GetCurrentPositionInSpan() > 0)
            {
                // A different style cannot go into the middle of this span, so the span is split
                // at the offset; the first half becomes the previous sibling and the second half
                // the current box, and the code below then handles an ordinary span boundary.
                if (selectedSpanStyle != null && !prevBox.AssociatedSpan.HasSameStyleIgnoreStyle(selectedSpanStyle, ignoreStyle))
                {
                    prevBox.SplitSpanByIndex(position.GetCurrentPositionInSpan(), false);
                    prevSiblingBox = prevBox;
                    prevBox = (SpanLayoutBox)DocumentStructure.DocumentStructureCollection.GetNextSibling(prevBox);
                    boxWeInsertIn = prevBox;
                    box = prevBox;
                }
                else
                {
                    // Same style: the text goes straight into the box text, for example "Hello" at
                    // offset 2 with "XY" becomes "HeXYllo".
                    boxWeInsertIn = prevBox;

                    // Anchoring to the next formatting symbol lets the position be recomputed
                    // after the box text grows; removing the anchor puts the position after the
                    // inserted text.
                    position.AnchorToNextFormattingSymbol();
                    boxWeInsertIn.Update(boxWeInsertIn.Text.Insert(position.GetCurrentPositionInSpan(), text));
                    position.RemoveAnchorFromNextFormattingSymbol();
                    positionToInsert.MoveToInline(position.GetCurrentSpanBox(), position.GetCurrentPositionInSpan(), false);
                    return;
                }
            }

            // With no style given, the new text takes the formatting of the span before it, or of
            // the current span when there is no previous sibling span.
            if (selectedSpanStyle == null)
            {
                if (prevSiblingBox != null)
                {
                    selectedSpanStyle = prevSiblingBox.AssociatedSpan;
                }
                else
                {
                    selectedSpanStyle = prevBox.AssociatedSpan;
                }
            }

            position.AnchorToNextFormattingSymbol();

            // The previous span and the current span are tested against the chosen style to decide
            // which box can take the text; the third flag marks two neighbouring span boxes whose
            // styles match each other.
            bool isPrevSiblingOfSameType = (prevSiblingBox != null && prevSiblingBox.AssociatedSpan.HasSameStyleIgnoreStyle(selectedSpanStyle, ignoreStyle));
            bool isPrevSpanOfSameType = (prevBox != null && prevBox.AssociatedSpan.HasSameStyleIgnoreStyle(selectedSpanStyle, ignoreStyle));
            bool isBoundaryBetweenSpans = prevSiblingBox != null && prevBox != null && prevSiblingBox.AssociatedSpan.HasSameStyleIgnoreStyle(prevBox.AssociatedSpan, ignoreStyle);
          

            // First choice is to append to the preceding span, and then merge it with neighbours
            // of the same style; read-only spans are never extended.
            if (prevSiblingBox != null && !prevSiblingBox.IsReadonly && isPrevSiblingOfSameType)
            {
                prevSiblingBox.Update(prevSiblingBox.Text + text);
                MergeSpansWithSameStyle(prevSiblingBox);

                // Text ending in a space, ENTER or tab closes a word at the insertion point, so
                // the cached spell-check result of the following span box is cleared.
                if (text.EndsWith(FormattingSymbolLayoutBox.SPACE) || text.EndsWith(FormattingSymbolLayoutBox.ENTER) ||
                    text.EndsWith(FormattingSymbolLayoutBox.TAB))
                {
                    if (prevBox != null)
                    {
                        prevBox.SpellCheckResult = null;
                    }
                    else if (box is AnnotationMarkerLayoutBox)
                    {
                        SpanLayoutBox nextBox = DocumentStructureCollection.GetNextSibling(box) as SpanLayoutBox;
                        if (nextBox != null)
                        {
                            nextBox.SpellCheckResult = null;
                        }
                    }


                    // When only a paragraph break is typed, the paragraph symbol of the span's
                    // paragraph takes the inserted style.
                    if (text == FormattingSymbolLayoutBox.ENTER)
                    {
                        SetParagraphSymbolProperties(prevSiblingBox.AssociatedSpan, selectedSpanStyle);
                    }

                }
            }
            else if (prevBox != null && !prevBox.IsReadonly && isPrevSpanOfSameType)
            {
                // Second choice is to prepend to the current span; the merge then starts from its
                // previous sibling.
                prevBox.Update(text + prevBox.Text);
                prevBox = DocumentStructureCollection.GetPreviousSibling(prevBox) as SpanLayoutBox;
                MergeSpansWithSameStyle(prevBox);
            }
            else
            {
                // No neighbour can take the text, so a new span box is created for it.
                boxWeInsertIn = new SpanLayoutBox(null, box.DocumentCollection);

                // The new box reuses the existing Span of a neighbour whose style matches, even
                // though that neighbour was read-only.
                if (isPrevSiblingOfSameType)
                {
                    boxWeInsertIn.AssociatedSpan = prevSiblingBox.AssociatedSpan;
                }
                else if (isPrevSpanOfSameType)
                {
                    boxWeInsertIn.AssociatedSpan = prevBox.AssociatedSpan;
                }
                else
                {
                    if (isBoundaryBetweenSpans)
                    {
                        //in case we insert without style and we are at the boundary between spans, the prevBox.AssociatedSpan will be incorrect, so we need to fix it
                        LinkSpanLayoutBoxesWithSameAssociatedSpan(prevBox);
                    }
                    // A new Span gets the chosen style, and the new box becomes its first layout
                    // box.
                    boxWeInsertIn.AssociatedSpan = newSpanInstance;
                    newSpanInstance.CopyPropertiesFrom(selectedSpanStyle);
                    newSpanInstance.FirstLayoutBox = boxWeInsertIn;
                }

                // The new box is placed before the current box, so the text appears exactly at the
                // position.
                box.DocumentCollection.AddLeafSiblingBefore(box, boxWeInsertIn);

                //We need this because if we are inserting a new span in the middle of a span try to set parent symbol properties 
                SetParagraphSymbolProperties(boxWeInsertIn.AssociatedSpan, selectedSpanStyle);

                boxWeInsertIn.Update(text, true);
            }

            // Releasing the anchor leaves the copied position after the inserted text, and the
            // caller's position is moved there.
            position.RemoveAnchorFromNextFormattingSymbol();
            positionToInsert.MoveToInline(position.GetCurrentInlineBox(), position.GetCurrentPositionInSpan(), false);
        }

        /// <summary>
        /// Replaces the paragraph-symbol properties of the span's parent paragraph with the style's
        /// properties; the IME underline decoration and its color are cleared so an
        /// input-composition underline is not stored on the paragraph mark, and a span without a
        /// parent paragraph is left alone.
        /// </summary>
        private static void SetParagraphSymbolProperties(Span span, Span selectedSpanStyle)
        {
            Paragraph parentParagraph = (Paragraph)span.Parent;
            if (parentParagraph != null)
            {
                parentParagraph.ParagraphProperties.ParagraphSymbolProperties.ClearProperties();
                parentParagraph.ParagraphProperties.ParagraphSymbolProperties.CopyPropertiesFrom(selectedSpanStyle.Properties);
                if (selectedSpanStyle.UnderlineDecoration == Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders.UnderlineTypes.ImeLine)
                {
                    parentParagraph.ParagraphProperties.ParagraphSymbolProperties.underlineDecorationProperty.ClearValue();
                    parentParagraph.ParagraphProperties.ParagraphSymbolProperties.underlineColorProperty.ClearValue();
                }
            }
        }

        /// <summary>
        /// Gives a run of consecutive span boxes that share one Span instance a fresh copy of that
        /// Span, starting at currentSpanBox; the walk stops at a box with another Span, a non-span
        /// box, or a box tied to a break, while boxes before currentSpanBox keep the old instance.
        /// </summary>
        void LinkSpanLayoutBoxesWithSameAssociatedSpan(SpanLayoutBox currentSpanBox)
        {
            Span oldSpanInstance = currentSpanBox.AssociatedSpan;
            Span newSpanInstance = new Span(oldSpanInstance);
            newSpanInstance.FirstLayoutBox = currentSpanBox;
            SpanLayoutBox spanBox = currentSpanBox;
            while (spanBox != null && spanBox.AssociatedSpan == oldSpanInstance && !SpanLayoutBox.IsAssociatedWithBreak(spanBox))
            {
                spanBox.AssociatedSpan = newSpanInstance;
                spanBox = DocumentStructure.DocumentStructureCollection.GetNextSibling(spanBox) as SpanLayoutBox;
            }
        }

        /// <summary>
        /// Splits the paragraph at the caret, then gives the paragraph captured before the split
        /// the given paragraph's properties, its remapped list ID and its paragraph-symbol
        /// properties.
        /// </summary>
        void SplitCurrentParagraph(DocumentPosition position, Paragraph paragraphToCopyPropertiesFrom)
        {
            Paragraph currentParagraph = position.GetCurrentParagraphBox().AssociatedParagraph;
            SplitCurrentParagraph();
            currentParagraph.CopyPropertiesFrom(paragraphToCopyPropertiesFrom);
            this.FixListForParagraph(currentParagraph);
            currentParagraph.ParagraphProperties.ParagraphSymbolProperties.ClearProperties();
            currentParagraph.ParagraphProperties.CopyParagraphSymbolProperties(paragraphToCopyPropertiesFrom.ParagraphProperties.ParagraphSymbolProperties);
        }

        /// <summary>
        /// Splitting is done by inserting a paragraph break through the two-argument InsertInternal
        /// overload.
        /// </summary>
        void SplitCurrentParagraph()
        {
            InsertInternal("\r\n", new Span());
        }

        /// <summary>
        /// An empty fragment changes nothing; otherwise the finally block pairs leftover annotation
        /// markers even if insertion throws.
        /// </summary>
        void InsertFragmentInternal(DocumentPosition position, DocumentFragment fragment)
        {
            if (fragment.IsEmpty)
            {
                return;
            }

            try
            {
                using (DocumentPosition pasteInPosition = new DocumentPosition(position, false))
                {
                    this.DocumentLayoutBox.DocumentCollection.MergeContainers(this.DocumentLayoutBox.ChildLayoutBoxes.First);
                    int i = 0;

                    // The first paragraph is not added as a new paragraph: deep copies of its
                    // inline children are inserted into the paragraph at the caret, and i moves
                    // past it.
                    if (fragment.DocumentElementsList[0] is Paragraph)
                    {
                        foreach (var elem in (fragment.DocumentElementsList[0] as Paragraph).Children)
                        {
                            InsertDocumentElementInternal(pasteInPosition, elem.CreateDeepCopy());
                        }

                        i++;
                    }
                    else if (fragment.DocumentElementsList[0] is Table)
                    {
                        // A table is placed before a paragraph, so the paragraph is split first
                        // when the caret is not at its start.
                        if (!DocumentPosition.IsAtParagraphStart(this.CaretPosition))
                        {
                            SplitCurrentParagraph();
                        }
                        pasteInPosition.MoveToPosition(this.CaretPosition);
                        this.InsertDocumentElementInternal(pasteInPosition, fragment.DocumentElementsList[i]);
                        i++;
                    }
                    else
                    {
                        this.InsertDocumentElementInternal(pasteInPosition, fragment.DocumentElementsList[i]);
                        i++;
                    }

                    // A fragment of one paragraph only adds a paragraph break when that paragraph
                    // was closed in its source.
                    if (fragment.DocumentElementsList.Count == 1 && fragment.DocumentElementsList[0] is Paragraph)
                    {
                        if (fragment.IsLastParagraphClosed)
                        {
                            this.SplitCurrentParagraph(this.CaretPosition, fragment.DocumentElementsList[0] as Paragraph);
                            pasteInPosition.MoveToPosition(this.CaretPosition);
                        }
                    }
                    else
                    {
                        // With several elements, the paragraph is split after the merged
                        // first-paragraph text so the middle elements go between the two halves.
                        if (fragment.DocumentElementsList[0] is Paragraph)
                        {
                            this.SplitCurrentParagraph(this.CaretPosition, fragment.DocumentElementsList[0] as Paragraph);
                            pasteInPosition.MoveToPosition(this.CaretPosition);
                        }

                        // Middle elements are inserted whole; the last element is handled
                        // separately below. For P1, Table, P3 with P3 open: P1's inlines merge,
                        // the paragraph splits, the table is inserted, and P3's inlines merge into
                        // the remaining half.
                        while (i < fragment.DocumentElementsList.Count - 1)
                        {
                            InsertDocumentElementInternal(pasteInPosition, fragment.DocumentElementsList[i]);
                            i++;
                        }

                        if (i < fragment.DocumentElementsList.Count)
                        {
                            // An open last paragraph has its inlines merged into the paragraph
                            // after the caret; a closed one, or any other element type, is
                            // inserted whole.
                            Paragraph p = fragment.DocumentElementsList[i] as Paragraph;
                            if (p != null && !fragment.IsLastParagraphClosed)
                            {
                                foreach (var elem in p.Children)
                                {
                                    InsertDocumentElementInternal(pasteInPosition, elem.CreateDeepCopy());
                                }
                            }
                            else
                            {
                                InsertDocumentElementInternal(pasteInPosition, fragment.DocumentElementsList[i]);
                            }
                        }
                    }
                }
            }
            finally
            {
                // Copied content can bring in range starts or ends whose partner was found only
                // now, so all unpaired markers are collected and paired by ID.
                List<AnnotationRangeMarkerBase> unpairedAnnotations = GetUnpairedAnnotationMarkers();
                PairAnnotationRanges(unpairedAnnotations);
            }
        }

        void InsertSectionBreakInternal(DocumentPosition position, StyleDefinition style, SectionBreakType sectionBreakType)
        {
            // This position is anchored by box index before the break text is added, so it can be
            // restored after the structure change and then moved onto the new paragraph.
            DocumentPosition styleRangePosition = new DocumentPosition(position);
            styleRangePosition.AnchorToCurrentBoxIndex();
            styleRangePosition.RemoveAnchorFromNextFormattingSymbol();

            // The break text goes in within its own structure change, before the section is split
            // at the restored position in a second one.
            this.BeginStructureChange();
            this.InsertInternal(Environment.NewLine, style, position);
            this.EndStructureChange(true);

            styleRangePosition.RestorePositionFromBoxIndex(null);
            styleRangePosition.GetCurrentParagraphBox().InvalidateMeasureUpToTheRoot();
            styleRangePosition.MoveToNext();
            styleRangePosition.AnchorToNextFormattingSymbol();

            this.BeginStructureChange();
            ParagraphLayoutBox layoutBox = position.GetCurrentParagraphBox();
            this.SplitSection(styleRangePosition, layoutBox, sectionBreakType);
            this.EndStructureChange(true);
        }

        /// <summary>
        /// Splits the section at the given position, keeping the section break type of the current section. 
        /// </summary>
        /// <param name="position">The splitting position of the document.</param>
        /// <param name="splitBeforeLayoutBox">The layout box before which the section is split.</param>
        internal void SplitSection(DocumentPosition position, LayoutBox splitBeforeLayoutBox)
        {
            // The new section keeps the break type of the section being split.
            SectionBreakType sectionBreakType = position.GetCurrentSectionBox().AssociatedSection.PreviousSectionBreakType;
            this.SplitSection(position, splitBeforeLayoutBox, sectionBreakType);
        }

        internal void SplitSection(DocumentPosition position, LayoutBox splitBeforeLayoutBox, SectionBreakType sectionBreakType)
        {
            // Splits the section's layout container before splitBeforeLayoutBox; the new Section
            // copies the original's properties, and the boxes after the split are reassociated
            // from the original section to the new one.
            DocumentStructureCollection collection = this.DocumentLayoutBox.DocumentCollection;
            collection.MergeContainers();

            SectionLayoutBox splitSectionLayoutBox = position.GetCurrentSectionBox();

            Section newSection = new Section();
            newSection.CopyPropertiesFrom(splitSectionLayoutBox.AssociatedSection);
            newSection.PreviousSectionBreakType = sectionBreakType;

            LayoutBox newBox = newSection.CreateLayoutBox(collection);
            newSection.FirstLayoutBox = newBox;

            collection.SplitContainer(splitSectionLayoutBox, splitBeforeLayoutBox, newBox);

            AssociateBoxesWithNewSection(newBox, splitSectionLayoutBox.AssociatedSection, newSection);

            splitBeforeLayoutBox.InvalidateMeasureUpToTheRoot();
            // The new section's headers and footers are linked to those of the previous section.
            newSection.LinkAllHeadersFootersToPrevious();
        }

        internal void InsertSectionPublicSubstitute(DocumentPosition position, StyleDefinition style, SectionBreakType sectionBreakType)
        {
            // When CommandHelper says a section break cannot be inserted at this position, the
            // method returns without changing anything.
            this.ClearStackIfDirectChange(false);
            if (!CommandHelper.CanExecuteInsertSectionBreak(position))
            {
                return;
            }
            this.InsertSectionBreakInternal(position, style, sectionBreakType);
        }

        /// <summary>
        /// Paragraphs whose list belongs to another document are moved to new lists owned by this
        /// document; the dictionary keeps one new list for each old list, so paragraphs that shared
        /// a list still share one.
        /// </summary>
        private void FixLists()
        {
            Dictionary<DocumentList, DocumentList> newLists = new Dictionary<DocumentList, DocumentList>();
            foreach (var par in EnumerateChildrenOfType<Paragraph>())
            {
                FixParagraphList(par, newLists);
            }
        }

        /// <summary>
        /// Returns true only if every list paragraph and its list both belong to this document; it
        /// stops at the first mismatch.
        /// </summary>
        private bool CheckIfListsAreValid()
        {
            foreach (var par in EnumerateChildrenOfType<Paragraph>())
            {
                if (par.IsInList)
                {
                    RadDocument docOfParagraph = par.GetRootDocument();
                    RadDocument docOfList = this.ListManager.GetDocumentListById(par.ListId).Document;
                    if (docOfParagraph != docOfList || docOfList != this)
                        return false;
                }
            }
            return true;
        }

        private void FixParagraphList(Paragraph par, Dictionary<DocumentList, DocumentList> newLists)
        {
            // Paragraphs outside lists, or whose list already belongs to this document, are left
            // untouched.
            if (par.IsInList && (this.ListManager.GetDocumentListById(par.ListId).Document) != this)
            {
                //Copy the list if this paragraphs document is different than the list's document
                if (!newLists.ContainsKey(this.ListManager.GetDocumentListById(par.ListId)))
                {
                    newLists[this.ListManager.GetDocumentListById(par.ListId)] = new DocumentList(this.ListManager.GetDocumentListById(par.ListId).Style, this);
                }

                newLists[this.ListManager.GetDocumentListById(par.ListId)].AddParagraphInternal(par, par.ListLevel);
            }
        }

        /// <summary>
        /// A start marker with no End, or an end marker with no Start, counts as unpaired.
        /// </summary>
        private List<AnnotationRangeMarkerBase> GetUnpairedAnnotationMarkers()
        {
            List<AnnotationRangeMarkerBase> annotationMarkers = new List<AnnotationRangeMarkerBase>();
            annotationMarkers.AddRange(this.EnumerateChildrenOfType<AnnotationRangeMarkerBase>());

            List<AnnotationRangeMarkerBase> missingAnnotationMarkers = new List<AnnotationRangeMarkerBase>();
            foreach (AnnotationRangeMarkerBase marker in annotationMarkers)
            {
                AnnotationRangeStart rangeStart = marker as AnnotationRangeStart;
                if (rangeStart != null)
                {
                    if (rangeStart.End == null)
                    {
                        missingAnnotationMarkers.Add((AnnotationRangeMarkerBase)rangeStart);
                    }
                }
                else
                {
                    AnnotationRangeEnd rangeEnd = marker as AnnotationRangeEnd;
                    if (rangeEnd.Start == null)
                    {
                        missingAnnotationMarkers.Add((AnnotationRangeMarkerBase)rangeEnd);
                    }
                }
            }

            return missingAnnotationMarkers;
        }

        /// <summary>
        /// Numbers annotation ranges from 1 in document order, giving each start and its end the
        /// same ID, so two ranges get 1 and 2; comment bodies, note bodies and header/footer
        /// documents are renumbered by their own recursive calls, each starting again at 1.
        /// </summary>
        internal void ReindexAnnotationMarkers()
        {
            int currentAnnotationId = 1;
            foreach (Paragraph p in this.EnumerateChildrenOfType<Paragraph>())
            {
                foreach (AnnotationRangeStart rangeMarker in p.EnumerateChildrenOfType<AnnotationRangeStart>())
                {
                    rangeMarker.End.AnnotationID = currentAnnotationId;
                    rangeMarker.AnnotationID = currentAnnotationId;
                    currentAnnotationId++;
                }

                foreach (CommentRangeEnd endOfComment in p.EnumerateChildrenOfType<CommentRangeEnd>())
                {
                    if (endOfComment.Comment != null && endOfComment.Comment.Body != null)
                    {
                        endOfComment.Comment.Body.ReindexAnnotationMarkers();
                    }
                }

                foreach (NoteRangeEndBase endOfNote in p.EnumerateChildrenOfType<NoteRangeEndBase>())
                {
                    if (endOfNote.Note != null && endOfNote.Note.Body != null)
                    {
                        endOfNote.Note.Body.ReindexAnnotationMarkers();
                    }
                }
            }

            foreach(RadDocument headerFooterDoc in this.GetAllHeaderFooterDocuments())
            {
                headerFooterDoc.ReindexAnnotationMarkers();
            }
        }

        /// <summary>
        /// The first marker with an ID is stored; the next marker with the same ID is treated as
        /// the end and the stored one as the start, so the sequence must list a start before its
        /// end. For start(5), end(5) the start is stored, then the end pairs with it and the ID is
        /// freed.
        /// </summary>
        internal static void PairAnnotationRanges(IEnumerable<AnnotationRangeMarkerBase> annotationMarkers)
        {
            Dictionary<int, AnnotationRangeMarkerBase> annotations = new Dictionary<int, AnnotationRangeMarkerBase>();

            foreach (AnnotationRangeMarkerBase marker in annotationMarkers)
            {
                AnnotationRangeMarkerBase pairedMarker;
                if (annotations.TryGetValue(marker.AnnotationID, out pairedMarker))
                {
                    AnnotationRangeStart rangeStart = (AnnotationRangeStart)pairedMarker;
                    AnnotationRangeEnd rangeEnd = (AnnotationRangeEnd)(AnnotationRangeMarkerBase)marker;
                    rangeEnd.UpdateAnnotationID();
                    rangeEnd.PairWithStart(rangeStart);
                    annotations.Remove(marker.AnnotationID);
                }
                else
                {
                    annotations.Add(marker.AnnotationID, marker);
                }
            }
        }

        private void InsertDocumentElementInternal(DocumentPosition position, DocumentElement elementToCopy)
        {
            // Breaks and copied inlines are inserted at the caret through InsertInlineInternal.
            if (elementToCopy is Break)
            {
                this.InsertInlineInternal(elementToCopy as Break);
            }
            else if (elementToCopy is Span)
            {
                // Span insertion works at the caret, so the paste position is then moved to match
                // it.
                this.InsertSpanInternal(elementToCopy as Span, this.CaretPosition);
                position.MoveToPosition(this.CaretPosition);
            }
            else if (elementToCopy is Inline)
            {
                // An element copy plus CopyContentFrom produces the inline that is inserted.
                Inline inlineCopy = (Inline)elementToCopy.CreateElementCopy();
                inlineCopy.CopyContentFrom(elementToCopy);
                this.InsertInlineInternal(inlineCopy);
            }
            else if (elementToCopy is Paragraph)
            {
                Paragraph paragraph = elementToCopy as Paragraph;
                this.InsertParagraphInternal(position, paragraph);
            }
            else if (elementToCopy is Table)
            {
                this.InsertTableInternal(position, (Table)elementToCopy);
            }
            else if (elementToCopy is Section)
            {
                // A section is only applied when the current paragraph sits directly in a section
                // box; inside other containers, such as table cells, it is skipped.
                ParagraphLayoutBox paragraphBox = position.GetCurrentParagraphBox();
                if (paragraphBox != null)
                {
                    if (!(paragraphBox.Parent is SectionLayoutBox))
                    {
                        return;
                    }
                }

                Section sectionToCopy = elementToCopy as Section;
                if (sectionToCopy != null)
                {
                    this.BeginStructureChange();
                    ParagraphLayoutBox layoutBox = position.GetCurrentParagraphBox();
                    // The section is split at the position, and the section just before it then
                    // takes the copied section's properties and has its layout invalidated.
                    this.SplitSection(position, layoutBox);

                    DocumentPosition afterBreak = new DocumentPosition(position, false);
                    afterBreak.MoveToPrevious();
                    Section currentSection = afterBreak.GetCurrentSectionBox().AssociatedSection;
                    currentSection.CopyPropertiesFrom(sectionToCopy);
                    currentSection.InvalidateAssociatedBoxesLayout();
                    this.EndStructureChange(true);
                }
            }
        }

        /// <summary>
        /// Walks the layout boxes after currFirstBox that are still associated with originalSection
        /// and points each one to newSection.
        /// </summary>
        static private void AssociateBoxesWithNewSection(LayoutBox currFirstBox, Section originalSection, Section newSection)
        {
            LayoutBox currentLayoutBox = DocumentStructureCollection.GetNextAssociatedLayoutBox(currFirstBox, originalSection);
            while (currentLayoutBox != null)
            {
                currentLayoutBox.AssociatedDocumentElement = newSection;
                currentLayoutBox = DocumentStructureCollection.GetNextAssociatedLayoutBox(currentLayoutBox, originalSection);
            }
        }

        /// <summary>
        /// A deep copy of the table, with its paragraphs' list IDs remapped, is inserted before the
        /// paragraph at the position in that paragraph's parent, and empty formatting spans are
        /// then removed from the copy.
        /// </summary>
        private void InsertTableInternal(DocumentPosition position, Table table)
        {
            DocumentPosition pos = new DocumentPosition(position);

            Block parentElement = pos.GetCurrentParagraphBox().AssociatedParagraph;

            Table tableCopy = table.CreateDeepCopy() as Table;

            foreach (Paragraph paragraph in tableCopy.EnumerateChildrenOfType<Paragraph>())
            {
                FixListForParagraph(paragraph);
            }

            LayoutBox parentFromBox = DocumentStructure.DocumentStructureCollection.GetParent(parentElement.FirstLayoutBox);
            parentFromBox.AssociatedDocumentElement.Children.AddBefore(parentElement, tableCopy);

            RadDocument.CleanBlockFormEmptySpans(tableCopy);
        }

        /// <summary>
        /// Remaps the paragraph's list ID through the list manager's mapping; nothing changes when
        /// the mapping is null or has no entry for the ID.
        /// </summary>
        internal void FixListForParagraph(Paragraph paragraph)
        {
            if (this.ListManager.UsedDocumentListIdToNewDocumentListIds != null && this.ListManager.UsedDocumentListIdToNewDocumentListIds.ContainsKey(paragraph.ListId))
            {
                paragraph.ListId = this.ListManager.UsedDocumentListIdToNewDocumentListIds[paragraph.ListId];
            }
        }

        /// <summary>
        /// Creates a deep copy of the document, including its styles, lists and bibliographic sources.
        /// </summary>
        /// <returns>A new instance of the object that was called.</returns>
        public override DocumentElement CreateDeepCopy()
        {
            return this.CreateDeepCopy(true);
        }

        /// <summary>
        /// The document is measured and arranged before copying; empty formatting spans are removed
        /// from the copy's blocks and foreign lists are rebuilt. Styles and lists are cloned only
        /// when copyStyles is true, while bibliographic sources are always copied as new instances.
        /// </summary>
        internal RadDocument CreateDeepCopy(bool copyStyles)
        {
            EnsureDocumentMeasuredAndArranged();
            RadDocument copy = (RadDocument)base.CreateDeepCopy();

            foreach (Section section in copy.Sections)
            {
                foreach (Block block in section.Blocks)
                {
                    block.CleanEmptyFormattingSpan();
                }
            }

            copy.FixLists();

            if (copyStyles)
            {
                if (copy.StyleRepository != this.StyleRepository)
                {
                    copy.CloneStylesFrom(this);
                }

                copy.CloneDocumentListsFrom(this);
            }

            foreach (BibliographicSource source in BibliographicSources)
            {
                copy.BibliographicSources.Add(new BibliographicSource(source));
            }

            copy.SelectedBibliographicStyle = this.SelectedBibliographicStyle;

            return copy;
        }

        internal static void CleanBlockFormEmptySpans(Block block)
        {
            foreach (Paragraph paragraph in block.EnumerateChildrenOfType<Paragraph>())
            {
                paragraph.CleanEmptyFormattingSpan();
            }
        }

        /// <summary>
        /// At the start of a paragraph the copy goes after the previous block on the same level, or
        /// before the current block when it is the first one; otherwise it goes after the current
        /// block.
        /// </summary>
        void InsertParagraphInternal(DocumentPosition position, Paragraph paragraph)
        {
            Block block = position.GetCurrentParagraphBox().AssociatedParagraph;
            bool caretAtFirstParagraphBox = false;
            if (DocumentPosition.IsAtParagraphStart(position))
            {
                LayoutBox box = DocumentStructureCollection.GetPreviousSiblingForDocumentElementOnSamelevel(block.FirstLayoutBox, block.Parent);
                if (box != null)
                {
                    block = (Block)box.AssociatedDocumentElement;
                }
                else
                {
                    caretAtFirstParagraphBox = true;
                }
            }

            Paragraph copy = paragraph.CreateDeepCopy() as Paragraph;
            FixListForParagraph(copy);

            DocumentElement sectionParent = DocumentStructure.DocumentStructureCollection.GetParent(block.FirstLayoutBox).AssociatedDocumentElement;
            if (caretAtFirstParagraphBox)
            {
                sectionParent.Children.AddBefore(block, copy);
            }
            else
            {
                sectionParent.Children.AddAfter(block, copy);
            }

            copy.CleanEmptyFormattingSpan();
        }

        void DeleteInternal(bool deletePrevious)
        {
            // With no selection, deletion acts on the caret position in the given direction.
            if (this.Selection.IsEmpty)
            {
                this.DeleteInternal(this.CaretPosition, deletePrevious);
            }
            else
            {
                DocumentPosition documePositionMark = null;
                // Ranges are deleted from last to first, so earlier ranges keep valid positions
                // while later text is removed.
                foreach (SelectionRange range in this.Selection.Ranges.GetCopy().SortDescending())
                {
                    //We check if the range is the last one so we can move the caret afterwards
                    if (range.EndPosition == this.Selection.Ranges.Last.EndPosition)
                    {
                        documePositionMark = new DocumentPosition(range.EndPosition, false);
                        documePositionMark.AnchorToNextFormattingSymbol();
                    }
                    this.DeleteRangeInternal(range);
                }
                if (documePositionMark != null)
                {
                    documePositionMark.RemoveAnchorFromNextFormattingSymbol();
                    CaretPosition.MoveToPosition(documePositionMark);
                }
                this.Selection.Clear();
            }
        }
 
        #endregion
    }
}
