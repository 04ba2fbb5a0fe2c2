/*
 * Prepares a document's selection for a hyperlink dialog, supplying the text to show and the
 * HyperlinkInfo of a hyperlink already at the selection or caret. With no selection,
 * GetCurrentHyperlinkInfo also changes the selection, selecting the whole hyperlink under the
 * caret or else the word there. With a selection, it only reads from the first selection range.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Selection
{
    internal static class HyperlinkDialogSelectionHelper
    {
        internal static string GetSelectedTextForHyperlinkDialog(RadDocument document)
        {
            // Result rules: an empty string when nothing is selected, null when the selection
            // cannot be shown as plain link text, and otherwise the selected text.
            string selectedText = string.Empty;
            
            if (!document.Selection.IsEmpty)
            {
                //Call the simple string representation to improve performance. 
                selectedText = document.Selection.GetSelectedText(false);
                // A paragraph break in the text means the selection spans more than one paragraph.
                if (selectedText.Contains("\r\n"))
                {
                    //Do not support multiple paragraphs
                    selectedText = null;
                }
                else
                {
                    SelectionRange selectionRange = document.Selection.Ranges.First;

                    // The walk uses its own DocumentPosition built from the range start, advancing
                    // one inline at a time until it reaches the range end.
                    DocumentPosition position = new DocumentPosition(selectionRange.StartPosition);
                    while (position < selectionRange.EndPosition)
                    {
                        Inline inline = position.GetCurrentInline();
                        // Spans and annotation markers are accepted; the first inline of any other
                        // kind makes the result null.
                        if (!(inline is Span) && !(inline is AnnotationRangeMarkerBase))
                        {
                            //For simple hyperlinks span or fields do not contain other spans or images.
                            selectedText = null;
                            break;
                        }

                        position.MoveToNextInline();
                    }
                }
            }

            return selectedText;
        }

        internal static HyperlinkInfo GetCurrentHyperlinkInfo(RadDocument document)
        {
            // Empty selection: select around the caret and return info from there; otherwise read
            // info from the existing selection without changing it.
            if (document.Selection.IsEmpty)
            {
                return SelectCurrentHyperlinkOrWord(document);
            }
            else
            {
                return GetSelectedHyperlinkInfo(document);
            }
        }

        private static HyperlinkInfo GetSelectedHyperlinkInfo(RadDocument document)
        {
            HyperlinkInfo info = null;
            SelectionRange range = document.Selection.Ranges.First;

            // Only the first range's start is inspected. An inline inside a hyperlink yields its
            // field start, a start or end marker yields its hyperlink start, and anything else
            // falls back to DocumentSelection.GetSelectedHyperlink. Null is returned when no
            // hyperlink is found.
            InlineLayoutBox inlineBox = range.StartPosition.GetCurrentInlineBox();
            if (inlineBox.AssociatedInline.IsInHyperlink)
            {
                var hyperlinkStart = (HyperlinkRangeStart)inlineBox.AssociatedInline.FieldStart;
                info = hyperlinkStart.HyperlinkInfo;
            }
            else if (inlineBox.AssociatedInline is HyperlinkRangeStart)
            {
                var hyperlinkStart = (HyperlinkRangeStart)inlineBox.AssociatedInline;
                info = hyperlinkStart.HyperlinkInfo;
            }
            else if (inlineBox.AssociatedInline is HyperlinkRangeEnd)
            {
                var hyperlinkStart = (HyperlinkRangeStart)((HyperlinkRangeEnd)inlineBox.AssociatedInline).Start;
                info = hyperlinkStart.HyperlinkInfo;
            }
            else
            {
                HyperlinkInfo hyperlinkInfo = null;

                var hyperlinkStart = DocumentSelection.GetSelectedHyperlink(range, ref hyperlinkInfo);
                
                if (hyperlinkStart != null)
                {
                    info = hyperlinkInfo;
                }
            }

            return info;
        }

        private static HyperlinkInfo SelectCurrentHyperlinkOrWord(RadDocument document)
        {
            HyperlinkInfo info = null;
            // Both positions are created on the document layout box and are moved only in the word
            // case.
            var startPosition = new DocumentPosition(document.DocumentLayoutBox, true);
            var endPosition = new DocumentPosition(document.DocumentLayoutBox, true);

            InlineLayoutBox inlineBox = document.CaretPosition.GetCurrentInlineBox();
            // Each of the three hyperlink cases selects the full annotation range from its start
            // and returns its info.
            if (inlineBox.AssociatedInline.IsInHyperlink)
            {
                var hyperlinkStart = (HyperlinkRangeStart)inlineBox.AssociatedInline.FieldStart;
                document.Selection.SelectAnnotationRange(hyperlinkStart);
                info = hyperlinkStart.HyperlinkInfo;
            }
            else if (inlineBox.AssociatedInline is HyperlinkRangeStart)
            {
                var hyperlinkStart = (HyperlinkRangeStart)inlineBox.AssociatedInline;
                document.Selection.SelectAnnotationRange(hyperlinkStart);
                info = hyperlinkStart.HyperlinkInfo;
            }
            else if (inlineBox.AssociatedInline is HyperlinkRangeEnd)
            {
                var hyperlinkStart = (HyperlinkRangeStart)((HyperlinkRangeEnd)inlineBox.AssociatedInline).Start;
                document.Selection.SelectAnnotationRange(hyperlinkStart);
                info = hyperlinkStart.HyperlinkInfo;
            }
            else if (!inlineBox.IsFormattingSymbol)
            {
                InlineLayoutBox firstBox = DocumentPosition.FindFirstBoxForWord(inlineBox);
                InlineLayoutBox lastBox = DocumentPosition.FindLastBoxForWord(inlineBox);

                startPosition.MoveToInline(firstBox, 0);
                endPosition.MoveToInline(lastBox, lastBox.PositionsCountInBox);

                document.Selection.SetSelection(startPosition, endPosition);
            }

            return info;
        }
    }
}
