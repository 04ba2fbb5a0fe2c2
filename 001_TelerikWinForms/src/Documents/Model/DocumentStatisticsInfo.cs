/*
 * Computes word-processor style statistics for a laid-out document by walking its layout box tree
 * once. The internal constructor counts pages as the document layout box's children and takes
 * sections from the model. It then recurses into every box, treating span boxes as leaves that
 * feed the line, word, character, space and paragraph counts. List markers add their own text per
 * list paragraph, and the line of a trailing empty paragraph is subtracted at the end.
 */
using System;
using System.Linq;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;

namespace Telerik.WinForms.Documents.Model
{
    public class DocumentStatisticsInfo
    {
        public int PagesCount { get; set; }

        public int SectionsCount { get; set; }

        public int WordsCount { get; set; }

        public int CharactersCount { get; set; }

        public int SpacesCount { get; set; }

        public int ParagraphsCount { get; set; }

        public int LinesCount { get; set; }

        public DocumentStatisticsInfo()
        {
        }

        internal DocumentStatisticsInfo(RadDocument document)
        {
            this.PagesCount = DocumentStructureCollection.GetChildrenCount(document.DocumentLayoutBox);
            this.SectionsCount = document.Sections.Count;

            ParagraphLineInfo lineInfo = null;
            // lineInfo holds the last line seen across the whole recursion, so it is shared by
            // ref. A line is counted only when a span belongs to a different line than the span
            // before it.
            this.AddStatisticsInfo(document.DocumentLayoutBox, ref lineInfo);

            // RTF behavior: if the last paragraph is empty, don't count its line when computing the statistics
            var lastParagraph = document.Sections.Last.Blocks.Last as Paragraph;
            if (lastParagraph != null && lastParagraph.IsEmpty)
            {
                // The line of this empty paragraph was still counted during the walk, because the
                // line check runs before the empty-paragraph check, so it is subtracted here.
                this.LinesCount -= 1;
            }
        }

        void AddStatisticsInfo(LayoutBox layoutBox, ref ParagraphLineInfo lineInfo)
        {
            var span = layoutBox as SpanLayoutBox;
            if (span != null)
            {
                if (span.LineInfo != lineInfo)
                {
                    this.LinesCount++;
                    lineInfo = span.LineInfo;
                }

                // Formatting symbols add no characters or words. A paragraph mark ends a
                // paragraph, and any other symbol counts as one space.
                if (span.IsFormattingSymbol)
                {
                    var formattingSymbolBox = span as FormattingSymbolLayoutBox;
                    if (formattingSymbolBox.FormattingSymbol == FormattingSymbols.Enter)
                    {
                        var paragraphLayoutBox = span.Parent as ParagraphLayoutBox;
                        var paragraph = paragraphLayoutBox.AssociatedParagraph;

                        // RTF behavior: an empty paragraph affects neither the paragraphs count nor the words/chars count
                        if (paragraph.IsEmpty)
                        {
                            return;
                        }

                        this.ParagraphsCount++;

                        // Also count the list data
                        if (paragraph.IsInList)
                        {
                            this.AddListItemStatistics(paragraph);
                        }

                        return;
                    }
                    else
                    {
                        this.SpacesCount++;
                        return;
                    }
                }

                // Words are counted only at spans that report a word start, not once per span.
                // Characters add each span's full text length.
                if (span.IsWordStart())
                {
                    this.WordsCount++;
                }

                this.CharactersCount += span.Text.Length;
                return;
            }

            // A non-span box contributes nothing itself. Its children are visited in order, which
            // keeps the line tracking sequential.
            foreach (LayoutBox childLayoutBox in layoutBox.ChildLayoutBoxes)
            {
                this.AddStatisticsInfo(childLayoutBox, ref lineInfo);
            }
        }

        private void AddListItemStatistics(Paragraph paragraph)
        {
            string listItemString = ListItemStringFormatter.GetListItemString(paragraph, false);

            // For a marker string of "1. " this adds 2 characters and 1 space; words come from
            // splitting the marker on whitespace.
            int nonWhitespaceChars = CountNonWhiteSpaceCharacters(listItemString);
            this.CharactersCount += nonWhitespaceChars;
            this.SpacesCount += listItemString.Length - nonWhitespaceChars;

            var wordsCount = TelerikHelper.Split(listItemString, c => char.IsWhiteSpace(c)).Count();
            this.WordsCount += wordsCount;
        }

        private static int CountNonWhiteSpaceCharacters(string value)
        {
            int count = 0;
            for (int i = 0; i < value.Length; i++)
            {
                if (!char.IsWhiteSpace(value[i]))
                {
                    count++;
                }
            }

            return count;
        }

        public override string ToString()
        {
            // Characters (with spaces) is derived here as CharactersCount plus SpacesCount rather
            // than stored.
            return string.Format("Pages:   {0}\r\nSections:   {1}\r\nWords:   {2}\r\nCharacters (no spaces):   {3}\r\nCharacters (with spaces):   {4}\r\nParagraphs:   {5}\r\nLines:   {6}",
                this.PagesCount,
                this.SectionsCount,
                this.WordsCount,
                this.CharactersCount,
                this.CharactersCount + this.SpacesCount,
                this.ParagraphsCount,
                this.LinesCount);
        }
    }
}
