using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// Cuts a span's text into the pieces the layout lays out as boxes: each space, tab, paragraph
    /// break (\r\n) and line/page break symbol alone, words between them, a word cut where its
    /// text direction turns (Hebrew/Arabic against Latin), and, when asked, each East Asian
    /// character alone (lines may break between any two of them).
    /// </summary>
    internal static class TextTokenizer
    {
        private static readonly Regex DecimalNumber = new Regex(@"^[+\-(]?\d+([.,]\d+)*[)%]?$", RegexOptions.Compiled);

        public class WordItem
        {
            public WordItem(string word, bool isRtl, bool isSingleSymbol)
            {
                this.Word = word;
                this.IsRtl = isRtl;
                this.IsSingleSymbol = isSingleSymbol;
                this.IsDecimal = DecimalNumber.IsMatch(word);
            }

            public string Word { get; private set; }
            public bool IsRtl { get; private set; }
            public bool IsSingleSymbol { get; private set; }

            /// <summary>A number (for decimal tab stops, which align on its separator).</summary>
            public bool IsDecimal { get; private set; }
        }

        /// <summary>
        /// The pieces of the text; words of no strong direction (digits, punctuation) take the
        /// given flow (left to right when none is given).
        /// </summary>
        public static IList<WordItem> GetWordsFromText(string text, bool? isRtl, bool splitEastAsianCharacters)
        {
            List<WordItem> words = new List<WordItem>();
            if (string.IsNullOrEmpty(text))
            {
                return words;
            }

            bool defaultRtl = isRtl ?? false;
            StringBuilder word = new StringBuilder();
            bool? wordDirection = null;
            int i = 0;
            while (i < text.Length)
            {
                string separator = GetSeparator(text, i);
                if (separator != null)
                {
                    Flush(words, word, wordDirection, defaultRtl);
                    wordDirection = null;
                    words.Add(new WordItem(separator, defaultRtl, true));
                    i += separator.Length;
                    continue;
                }

                char c = text[i];
                if (splitEastAsianCharacters && IsEastAsian(c))
                {
                    Flush(words, word, wordDirection, defaultRtl);
                    wordDirection = null;
                    words.Add(new WordItem(c.ToString(), defaultRtl, true));
                    i++;
                    continue;
                }

                bool? direction = GetStrongDirection(c);
                if (direction != null && wordDirection != null && direction != wordDirection)
                {
                    Flush(words, word, wordDirection, defaultRtl);
                }

                if (direction != null)
                {
                    wordDirection = direction;
                }

                word.Append(c);
                i++;
            }

            Flush(words, word, wordDirection, defaultRtl);
            return words;
        }

        private static void Flush(List<WordItem> words, StringBuilder word, bool? direction, bool defaultRtl)
        {
            if (word.Length > 0)
            {
                words.Add(new WordItem(word.ToString(), direction ?? defaultRtl, false));
                word.Clear();
            }
        }

        private static string GetSeparator(string text, int index)
        {
            if (string.CompareOrdinal(text, index, FormattingSymbolLayoutBox.ENTER, 0, 2) == 0)
            {
                return FormattingSymbolLayoutBox.ENTER;
            }

            string c = text[index].ToString();
            if (c == FormattingSymbolLayoutBox.SPACE || c == FormattingSymbolLayoutBox.TAB || c == FormattingSymbolLayoutBox.LINE_BREAK ||
                c == FormattingSymbolLayoutBox.PAGE_BREAK || c == "\r" || c == "\n")
            {
                return c;
            }

            return null;
        }

        /// <summary>True for right-to-left letters, false for left-to-right letters, null for characters of no strong direction.</summary>
        private static bool? GetStrongDirection(char c)
        {
            if ((c >= '\u0590' && c <= '\u08FF') || (c >= '\uFB1D' && c <= '\uFDFF') || (c >= '\uFE70' && c <= '\uFEFF'))
            {
                return true;
            }

            return char.IsLetter(c) ? false : (bool?)null;
        }

        private static bool IsEastAsian(char c)
        {
            return (c >= '\u2E80' && c <= '\u9FFF') || (c >= '\uAC00' && c <= '\uD7AF') || (c >= '\uF900' && c <= '\uFAFF') || (c >= '\uFF00' && c <= '\uFFEF');
        }
    }

    /// <summary>The space a paragraph takes before and after it, as laid out.</summary>
    internal static class ParagraphSpacingsCalculator
    {
        /// <summary>"Auto" spacing, the way HTML paragraphs come in: 14 points, none between items of one list.</summary>
        private static readonly float AutomaticSpacing = (float)Unit.PointToDip(14);

        public static void SetActualParagraphSpacing(ParagraphLayoutBox box)
        {
            Paragraph paragraph = box.AssociatedParagraph;
            box.ActualSpacingBefore = paragraph.AutomaticSpacingBefore
                ? (IsInListWithSibling(paragraph, paragraph.PreviousSibling as Paragraph) ? 0 : AutomaticSpacing)
                : (float)paragraph.SpacingBefore;
            box.ActualSpacingAfter = paragraph.AutomaticSpacingAfter
                ? (IsInListWithSibling(paragraph, paragraph.NextSibling as Paragraph) ? 0 : AutomaticSpacing)
                : (float)paragraph.SpacingAfter;
        }

        private static bool IsInListWithSibling(Paragraph paragraph, Paragraph sibling)
        {
            return sibling != null && paragraph.IsInList && sibling.IsInList && sibling.ListId == paragraph.ListId;
        }
    }
}
