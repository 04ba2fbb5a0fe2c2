/*
 * Builds a small standalone RadDocument holding the sentence around a misspelled word, with the
 * word itself in bold red. Create widens the word's range to sentence bounds through
 * PositionSentenceWalker. It then copies three selections from the main document in this order:
 * the text before the word, the word, and the text after it. The word's copy comes from
 * CreateFragmentForIncorrectWord, which recolors its spans. The surrounding text comes from
 * CreateFragment with its formatting left as it is.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.TextSearch;

namespace Telerik.WinForms.Documents.UI.Extensibility.SpellChecking
{
    /// <summary>
    /// Represents an utility class for creating the document context used when showing SpellingErrorDialog, 
    /// i.e. document only with a sentence that includes the incorrect word highlighted in red.
    /// </summary>
    internal static class SpellCheckingContextDocumentFactory
    {
        public static RadDocument Create(RadDocument mainDocument, TextRange incorrectWordRange)
        {
            DocumentPosition sentenceStartPosition = new DocumentPosition(incorrectWordRange.StartPosition);
            PositionSentenceWalker.MoveToSentenceBegin(sentenceStartPosition);

            DocumentPosition sentenceEndPosition = new DocumentPosition(incorrectWordRange.EndPosition);
            PositionSentenceWalker.MoveToSentenceEnd(sentenceEndPosition);

            RadDocument result = new RadDocument();

            // Skipped when the sentence begins at the word itself, for example a misspelled first
            // word.
            if (sentenceStartPosition != incorrectWordRange.StartPosition)
            {
                DocumentFragment beforeIncorrectWordFragment = CreateFragment(mainDocument, sentenceStartPosition, incorrectWordRange.StartPosition);
                result.InsertFragmentPublicSubstitute(beforeIncorrectWordFragment);
            }

            // The caret is parked at the end of the leading text and its box index is recorded.
            // After the word and trailing text are inserted, RestorePositionFromBoxIndex puts the
            // caret back from that index.
            result.CaretPosition.MoveToLastPositionInDocument();
            result.CaretPosition.AnchorToCurrentBoxIndex();

            DocumentFragment incorrectWordFragment = CreateFragmentForIncorrectWord(mainDocument, incorrectWordRange);
            result.InsertFragmentPublicSubstitute(incorrectWordFragment);

            if (sentenceEndPosition != incorrectWordRange.EndPosition)
            {
                DocumentFragment afterIncorrectWordFragment = CreateFragment(mainDocument, incorrectWordRange.EndPosition, sentenceEndPosition);
                result.InsertFragmentPublicSubstitute(afterIncorrectWordFragment);
            }

            result.CaretPosition.RestorePositionFromBoxIndex((bool?)null);

            // Copies the main document's formatting-symbol visibility so the context is shown the
            // same way.
            result.ShowFormattingSymbols = mainDocument.ShowFormattingSymbols;
            return result;
        }

        static DocumentFragment CreateFragmentForIncorrectWord(RadDocument mainDocument, TextRange incorrectWordRange)
        {
            var documentSelection = new DocumentSelection(mainDocument);
            documentSelection.SetSelectionStart(incorrectWordRange.StartPosition);
            documentSelection.AddSelectionEnd(incorrectWordRange.EndPosition);
            var fragment = documentSelection.CopySelectedDocumentElements(false);
            // Every Span under every copied element is made bold and red, so a word split over
            // several runs is highlighted whole.
            foreach (var element in fragment.DocumentElementsList)
            {
                var runs = element.EnumerateChildrenOfType<Span>();

                foreach (var run in runs)
                {
                    run.FontWeight = FontWeights.Bold;
                    run.ForeColor = Colors.Red;
                }
            }
            return fragment;
        }

        /// <summary>
        /// Copies the elements between two positions into a fragment for insertion into the context
        /// document.
        /// </summary>
        static DocumentFragment CreateFragment(RadDocument document, DocumentPosition fromPosition, DocumentPosition toPosition)
        {
            var documentSelection = new DocumentSelection(document);
            documentSelection.SetSelectionStart(fromPosition);
            documentSelection.AddSelectionEnd(toPosition);

            return documentSelection.CopySelectedDocumentElements(false);
        }
    }
}
