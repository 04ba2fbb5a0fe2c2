/*
 * Decides whether an indent change may run. When tab stops and paragraph starts are respected, it
 * requires the editor to accept tabs and the caret or selection start to sit at a paragraph start.
 */
using Telerik.WinControls;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    internal static class ParagraphChangeIndentCommandHelper
    {
        public static bool CanExecute(RadRichTextBox radRichTextBox, bool respectParagraphBeginningAndTabStops)
        {
            // When the flag is off, indenting is always allowed.
            if (!respectParagraphBeginningAndTabStops)
            {
                return true;
            }

            if (!radRichTextBox.AcceptsTab)
            {
                return false;
            }

            bool isSelectionStartAtTheBeginningOfParagraph;
            if (radRichTextBox.Document.Selection.IsEmpty)
            {
                ParagraphLayoutBox box = radRichTextBox.Document.CaretPosition.GetCurrentParagraphBox();
                // With an empty selection, a paragraph that has any actual tab stop returns false,
                // even when the caret is at its start.
                if (box != null && box.AssociatedParagraph != null && box.AssociatedParagraph.GetActualTabStops().Count > 0)
                {
                    return false;
                }

                isSelectionStartAtTheBeginningOfParagraph = DocumentPosition.IsAtParagraphStart(radRichTextBox.Document.CaretPosition);
            }
            else
            {
                // For a selection, only the start of the first range is tested, so a selection
                // that ends mid-paragraph still qualifies.
                isSelectionStartAtTheBeginningOfParagraph = DocumentPosition.IsAtParagraphStart(radRichTextBox.Document.Selection.Ranges.First.StartPosition);
            }

            return isSelectionStartAtTheBeginningOfParagraph;
        }
    }
}
