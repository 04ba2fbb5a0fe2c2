/*
 * Moves a DocumentPosition in place to the start or end of the sentence around it. A position
 * counts as a sentence start if it opens a paragraph, or if the paragraph text before it ends in
 * spaces or tabs that follow a sentence delimiter. MoveToSentenceBegin walks backward and
 * MoveToSentenceEnd walks forward, testing each position with IsAtSentenceStart.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.UI.Extensibility.SpellChecking
{
    /// <summary>
    /// Represents an utility class for walking positions to sentence bounds.
    /// </summary>   
    internal static class PositionSentenceWalker
    {
        static readonly HashSet<char> CharsToIngore = new HashSet<char> { ' ', '\t' };
        static readonly HashSet<char> SentenceDelimiters = new HashSet<char> { '.', '!', '?', '…' };

        static bool IsAtSentenceStart(DocumentPosition position)
        {
            if (DocumentPosition.IsAtParagraphStart(position))
                return true;

            SpanLayoutBox currentSpan = position.GetCurrentSpanBox();

            if (currentSpan != null)
            {
                if (currentSpan.IsFormattingSymbol)
                    return false;

                int positionInSpan = position.GetCurrentPositionInSpan();
                char c = currentSpan.Text[positionInSpan];

                // A position sitting on a delimiter is still inside the previous sentence's
                // punctuation, not at a new sentence.
                if (SentenceDelimiters.Contains(c))
                    return false;
            }

            Model.Paragraph paragraph = position.GetCurrentParagraphBox().AssociatedParagraph;

            DocumentPosition paragraphStart = new DocumentPosition(position);
            paragraphStart.MoveToStartOfDocumentElement(paragraph);

            string textBeforePosition = Selection.DocumentSelection.GetTextInRange(paragraphStart, position, true);

            // A sentence start needs a space or tab right before it, so "Hi.There" never splits at
            // 'T'.
            if (string.IsNullOrEmpty(textBeforePosition) || !CharsToIngore.Contains(textBeforePosition[textBeforePosition.Length - 1]))
                return false;

            /* If the current character is CharsToIngore (i.e. ' ' or '\t')
             * and before it we have SentenceDelimiters or CharsToIngore (i.e. ' ' or '\t')
             * then the current position is SentenceBegin*/
            for (int i = textBeforePosition.Length - 1; i >= 0; i--)
            {
                // Example: for "Hi. There" the text before 'T' is "Hi. "; the space is skipped,
                // then '.' returns true.
                if (SentenceDelimiters.Contains(textBeforePosition[i]))
                    return true;

                if (!CharsToIngore.Contains(textBeforePosition[i]))
                    return false;
            }

            return false;
        }

        public static void MoveToSentenceBegin(DocumentPosition position)
        {
            // The current position is tested first, so a position already at a sentence start
            // stays put. If MoveToPrevious fails, the position stays at the earliest place it
            // reached.
            do
            {
                if (IsAtSentenceStart(position))
                {
                    return;
                }
            }
            while (position.MoveToPrevious());
        }

        public static void MoveToSentenceEnd(DocumentPosition position)
        {
            // At the next sentence start the position steps back once, so it ends before that
            // sentence's first character. If no start is found, the loop ends when MoveToNext
            // fails.
            while (position.MoveToNext())
            {
                if (IsAtSentenceStart(position))
                {
                    position.MoveToPrevious();
                    return;
                }
            }

            DocumentPosition documentEnd = new DocumentPosition(position);
            documentEnd.MoveToLastPositionInDocument();
        }
    }
}
