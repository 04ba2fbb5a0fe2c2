using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.TextSearch
{
    /// <summary>
    /// A range of the document between two positions.
    /// </summary>
    public class TextRange
    {
        public TextRange(DocumentPosition startPosition, DocumentPosition endPosition)
        {
            this.StartPosition = startPosition;
            this.EndPosition = endPosition;
        }

        public DocumentPosition StartPosition { get; private set; }

        public DocumentPosition EndPosition { get; private set; }

        /// <summary>Selects the range in the document (the caret goes to its end first: moving it clears a selection).</summary>
        public void SetSelection(RadDocument document)
        {
            document.CaretPosition.MoveToPosition(this.EndPosition);
            document.Selection.SetSelection(this.StartPosition, this.EndPosition);
        }
    }

    /// <summary>
    /// A word of the document: its text, where it is, and the span boxes it is laid out in.
    /// </summary>
    public class WordInfo
    {
        private readonly IList<SpanLayoutBox> boxes;

        internal WordInfo(string word, TextRange wordPosition, IList<SpanLayoutBox> boxes)
        {
            this.Word = word;
            this.WordPosition = wordPosition;
            this.boxes = boxes;
        }

        public string Word { get; private set; }

        public TextRange WordPosition { get; private set; }

        /// <summary>
        /// Records on the word's boxes that it is misspelt, so it is underlined and checked again later.
        /// </summary>
        public void MarkAsIncorrect()
        {
            foreach (SpanLayoutBox box in this.boxes)
            {
                box.SpellCheckResult = false;
            }
        }

        /// <summary>Records the boxes of this word as checked and correct (the word is ignored here).</summary>
        public void MarkAsCorrect()
        {
            foreach (SpanLayoutBox box in this.boxes)
            {
                box.SpellCheckResult = true;
            }
        }
    }

    /// <summary>
    /// The text of the span boxes of a part of the document, cut into words. Only boxes the filter accepts
    /// take part (the proofing manager maps the boxes not checked yet); formatting symbols (paragraph and line
    /// ends, tabs), annotations that split words and every character that is not a letter, digit or apostrophe
    /// end a word.
    /// </summary>
    public class DocumentTextMap
    {
        private readonly RadDocument document;
        private readonly Predicate<SpanLayoutBox> filter;
        private readonly List<SpanLayoutBox> boxes = new List<SpanLayoutBox>();

        public DocumentTextMap(RadDocument document, Predicate<SpanLayoutBox> filter)
        {
            this.document = document;
            this.filter = filter;
        }

        /// <summary>
        /// Maps the span boxes from the one at the start position to the one at the end position (to the end of
        /// the document when there is no end).
        /// </summary>
        public void InitMap(DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            this.boxes.Clear();
            SpanLayoutBox last = toPosition == null ? null : toPosition.GetCurrentSpanBox();
            for (SpanLayoutBox box = fromPosition.GetCurrentSpanBox(); box != null; box = NextSpanBox(box))
            {
                this.boxes.Add(box);
                if (box == last)
                {
                    break;
                }
            }
        }

        /// <summary>
        /// The words of the mapped boxes. Words with digits are left out unless includeWordsWithNumbers, words
        /// in capitals unless includeUppercaseWords; with markAsChecked the boxes of each word returned are
        /// recorded as checked (MarkAsIncorrect records the opposite).
        /// </summary>
        public IEnumerable<WordInfo> GetListOfWords(bool markAsChecked, bool includeUppercaseWords, bool includeWordsWithNumbers)
        {
            StringBuilder word = new StringBuilder();
            List<SpanLayoutBox> wordBoxes = new List<SpanLayoutBox>();
            SpanLayoutBox startBox = null;
            int startOffset = 0;
            SpanLayoutBox endBox = null;
            int endOffset = 0;

            foreach (SpanLayoutBox box in this.boxes)
            {
                bool isWordPart = !(box is FormattingSymbolLayoutBox) && this.filter(box);
                string text = isWordPart ? box.Text : string.Empty;
                if (!isWordPart || (wordBoxes.Count > 0 && !IsAdjacent(wordBoxes[wordBoxes.Count - 1], box)))
                {
                    WordInfo info = this.FinishWord(word, wordBoxes, startBox, startOffset, endBox, endOffset, markAsChecked, includeUppercaseWords, includeWordsWithNumbers);
                    if (info != null)
                    {
                        yield return info;
                    }
                }

                for (int i = 0; i < text.Length; i++)
                {
                    if (IsWordChar(text[i]))
                    {
                        if (word.Length == 0)
                        {
                            startBox = box;
                            startOffset = i;
                        }

                        word.Append(text[i]);
                        endBox = box;
                        endOffset = i + 1;
                        if (!wordBoxes.Contains(box))
                        {
                            wordBoxes.Add(box);
                        }
                    }
                    else
                    {
                        WordInfo info = this.FinishWord(word, wordBoxes, startBox, startOffset, endBox, endOffset, markAsChecked, includeUppercaseWords, includeWordsWithNumbers);
                        if (info != null)
                        {
                            yield return info;
                        }
                    }
                }
            }

            WordInfo lastWord = this.FinishWord(word, wordBoxes, startBox, startOffset, endBox, endOffset, markAsChecked, includeUppercaseWords, includeWordsWithNumbers);
            if (lastWord != null)
            {
                yield return lastWord;
            }
        }

        /// <summary>
        /// Moves the position to the start of the first box of the word it is in (a word can span boxes of
        /// different formatting).
        /// </summary>
        public static void MoveToFirstBoxInWord(DocumentPosition position)
        {
            SpanLayoutBox box = position.GetCurrentSpanBox();
            if (box == null)
            {
                return;
            }

            SpanLayoutBox previous = PreviousSpanBox(box);
            while (previous != null && ContinuesWord(previous, box))
            {
                box = previous;
                previous = PreviousSpanBox(box);
            }

            position.MoveToInline(box, 0);
        }

        /// <summary>
        /// Moves the position to the last box of the word it is in.
        /// </summary>
        public static void MoveToLastBoxInWord(DocumentPosition position)
        {
            SpanLayoutBox box = position.GetCurrentSpanBox();
            if (box == null)
            {
                return;
            }

            SpanLayoutBox next = NextSpanBox(box);
            while (next != null && ContinuesWord(box, next))
            {
                box = next;
                next = NextSpanBox(box);
            }

            position.MoveToInline(box, 0);
        }

        /// <summary>
        /// True for the markers of fields, hyperlinks and note marks: a word does not run across them.
        /// </summary>
        public static bool IsWordSplitterAnnotation(Inline inline)
        {
            return inline is FieldRangeStartBase || inline is FieldRangeEndBase;
        }

        internal static bool IsWordChar(char c)
        {
            return char.IsLetterOrDigit(c) || c == '\'' || c == '\u2019';
        }

        internal static SpanLayoutBox NextSpanBox(SpanLayoutBox box)
        {
            return DocumentStructureCollection.GetNextElementOfType(box, typeof(SpanLayoutBox)) as SpanLayoutBox;
        }

        private static SpanLayoutBox PreviousSpanBox(SpanLayoutBox box)
        {
            return DocumentStructureCollection.GetPreviousElementOfType(box, typeof(SpanLayoutBox)) as SpanLayoutBox;
        }

        /// <summary>
        /// True when the second box goes on with the word the first ends with (no space, symbol or break
        /// between them).
        /// </summary>
        private static bool ContinuesWord(SpanLayoutBox first, SpanLayoutBox second)
        {
            if (first is FormattingSymbolLayoutBox || second is FormattingSymbolLayoutBox)
            {
                return false;
            }

            string firstText = first.Text;
            string secondText = second.Text;
            return firstText.Length > 0 && secondText.Length > 0 && IsWordChar(firstText[firstText.Length - 1]) && IsWordChar(secondText[0]) && IsAdjacent(first, second);
        }

        /// <summary>
        /// True when the second box directly follows the first in the same paragraph.
        /// </summary>
        private static bool IsAdjacent(SpanLayoutBox first, SpanLayoutBox second)
        {
            return NextSpanBox(first) == second && first.AssociatedSpan != null && second.AssociatedSpan != null
                && first.AssociatedSpan.Parent == second.AssociatedSpan.Parent
                && (first.AssociatedSpan == second.AssociatedSpan || first.AssociatedSpan.NextSibling == second.AssociatedSpan);
        }

        private WordInfo FinishWord(StringBuilder word, List<SpanLayoutBox> wordBoxes, SpanLayoutBox startBox, int startOffset, SpanLayoutBox endBox, int endOffset, bool markAsChecked, bool includeUppercaseWords, bool includeWordsWithNumbers)
        {
            if (word.Length == 0)
            {
                return null;
            }

            string text = word.ToString().Trim('\'', '\u2019');
            List<SpanLayoutBox> boxesOfWord = new List<SpanLayoutBox>(wordBoxes);
            word.Length = 0;
            wordBoxes.Clear();

            if (text.Length == 0
                || (!includeWordsWithNumbers && text.Any(char.IsDigit))
                || (!includeUppercaseWords && text.Length > 1 && text.Any(char.IsLetter) && text.Where(char.IsLetter).All(char.IsUpper)))
            {
                return null;
            }

            if (markAsChecked)
            {
                foreach (SpanLayoutBox box in boxesOfWord)
                {
                    box.SpellCheckResult = true;
                }
            }

            DocumentPosition start = new DocumentPosition(this.document);
            start.MoveToInline(startBox, startOffset);
            DocumentPosition end = new DocumentPosition(this.document);
            end.MoveToInline(endBox, endOffset);
            return new WordInfo(text, new TextRange(start, end), boxesOfWord);
        }
    }

    /// <summary>
    /// Finds text in the whole document with a regular expression; each match is returned as a range.
    /// Paragraph ends and other formatting symbols count as a space.
    /// </summary>
    public class DocumentTextSearch
    {
        private readonly RadDocument document;

        public DocumentTextSearch(RadDocument document)
        {
            this.document = document;
        }

        public IEnumerable<TextRange> FindAll(string regex)
        {
            this.document.EnsureDocumentMeasuredAndArranged();
            DocumentPosition first = new DocumentPosition(this.document);
            first.MoveToFirstPositionInDocument();

            StringBuilder text = new StringBuilder();
            List<Tuple<SpanLayoutBox, int>> charPositions = new List<Tuple<SpanLayoutBox, int>>();
            for (SpanLayoutBox box = first.GetCurrentSpanBox(); box != null; box = DocumentTextMap.NextSpanBox(box))
            {
                if (box is FormattingSymbolLayoutBox)
                {
                    text.Append(' ');
                    charPositions.Add(Tuple.Create(box, 0));
                    continue;
                }

                string boxText = box.Text;
                for (int i = 0; i < boxText.Length; i++)
                {
                    text.Append(boxText[i]);
                    charPositions.Add(Tuple.Create(box, i));
                }
            }

            List<TextRange> ranges = new List<TextRange>();
            foreach (Match match in Regex.Matches(text.ToString(), regex))
            {
                if (match.Length == 0)
                {
                    continue;
                }

                Tuple<SpanLayoutBox, int> startChar = charPositions[match.Index];
                Tuple<SpanLayoutBox, int> lastChar = charPositions[match.Index + match.Length - 1];
                DocumentPosition start = new DocumentPosition(this.document);
                start.MoveToInline(startChar.Item1, startChar.Item2);
                DocumentPosition end = new DocumentPosition(this.document);
                end.MoveToInline(lastChar.Item1, lastChar.Item2 + 1);
                ranges.Add(new TextRange(start, end));
            }

            return ranges;
        }
    }
}
