/*
 * Deletes content by editing the layout-box tree directly, and also raises the document's events.
 * DeleteRangeInternal orders a range and works on copies of its ends. It first removes the whole
 * paragraphs inside the range with DeleteParagraphsInRangeInternal, then the remaining characters
 * with DeleteInlinesInRangeInternal, which finally calls DeleteInternal once per character. When
 * paragraphs in different sections become adjacent, DeleteSection folds the first section into the
 * second. The rest covers section enumeration over the selection, on-demand measuring, custom list
 * style registration, revision authoring, and the event plumbing. That plumbing lets
 * CommandExecuting handlers cancel and records undoable commands in history.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents contents of a document and offers API for manipulation of the content.
    /// </summary>
    public partial class RadDocument : DocumentElement, ISupportShouldSerialize, ISupportInitialize, INotifyPropertyChanged
    {
        #region Internal stuff
        /// <summary>
        /// Deletes one item next to documentPosition: the one before it when deletePrevious is
        /// true, otherwise the one at it. updatedPosition is a copy that always ends up on the item
        /// to delete; the caller's documentPosition is moved to a valid place around the edit.
        /// Deleting a paragraph mark joins paragraphs, and deleting text may join neighbouring
        /// spans of equal style.
        /// </summary>
        private void DeleteInternal(DocumentPosition documentPosition, bool deletePrevious)
        {
            DocumentPosition updatedPosition = new DocumentPosition(documentPosition);
            if (deletePrevious)
            {
                // At the very start of the document there is nothing before the position, so
                // nothing is deleted.
                if (!updatedPosition.MoveToPrevious())
                {
                    return;
                }
                // Backspace stops at the start of a table cell or where the previous item sits on
                // a different tree level, so it never crosses those boundaries.
                if (DocumentPosition.IsAtCellStart(documentPosition) || updatedPosition.GetCurrentInlineBox().TreeLevel != documentPosition.GetCurrentInlineBox().TreeLevel)
                {
                    return;
                }
            }
            else
            {
                // Forward delete at the end of a table cell does nothing.
                if (DocumentPosition.IsAtCellEnd(documentPosition))
                {
                    return;
                }
                // The caller's position moves forward past the character, while updatedPosition
                // stays on it.
                documentPosition.MoveToNext();
            }

            // Containers are merged from the document's first child layout box before any box is
            // edited; DeleteRangeInternal does the same before its passes.
            this.DocumentLayoutBox.DocumentCollection.MergeContainers(this.DocumentLayoutBox.ChildLayoutBoxes.First);

            InlineLayoutBox currentInlineBox = updatedPosition.GetCurrentInlineBox();
            // Both neighbours are captured before the removal, so they can be joined or have their
            // spell-check state cleared afterwards.
            SpanLayoutBox previousSpanLayoutBox = updatedPosition.GetPreviousInlineBox() as SpanLayoutBox;
            SpanLayoutBox nextSpanLayoutBox = updatedPosition.GetNextInlineBox() as SpanLayoutBox;

            // Deleting an Enter symbol means joining its paragraph with the next one.
            if (currentInlineBox.IsFormattingSymbol && ((FormattingSymbolLayoutBox)currentInlineBox).FormattingSymbol == FormattingSymbols.Enter)
            {
                ParagraphLayoutBox firstParagraph = (ParagraphLayoutBox)DocumentStructureCollection.GetParent(currentInlineBox);
                // Only an Enter that is the last child of its paragraph joins paragraphs; any
                // other Enter falls through and is removed like a plain inline.
                if (currentInlineBox.IsLastChild)
                {
                    ParagraphLayoutBox secondParagraph = (ParagraphLayoutBox)DocumentStructureCollection.GetNextSiblingForDocumentElement(firstParagraph, null);
                    if (secondParagraph != null)
                    {
                        // The joined paragraph takes over the paragraph-symbol formatting of the
                        // second paragraph.
                        this.CopyParagraphSymbolPropetiesFromSecondToFirstParagraph(firstParagraph.AssociatedParagraph, secondParagraph.AssociatedParagraph);

                        // Paragraphs under the same parent element merge directly; paragraphs in
                        // different sections go through DeleteSection, which also merges the
                        // sections.
                        if (firstParagraph.Parent.AssociatedDocumentElement == secondParagraph.Parent.AssociatedDocumentElement)
                        {
                            currentInlineBox.DocumentCollection.MergeTwoLayoutBoxes(firstParagraph, secondParagraph);
                        }
                        else
                        {
                            RadDocument.DeleteSection(firstParagraph, secondParagraph);
                        }
                    }
                    else
                    {
                        // There is no next paragraph, so this is the document's last paragraph
                        // mark. It is removed, together with its paragraph, only when the box
                        // before it is also an Enter symbol; otherwise nothing is deleted.
                        FormattingSymbolLayoutBox previousLayoutBox = DocumentStructureCollection.GetPreviousSiblingForDocumentElement(currentInlineBox, null) as FormattingSymbolLayoutBox;
                        if (previousLayoutBox != null && previousLayoutBox.FormattingSymbol == FormattingSymbols.Enter)
                        {
                            // The caller's position is moved back before the boxes it may rest on
                            // are removed.
                            documentPosition.MoveToPrevious();
                            currentInlineBox.Remove();
                            firstParagraph.DocumentCollection.RemoveChild(firstParagraph);
                        }

                        return;
                    }
                }
            }

            // Non-span inlines and one-character spans are removed as whole boxes; longer spans
            // lose one character in the else branch.
            if (!(currentInlineBox is SpanLayoutBox) ||
                currentInlineBox.Text.Length == 1)
            {
                currentInlineBox.Remove();

                if (previousSpanLayoutBox != null && nextSpanLayoutBox != null)
                {
                    // Spell-check results of both neighbours are reset, because the text around
                    // them changed.
                    previousSpanLayoutBox.SpellCheckResult = null;
                    nextSpanLayoutBox.SpellCheckResult = null;
                    // Two text spans that become adjacent with the same style are joined: for
                    // example, "ab" and "cd" become one box "abcd" and the second box is removed.
                    if (!previousSpanLayoutBox.IsFormattingSymbol && 
                        !nextSpanLayoutBox.IsFormattingSymbol && 
                        previousSpanLayoutBox.AssociatedSpan.HasSameStyle(nextSpanLayoutBox.AssociatedSpan, true, false))
                    {
                        // The box before the previous span is remembered, so that after Update the
                        // variable can be re-read from the structure rather than kept as the old
                        // reference.
                        LayoutBox prevSiblingBox = DocumentStructureCollection.GetPreviousSibling(previousSpanLayoutBox);
                        previousSpanLayoutBox.Update(previousSpanLayoutBox.Text + nextSpanLayoutBox.Text);
                        if (prevSiblingBox != null)
                        {
                            previousSpanLayoutBox = (SpanLayoutBox)DocumentStructureCollection.GetNextSibling(prevSiblingBox);
                        }
                        else
                        {
                            //the span is first, but there are other spans before, that have the same DocumentElement. This is the first of them.
                            previousSpanLayoutBox = (SpanLayoutBox)previousSpanLayoutBox.AssociatedSpan.FirstLayoutBox;
                        }
                        nextSpanLayoutBox.Remove();
                    }
                    // Span merging starts from the previous box unless it is a paragraph mark.
                    if (!(previousSpanLayoutBox.IsFormattingSymbol &&
                        ((FormattingSymbolLayoutBox)previousSpanLayoutBox).FormattingSymbol == FormattingSymbols.Enter))
                    {
                        this.MergeSpansWithSameStyle(previousSpanLayoutBox);
                    }

                    return;
                }

                // With at most one span neighbour there is nothing to join; only spell-check state
                // is reset.
                if (previousSpanLayoutBox != null)
                {
                    previousSpanLayoutBox.SpellCheckResult = null;
                }

                if (nextSpanLayoutBox != null)
                {
                    nextSpanLayoutBox.SpellCheckResult = null;
                }
            }
            else
            {
                // Removes one character at the position's offset inside the span: for example,
                // "hello" at offset 1 becomes "hllo".
                SpanLayoutBox spanToReplace = (SpanLayoutBox)currentInlineBox;
                // The caller's position is anchored to the next formatting symbol while the span
                // text changes and again while spans merge, and released after each step.
                documentPosition.AnchorToNextFormattingSymbol();
                string text = spanToReplace.Text.Remove(updatedPosition.GetCurrentPositionInSpan(), 1);
                spanToReplace.Update(text);
                documentPosition.RemoveAnchorFromNextFormattingSymbol();

                documentPosition.AnchorToNextFormattingSymbol();
                this.MergeSpansWithSameStyle(spanToReplace);
                documentPosition.RemoveAnchorFromNextFormattingSymbol();
            }
        }

        /// <summary>
        /// Folds the section of firstParagraph into the section of secondParagraph. Every layout
        /// box of the first section is re-associated with the second section, and the elements of
        /// their children are reparented to it. The section boxes and then the two paragraphs are
        /// merged. Finally the second section's FirstLayoutBox is set to the first section's, so
        /// the surviving section starts where the first one did.
        /// </summary>
        private static void DeleteSection(ParagraphLayoutBox firstParagraph, ParagraphLayoutBox secondParagraph)
        {
            DocumentStructureCollection collection = firstParagraph.DocumentCollection;

            Section firstSection = firstParagraph.Parent.AssociatedDocumentElement as Section;
            Section secondSection = secondParagraph.Parent.AssociatedDocumentElement as Section;

            foreach (LayoutBox item in firstSection.GetAssociatedLayoutBoxes())
            {
                item.AssociatedDocumentElement = secondSection;

                foreach (LayoutBox childBox in item.Children)
                {
                    childBox.AssociatedDocumentElement.Parent = secondSection;
                }
            }

            collection.MergeTwoLayoutBoxes(firstParagraph.Parent, secondParagraph.Parent);
            collection.MergeTwoLayoutBoxes(firstParagraph, secondParagraph);

            secondSection.FirstLayoutBox = firstSection.FirstLayoutBox;
        }

        /// <summary>
        /// Removes the whole paragraphs lying between the two positions and leaves partial
        /// paragraphs at either end to the inline pass. When fromPosition is at a paragraph start
        /// and the range spans paragraphs, its own paragraph counts as whole. Otherwise a private
        /// copy, detached from change events, is moved to the start of the next paragraph, so the
        /// caller's position is left as it was.
        /// </summary>
        private void DeleteParagraphsInRangeInternal(DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            ParagraphLayoutBox currentParagraphBox = fromPosition.GetCurrentParagraphBox();
            ParagraphLayoutBox lastParagraphBox = toPosition.GetCurrentParagraphBox();

            bool isAtParagraphStart = false;

            if (DocumentPosition.IsAtParagraphStart(fromPosition) && currentParagraphBox != lastParagraphBox)
            {
                isAtParagraphStart = true;
            }
            else
            {
                fromPosition = new DocumentPosition(fromPosition);
                fromPosition.UnsubscribeFromDocumentChangeEvents();
                fromPosition.MoveToEndOfDocumentElement(currentParagraphBox.AssociatedParagraph);
                fromPosition.MoveToNext();
                currentParagraphBox = fromPosition.GetCurrentParagraphBox();
            }

            // When the next paragraph starts after toPosition, for example when both ends lie in
            // one paragraph, no paragraph is whole.
            if (fromPosition > toPosition)
            {
                return;
            }

            // Walks sibling paragraphs up to, but not including, the paragraph of toPosition.
            while (currentParagraphBox != null && currentParagraphBox != lastParagraphBox)
            {
                ParagraphLayoutBox tempBox = currentParagraphBox;
                currentParagraphBox = (ParagraphLayoutBox)DocumentStructureCollection.GetNextSiblingForDocumentElementOnSameLevel(currentParagraphBox, null);
                // A next paragraph in another section is not removed; the two sections are merged.
                // The loop then looks again at tempBox as the merged paragraph, and when the
                // merged paragraph was the last one, tempBox becomes the stop mark.
                if (currentParagraphBox != null &&
                    tempBox.Parent.AssociatedDocumentElement != currentParagraphBox.Parent.AssociatedDocumentElement)
                {
                    DeleteSection(tempBox, currentParagraphBox);
                    if (currentParagraphBox == lastParagraphBox)
                    {
                        lastParagraphBox = tempBox;
                    }

                    currentParagraphBox = tempBox;
                }
                else
                {
                    // A paragraph in the same section is removed, its layout is invalidated, and
                    // its element is told it was removed.
                    tempBox.DocumentCollection.RemoveChild(tempBox);
                    tempBox.InvalidateLayoutAfterEdit();
                    tempBox.AssociatedDocumentElement.CallOnRemoved();
                }
            }

            // Only in this case is fromPosition the caller's own object. It is moved to the start
            // of toPosition's paragraph, so the inline pass begins there.
            if (isAtParagraphStart)
            {
                fromPosition.MoveToPosition(toPosition);
                fromPosition.MoveToFirstPositionInParagraph();
            }
        }

        /// <summary>
        /// Deletes a selection range in two passes: whole paragraphs first, then the characters
        /// that remain between the ends. A collapsed range deletes nothing.
        /// </summary>
        private void DeleteRangeInternal(Telerik.WinForms.Documents.Selection.SelectionRange range)
        {
            DocumentPosition startPosition = range.StartPosition;
            DocumentPosition endPosition = range.EndPosition;
            if (startPosition == endPosition)
            {
                return;
            }

            if (startPosition.GetCurrentParagraphBox() == endPosition.GetCurrentParagraphBox())
            {
                // When both ends are in one paragraph, the paragraph's child indexes are refreshed
                // before the ends are compared and ordered.
                startPosition.GetCurrentParagraphBox().AssociatedParagraph.UpdateChildIndexes();
            }

            //swap
            if (startPosition > endPosition)
            {
                TelerikUtils.Swap(ref startPosition, ref endPosition);
            }

            // The deletion runs on copies of the range ends, which are disposed when the edit
            // finishes.
            using (DocumentPosition from = new DocumentPosition(startPosition, false))
            {
                startPosition = from;
                using (DocumentPosition to = new DocumentPosition(endPosition, false))
                {
                    endPosition = to;
                    this.DocumentLayoutBox.DocumentCollection.MergeContainers(this.DocumentLayoutBox.ChildLayoutBoxes.First);

                    DeleteParagraphsInRangeInternal(startPosition, endPosition);

                    // The copies are subscribed to document change events only after the paragraph
                    // pass, so the inline edits move them along.
                    startPosition.SubscribeToDocumentChangeEvents();
                    endPosition.SubscribeToDocumentChangeEvents();

                    if (startPosition != endPosition)
                    {
                        DeleteInlinesInRangeInternal(startPosition, endPosition);
                    }

                    // The caret lands on the inline box at the end position, at the start
                    // position's offset within the span.
                    this.caretPosition.MoveToInline(endPosition.GetCurrentInlineBox(), startPosition.GetCurrentPositionInSpan());
                }
            }
        }

        /// <summary>
        /// Deletes the characters between two positions that now lie in one paragraph. When the two
        /// boxes differ, near-invisible space symbols (font size 0.0001) are inserted after fromBox
        /// and before toBox as markers. Every box between the markers is then removed, and the
        /// markers go too. The characters still left are counted and deleted one at a time with
        /// forward DeleteInternal.
        /// </summary>
        private void DeleteInlinesInRangeInternal(DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            InlineLayoutBox fromBox = fromPosition.GetCurrentInlineBox();
            InlineLayoutBox toBox = toPosition.GetCurrentInlineBox();

            this.CaretPosition.MoveToInline(fromBox, fromPosition.GetCurrentPositionInSpan());

            int totalDistance = 0;

            if (fromBox != toBox)
            {
                Span dummyfromSpan = new Span();
                dummyfromSpan.FontSize = 0.0001;
                FormattingSymbolLayoutBox from = new FormattingSymbolLayoutBox(dummyfromSpan, fromBox.DocumentCollection, FormattingSymbols.Space);
                toBox.DocumentCollection.AddLeafSiblingAfter(fromBox, from);
                if (fromBox is SpanLayoutBox)
                {
                    // A marker takes over its neighbour's element when that neighbour is a span;
                    // otherwise it keeps its own dummy span.
                    from.AssociatedDocumentElement = fromBox.AssociatedDocumentElement;
                }

                Span dummyToSpan = new Span();
                dummyToSpan.FontSize = 0.0001;
                FormattingSymbolLayoutBox to = new FormattingSymbolLayoutBox(dummyToSpan, fromBox.DocumentCollection, FormattingSymbols.Space);
                toBox.DocumentCollection.AddLeafSiblingBefore(toBox, to);
                if (toBox is SpanLayoutBox)
                {
                    to.AssociatedDocumentElement = toBox.AssociatedDocumentElement;
                }

                // The walk begins at the first box after the start marker and stops at the end
                // marker.
                InlineLayoutBox current = (InlineLayoutBox)DocumentStructureCollection.GetNextSiblingForDocumentElement(from);

                DocumentPosition currentPosition = new DocumentPosition(fromPosition);

                while (current != to)
                {
                    InlineLayoutBox tempBox = current;

                    current = (InlineLayoutBox)DocumentStructureCollection.GetNextSiblingForDocumentElement(current);

                    // An Enter symbol is forward-deleted through DeleteInternal, so its paragraphs
                    // are joined rather than the box being dropped.
                    if (tempBox.IsFormattingSymbol && ((FormattingSymbolLayoutBox)tempBox).FormattingSymbol == FormattingSymbols.Enter)
                    {
                        currentPosition.MoveToInline(tempBox, 0, true);
                        this.DeleteInternal(currentPosition, false);
                        continue;
                    }
                    else
                    {
                        // The working position moves to the next box first, so it never rests on a
                        // box that has been removed.
                        currentPosition.MoveToInline(current, 0, true);
                        tempBox.Remove();
                    }
                }

                from.Remove();
                to.Remove();

                // Counts the characters left: those after fromPosition in fromBox plus those
                // before toPosition in toBox. For example, fromBox "hello" at offset 2 and
                // toPosition at offset 3 give 3 + 5 - 2 = 6.
                totalDistance = toPosition.GetCurrentPositionInSpan() + fromBox.Text.Length - fromPosition.GetCurrentPositionInSpan();
            }
            else
            {
                // Within one box the count is the offset difference; for example, offsets 3 and 7
                // give 4 characters.
                totalDistance = toPosition.GetCurrentPositionInSpan() - fromPosition.GetCurrentPositionInSpan();
            }

            // A non-span fromBox, such as a formatting symbol, is removed outright after the
            // position steps past it, and the span before it is merged with spans of equal style.
            if (!(fromBox is SpanLayoutBox))
            {
                SpanLayoutBox previous = DocumentStructureCollection.GetPreviousSiblingForDocumentElement(fromBox, null) as SpanLayoutBox;
                fromPosition.MoveToNext();

                fromBox.Remove();
                if (previous != null)
                {
                    this.MergeSpansWithSameStyle(previous);
                }
            }

            // Each call deletes the single character at fromPosition, so the loop runs once per
            // counted character.
            for (int i = 0; i < totalDistance; i++)
            {
                this.DeleteInternal(fromPosition, false);
            }
        }

        internal IEnumerable<Section> GetSelectedSections()
        {
            // Ranges that share sections would yield them more than once, so duplicates are
            // dropped.
            return this.GetSelectedSectionsInternal().Distinct<Section>();
        }

        /// <summary>
        /// For each selection range, yields the sibling sections from the range's start section to
        /// its end section, inclusive, in the order of the parent's children. Siblings before the
        /// start are skipped. If the end section does not occur after the start, every following
        /// sibling is yielded.
        /// </summary>
        private IEnumerable<Section> GetSelectedSectionsInternal()
        {
            foreach(Telerik.WinForms.Documents.Selection.SelectionRange range in this.Selection.Ranges)
            {
                Section startSection = range.StartPosition.GetCurrentSection();
                Section endSection = range.EndPosition.GetCurrentSection();
                bool foundEnd = false;
                bool foundStart = false;
                foreach (DocumentElement item in startSection.Parent.Children)
                {
                    if (!foundStart)
                    {
                        if (item == startSection)
                        {
                            foundStart = true;
                        }
                        else
                        {
                            continue;
                        }
                    }

                    if(!foundEnd)
                    {
                        if (item == endSection)
                        {
                            foundEnd = true;
                        }
                    }

                    yield return (Section)item;

                    if (foundEnd)
                    {
                        break;
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Ensures that the document is measured and arranged.
        /// The commands that rely on document layout (e.g. the Find All commmand) must be executed after the document is measured.
        /// The document is considered measured when it has its layout boxes created.
        /// This is not the case when the document is created and is not final visible in a control.
        /// If a command is executed right after the document is constructed and the document is not measured we should first ensure it measured.
        /// Otherwise unpredictable behavior may occur.
        /// </summary>
        public void EnsureDocumentMeasuredAndArranged()
        {
            if (this.measuring)
            {
                // return in order not to allow the method to be invoked again in the Measure() method 
                // (such recursion might occur in case the method is called in the command's Init(), which in its turn
                // changes the document and makes layout invalid.
                return;
            }
            // Measuring and arranging happen only when layout boxes have not yet been created from
            // the content; otherwise the call does nothing.
            bool areLayoutBoxesCreatedFromContent = this.documentLayoutBox.AreLayoutBoxesCreatedFromContent;
            if (!areLayoutBoxesCreatedFromContent)
            {
                this.MeasureAndArrangeInDefaultSize();
            }
        }

        /// <summary>
        /// Properly adds a custom defined ListStyle to the document.
        /// Creates a DocumentList that references the custom ListStyle and stores the DocumentList.
        /// Thus the returned value must be stored somewhere in the document, otherwise it will be garbage collected when go out of scope.
        /// </summary>
        /// <param name="listStyle">The custom DocumentList that should be added to this RadDocument.</param>
        public ListStyle AddCustomListStyle(ListStyle listStyle)
        {
            // Registers two list styles under the stripped form of the given style's StyleLink.
            // One is a new style whose NumStyleLink points at that name; the other is the given
            // style, whose StyleLink is rewritten to the stripped name. A DocumentList and a
            // custom numbering StyleDefinition are then created; the definition shows the original
            // link as its display name and points its ListId at the list. The returned style is
            // the new linking one, not the one passed in.
            string initialStyleLink = listStyle.StyleLink;

            string strippedStyleLink = TelerikUtils.StripString(initialStyleLink);
            ListStyle customListInheritedStyle = new ListStyle();
            customListInheritedStyle.NumStyleLink = strippedStyleLink;
            this.ListManager.RegisterListStyleIfNecessary(customListInheritedStyle);
            listStyle.StyleLink = strippedStyleLink;
            this.ListManager.RegisterListStyleIfNecessary(listStyle);

            DocumentList list = new DocumentList(listStyle, this);
            StyleDefinition definition = new StyleDefinition(strippedStyleLink, StyleType.Numbering);
            definition.DisplayName = initialStyleLink;
            definition.IsCustom = true;
            definition.UIPriority = 34;
            definition.ParagraphProperties.ListId = list.ID;
            this.StyleRepository.Add(definition);

            return customListInheritedStyle;
        }

        private void CopyParagraphSymbolPropetiesFromSecondToFirstParagraph(Paragraph firstParagraph, Paragraph secondParagraph)
        {
            // The first paragraph's paragraph-symbol properties are cleared first, so only the
            // second paragraph's values remain after the copy.
            ParagraphProperties paragraphProperties = firstParagraph.ParagraphProperties;
            SpanProperties spanProperties = secondParagraph.ParagraphProperties.ParagraphSymbolProperties;
            paragraphProperties.ParagraphSymbolProperties.ClearProperties();
            firstParagraph.ParagraphProperties.CopyParagraphSymbolProperties(spanProperties);
        }

        internal RevisionInfo CreateRevisionInfo()
        {
            // The author is asked for through the RequestCurrentUserInfo handlers; when none
            // supplies a user, Author is left unset.
            RequestCurrentUserInfoEventArgs args = new RequestCurrentUserInfoEventArgs();
            this.OnRequestCurrentUserInfo(args);

            RevisionInfo info = new RevisionInfo();
            if (args.CurrentUser != null)
            {
                info.Author = args.CurrentUser.RealName;
            }
            return info;
        }

        internal void CloneStylesFrom(RadDocument radDocument)
        {
            this.StyleRepository.CloneStylesFrom(radDocument.StyleRepository);
        }

        internal void CloneDocumentListsFrom(RadDocument radDocument)
        {
            DocumentList.CopyExactLists(radDocument, this);
        }

        protected internal override void OnStyleChanged()
        {
            // Whenever a style is set on the document, its display name is reset to the default
            // document style name.
            base.OnStyleChanged();

            if (this.Style != null)
            {
                this.Style.DisplayName = RadDocumentDefaultStyles.DefaultDocumentStyleDisplayName;
            }
        }

        #region events
        // Handlers of the events below, kept in these fields by the add/remove accessors.
        private EventHandler<DocumentVariableEvaluatingEventArgs> documentVariableEvaluatingHandlers;
        private EventHandler presentationChangingHandlers;
        private EventHandler<PresentationChangedEventArgs> presentationChangedHandlers;
        private EventHandler documentContentChangedHandlers;
        private EventHandler documentArrangedHandlers;
        private EventHandler layoutModeChangedHandlers;
        private EventHandler<DocumentCommandExecutingEventArgs> commandExecutingHandlers;
        private EventHandler<DocumentCommandExecutedEventArgs> commandExecutedHandlers;

        /// <summary>
        /// Fires before DocumentVariableField instance(s) are evaluated. This event is used to specify the variable value from a formatProvider.
        /// </summary>
        public event EventHandler<DocumentVariableEvaluatingEventArgs> DocumentVariableEvaluating
        {
            add
            {
                this.documentVariableEvaluatingHandlers += value;
            }
            remove
            {
                this.documentVariableEvaluatingHandlers -= value;
            }
        }
        /// <summary>
        /// Handlers run synchronously and can fill in the variable value on the arguments before
        /// evaluation continues.
        /// </summary>
        internal virtual void OnDocumentVariableEvaluating(DocumentVariableEvaluatingEventArgs eventArgs)
        {
            if (this.documentVariableEvaluatingHandlers != null)
            {
                this.documentVariableEvaluatingHandlers(this, eventArgs);
            }
        }

        /// <summary>
        /// Occurs when the presentation of document is changing (before).
        /// </summary>
        public event EventHandler PresentationChanging
        {
            add
            {
                this.presentationChangingHandlers += value;
            }
            remove
            {
                this.presentationChangingHandlers -= value;
            }
        }

        /// <summary>
        /// Called before the presentation has changed.
        /// </summary>
        protected virtual void OnPresentationChanging()
        {
            if (this.presentationChangingHandlers != null)
            {
                this.presentationChangingHandlers(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the presentation of document is changed (after).
        /// </summary>
        public event EventHandler<PresentationChangedEventArgs> PresentationChanged
        {
            add
            {
                this.presentationChangedHandlers += value;
            }
            remove
            {
                this.presentationChangedHandlers -= value;
            }
        }

        /// <summary>
        /// Called after the presentation has changed.
        /// </summary>
        /// <param name="e"></param>
        protected virtual void OnPresentationChanged(PresentationChangedEventArgs e)
        {
            if (this.presentationChangedHandlers != null)
            {
                this.presentationChangedHandlers(this, e);
            }
        }

        /// <summary>
        /// Private store for DocumentContentChanged handlers; the public event adds its executor
        /// setup on top of it.
        /// </summary>
        private event EventHandler documentContentChanged
        {
            add
            {
                this.documentContentChangedHandlers += value;
            }
            remove
            {
                this.documentContentChangedHandlers -= value;
            }
        }

        /// <summary>
        /// Fires when the document content changed. 
        /// Fires the first time only if at least one of the <see cref="DocumentContentChanged"/> event handlers is subscribed.
        /// This event is raised ONLY when the content is changed (not when it is just laid out or only its presentation has changed).
        /// </summary>
        public event EventHandler DocumentContentChanged
        {
            add
            {
                // The content-changed executor is set up before the handler is stored; while it is
                // null, CallOnDocumentContentChanged does nothing.
                this.EnsureContentChangedExecutorInitialized();
                this.documentContentChanged += value;
            }
            remove
            {
                this.documentContentChanged -= value;
            }
        }

        /// <summary>
        /// Called when the document's content has changed.
        /// This method could be invoked only if the DocumentContentChanged event has been subscribed.
        /// </summary>
        protected virtual void OnDocumentContentChanged()
        {
            if (this.documentContentChangedHandlers != null)
            {
                this.documentContentChangedHandlers(this, EventArgs.Empty);
            }
        }

        /// <summary>
        ///  Calls the OnDocumentContentChanged() method of the RadDocument using the contentChangedExecutor in order it to be executed 
        ///  immediately or after a certain delay depending on whether there are other delayed executions queued.
        /// </summary>
        protected void CallOnDocumentContentChanged()
        {
            // Because && binds tighter than ||, this returns while this document initializes, or
            // while a non-null main document initializes.
            if (isInitializing || MainDocument != null && MainDocument.isInitializing)
            {
                // executor should not work during initialialization as sometimes operations are performed, e.g., CloneFrom() method, which calls document.CloneContent()
                // and the null layout boxes are asserted in OnContentChanged();
                return;
            }

            if (this.contentChangedExecutor != null)
            {
                this.contentChangedExecutor.Execute();
            }
        }

        /// <summary>
        /// Gets fired when the document is arranged and it's coordinates are set.
        /// </summary>
        public event EventHandler DocumentArranged
        {
            add
            {
                this.documentArrangedHandlers += value;
            }
            remove
            {
                this.documentArrangedHandlers -= value;
            }
        }

        /// <summary>
        /// Called when the DocumentArranged event is fired.
        /// </summary>
        protected virtual void OnDocumentArranged()
        {
            if (this.documentArrangedHandlers != null)
            {
                this.documentArrangedHandlers(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Called externally to force firing of the DocumentArranged event.
        /// </summary>
        internal void CallOnDocumentArranged()
        {
            this.OnDocumentArranged();
        }

        /// <summary>
        /// Raises only the <see cref="PresentationChanged"/> event.
        /// </summary>
        internal void RaisePresentationChanged(bool isUserInitiated = true)
        {
            this.OnPresentationChanged(new PresentationChangedEventArgs(isUserInitiated));
        }

        /// <summary>
        /// Raises both the DocumentContentChanged and PresentationChanged events, 
        /// as the content has probably changed, hence the presentation has changed.
        /// </summary>
        internal void RaisePresentationAndContentChange(bool isUserInitiated = true)
        {
            // The presentation event is raised first, and the content event is then passed through
            // the executor.
            this.OnPresentationChanged(new PresentationChangedEventArgs(isUserInitiated));
            this.CallOnDocumentContentChanged();
        }

        /// <summary>
        /// Called before the layout mode has changed.
        /// </summary>
        public event EventHandler LayoutModeChanged
        {
            add
            {
                this.layoutModeChangedHandlers += value;
            }
            remove
            {
                this.layoutModeChangedHandlers -= value;
            }
        }

        /// <summary>
        /// Called after the layout mode has changed.
        /// </summary>
        protected virtual void OnLayoutModeChanged()
        {
            if (this.layoutModeChangedHandlers != null)
            {
                this.layoutModeChangedHandlers(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Gets fired when a command is about to be executed.
        /// The event could be cancelled in order to prevent execution of a certain command.
        /// </summary>
        internal event EventHandler<DocumentCommandExecutingEventArgs> CommandExecuting
        {
            add
            {
                this.commandExecutingHandlers += value;
            }
            remove
            {
                this.commandExecutingHandlers -= value;
            }
        }

        /// <summary>
        /// Fires the CommandExecuting event.
        /// </summary>
        /// <param name="args">The execution arguments.</param>
        internal void OnCommandExecuting(DocumentCommandExecutingEventArgs args)
        {
            // Handlers are invoked one by one so that a cancel stops the rest. For example, with
            // three handlers where the second sets Cancel, the third is never called.
            EventHandler<DocumentCommandExecutingEventArgs> handler = this.commandExecutingHandlers;
            if (handler != null)
            {
                Delegate[] handlers = handler.GetInvocationList();
                for (int i = 0; i < handlers.Length; i++)
                {
                    EventHandler<DocumentCommandExecutingEventArgs> concreteHandler = (EventHandler<DocumentCommandExecutingEventArgs>)handlers[i];

                    concreteHandler(this, args);
                    if (args.Cancel)
                    {
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Gets fired when a command has been executed.
        /// </summary>
        public event EventHandler<DocumentCommandExecutedEventArgs> CommandExecuted
        {
            add
            {
                this.commandExecutedHandlers += value;
            }
            remove
            {
                this.commandExecutedHandlers -= value;
            }
        }

        internal void OnCommandExecuted(DocumentCommandExecutedEventArgs args)
        {
            // Only undoable commands are recorded, and only when history is enabled and the
            // command did not run as part of an undo. Recording happens before the handlers are
            // notified.
            if (this.History.IsEnabled && !args.IsInUndo)
            {
                IUndoableDocumentCommand undoableCommand = args.Command as IUndoableDocumentCommand;
                if (undoableCommand != null)
                {
                    this.history.RecordDocumentChange(new DocumentChange(undoableCommand, args.CommandContext));
                }
            }

            if (this.commandExecutedHandlers != null)
            {
                this.commandExecutedHandlers(this, args);
            }
        }
        #endregion
    }
}
