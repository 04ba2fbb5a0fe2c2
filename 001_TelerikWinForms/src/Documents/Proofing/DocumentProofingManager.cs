/*
 * Finds misspelled words in a rich-text document, either by collecting every incorrect word in a
 * range or by returning the first one after a position. A full update clears the shared
 * incorrectWords list and cuts the range into pieces at word-splitter annotations. It skips pieces
 * inside hyperlink or mark ranges and checks each remaining word against a fixed word set, the
 * ignored-word dictionary, then the spell checker. Incorrect words are marked on their WordInfo;
 * layout boxes of skipped spans get SpellCheckResult set to true, which the text-map filters use
 * to pass over them.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.TextSearch;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Proofing
{
    public class DocumentProofingManager
    {
        private readonly RadDocument document;
        private readonly ISpellChecker spellChecker;
        private readonly IIgnoredWordDictionary ignoredWords;
        /// <summary>
        /// Holds the results of the last full update; it stays null until the first update, and
        /// later updates clear this same instance rather than replacing it.
        /// </summary>
        private List<WordInfo> incorrectWords;

        /// <summary>
        /// A negative value, as the constructor's -1, means no limit; with 3, collection stops once
        /// three words are in the list.
        /// </summary>
        public int MaximumIncorrectWordsNumber { get; set; }

        public DocumentProofingManager(RadDocument document,  
            ISpellChecker spellChecker, IIgnoredWordDictionary ignoredWords)
        {
            this.MaximumIncorrectWordsNumber = -1;
            this.document = document;
            this.spellChecker = spellChecker;
            this.ignoredWords = ignoredWords;
        }

        /// <summary>
        /// Builds the list on first use only, so later edits are not reflected until
        /// UpdateIncorrectWordsList runs again.
        /// </summary>
        public IList<WordInfo> GetIncorrectWordList()
        {
            if (this.incorrectWords == null)
            {
                this.UpdateIncorrectWordsList();
            }

            return this.incorrectWords;
        }

        public void UpdateIncorrectWordsList()
        {
            this.UpdateIncorrectWordsList(null, null);
        }
        /// <summary>
        /// A null fromPosition starts at the document's first position and a null toPosition ends
        /// at its last, so passing both null checks the whole document.
        /// </summary>
        public void UpdateIncorrectWordsList(DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            this.InitUpdate();

            if (fromPosition == null)
            {
                fromPosition = new DocumentPosition(this.document);
            }

            if (toPosition == null)
            {
                toPosition = new DocumentPosition(this.document);
                toPosition.MoveToLastPositionInDocument();
            }

            // The ranges are produced lazily, so span boxes in an ignored range are marked while
            // this loop is still running, between checks of earlier ranges.
            foreach (var tuple in this.SplitRangeToUpdate(fromPosition, toPosition))
            {
                this.UpdateIncorrectWordsListForRange(tuple.Item1, tuple.Item2);
            }
        }
        private void UpdateIncorrectWordsListForRange(DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            // Only boxes with no spell-check result yet are mapped, so spans already marked true,
            // such as those in ignored ranges, are not rechecked.
            DocumentTextMap map = new DocumentTextMap(this.document, item => item.SpellCheckResult == null);
            map.InitMap(fromPosition, toPosition);

            foreach (WordInfo wordInfo in map.GetListOfWords(true, this.spellChecker.Settings.SpellCheckUppercaseWords,
                 this.spellChecker.Settings.SpellCheckWordsWithNumbers))
            {
                // Checked before each word, so once the limit is hit every later range also stops
                // at its first word.
                if (this.MaximumIncorrectWordsNumber >= 0 && this.incorrectWords.Count >= this.MaximumIncorrectWordsNumber)
                {
                    break;
                }

                if (!this.CheckWordIsCorrect(wordInfo.Word))
                {
                    this.incorrectWords.Add(wordInfo);
                    wordInfo.MarkAsIncorrect();
                }
            }
        }

        /// <summary>
        /// Walks inline by inline, advancing fromPosition itself, and yields start and end pairs
        /// for stretches that are neither split by annotations nor in an ignored range. wordEnd
        /// holds the start of the open stretch, and currentPosition trails one inline behind to
        /// serve as its end.
        /// </summary>
        private IEnumerable<Tuple<DocumentPosition, DocumentPosition>> SplitRangeToUpdate(DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            DocumentPosition wordEnd = null;
            DocumentPosition currentPosition = new DocumentPosition(fromPosition);

            bool isRangeStart = true;
            bool isCurrentPositionInIgnoredRange = false;
            bool isOK = true;

            // Also stops when MoveToNextInline reports it cannot advance, so a range past the
            // document end ends at the last inline.
            while (fromPosition <= toPosition && isOK)
            {
                Inline inline = fromPosition.GetCurrentInline();

                if (DocumentTextMap.IsWordSplitterAnnotation(inline))
                {
                    if (wordEnd != null)
                    {
                        yield return new Tuple<DocumentPosition, DocumentPosition>(wordEnd, new DocumentPosition(currentPosition));
                        wordEnd = null;
                    }
                    isRangeStart = true;
                }
                else
                {
                    // Whether the stretch is ignored is decided once, at its first inline after a
                    // splitter, and carried over the following inlines.
                    if (isRangeStart)
                    {
                        isCurrentPositionInIgnoredRange = this.IsPositionInIgnoredRange(fromPosition);
                        isRangeStart = false;
                    }

                    // An ignored stretch closes any open range first, so text before a hyperlink
                    // or mark is still checked.
                    if (isCurrentPositionInIgnoredRange)
                    {
                        if (wordEnd != null)
                        {
                            yield return new Tuple<DocumentPosition, DocumentPosition>(wordEnd, new DocumentPosition(currentPosition));
                            wordEnd = null;
                        }

                        if (inline is Span)
                        {
                            foreach (SpanLayoutBox spanBox in inline.GetAssociatedLayoutBoxes())
                            {
                                spanBox.SpellCheckResult = true;
                            }
                        }
                    }
                    else
                    {
                        if (wordEnd == null)
                        {
                            wordEnd = new DocumentPosition(fromPosition);
                        }
                    }
                }

                currentPosition.MoveToPosition(fromPosition);
                isOK = fromPosition.MoveToNextInline();
            }

            // A stretch still open at the end runs up to toPosition rather than the last visited
            // inline.
            if (wordEnd != null)
            {
                yield return new Tuple<DocumentPosition, DocumentPosition>(wordEnd, toPosition);
            }
        }

        /// <summary>
        /// Uses the document that owns the position's box, which may differ from this.document, and
        /// treats hyperlink ranges and any mark range as ignored.
        /// </summary>
        private bool IsPositionInIgnoredRange(DocumentPosition fromPosition)
        {
            RadDocument document = fromPosition.DocumentBox.AssociatedDocument;
            Inline inline = fromPosition.GetCurrentInline();

            if (document.IsInAnnotationRange<HyperlinkRangeStart>(inline, true))
            {
                return true;
            }

            if (document.IsInAnnotationRange<MarkRangeStartBase>(inline, true))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Must run before a check: it throws without a spell checker and empties incorrectWords,
        /// so anyone holding the list from GetIncorrectWordList sees it cleared.
        /// </summary>
        private void InitUpdate()
        {
            if (this.spellChecker == null)
            {
                throw new InvalidOperationException("spellChecker should be assigned before calling UpdateIncorrectWordsList.");
            }

            if (this.incorrectWords == null)
            {
                this.incorrectWords = new List<WordInfo>();
            }
            else
            {
                this.incorrectWords.Clear();
            }

        }

        public TextRange GetNextError(DocumentPosition fromPosition)
        {
            return this.GetNextError(fromPosition, null);
        }

        public TextRange GetNextError(DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            WordInfo word = GetNextErrorWord(fromPosition, toPosition);
            if (word == null)
            {
                return null;
            }

            // Returns only the range of the word; null means no error was found before toPosition.
            return word.WordPosition;
        }

        public WordInfo GetNextErrorWord(DocumentPosition fromPosition)
        {
            return this.GetNextErrorWord(fromPosition, null);
        }

        /// <summary>
        /// Also clears incorrectWords through InitUpdate, yet never adds to it; the word found is
        /// only marked and returned.
        /// </summary>
        public WordInfo GetNextErrorWord(DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            this.InitUpdate();

            // Unlike a full update, boxes already checked as false are mapped again, so a known
            // error is found again; boxes marked true are skipped.
            DocumentTextMap map = new DocumentTextMap(this.document,
                item => item.SpellCheckResult == null || item.SpellCheckResult == false);

            // A new position is moved back to the start of its word, so a search starting mid-word
            // still sees the whole word.
            DocumentPosition pos = new DocumentPosition(fromPosition);
            DocumentTextMap.MoveToFirstBoxInWord(pos);
            map.InitMap(pos, toPosition);

            foreach (WordInfo wordInfo in map.GetListOfWords(true, this.spellChecker.Settings.SpellCheckUppercaseWords,
                 this.spellChecker.Settings.SpellCheckWordsWithNumbers))
            {
                if (!this.CheckWordIsCorrect(wordInfo.Word))
                {
                    wordInfo.MarkAsIncorrect();
                    return wordInfo;
                }
            }

            return null;
        }

        /// <summary>
        /// Tries a fixed set of five words compared by ordinal, case-sensitive match, then the
        /// ignored words, then the spell checker, returning at the first that accepts.
        /// </summary>
        protected virtual bool CheckWordIsCorrect(string word)
        {
            if (string.CompareOrdinal(word, "Telerik") == 0 ||
                string.CompareOrdinal(word, "Microsoft") == 0 ||
                string.CompareOrdinal(word, "Silverlight") == 0 ||
                string.CompareOrdinal(word, "RadRichTextBox") == 0 ||
                string.CompareOrdinal(word, "RadControls") == 0)
            {
                return true;
            }

            if (this.ignoredWords != null && this.ignoredWords.ContainsWord(word))
            {
                return true;
            }

            return this.spellChecker.CheckWordIsCorrect(word);
        }
    }
}
