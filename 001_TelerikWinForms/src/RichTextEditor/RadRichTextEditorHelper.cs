using System.Linq;
using System.Text.RegularExpressions;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.TextSearch;

namespace Telerik.WinForms.RichTextEditor
{
    /// <summary>What the editor's dialogs do in the document: go to a bookmark, find the next occurrence of a text.</summary>
    internal static class RadRichTextEditorHelper
    {
        /// <summary>Selects the bookmark's range with the caret at its start (the view follows the caret).</summary>
        public static void ScrollToBookmark(RadRichTextBox editor, BookmarkRangeStart bookmark)
        {
            if (editor == null || bookmark == null)
            {
                return;
            }

            RadDocument document = editor.Document;
            document.CaretPosition.MoveToStartOfDocumentElement(bookmark);
            document.Selection.Clear();
            if (bookmark.End != null)
            {
                document.Selection.SelectAnnotationRange(bookmark);
            }
        }

        /// <summary>
        /// Selects the next occurrence of the text after the caret (from the start again when there
        /// is none after it); false when the document does not hold the text.
        /// </summary>
        public static bool NavigateDocumentToString(RadRichTextBox editor, string text)
        {
            if (editor == null || string.IsNullOrEmpty(text))
            {
                return false;
            }

            RadDocument document = editor.Document;
            TextRange[] ranges = new DocumentTextSearch(document).FindAll(Regex.Escape(text)).ToArray();
            if (ranges.Length == 0)
            {
                return false;
            }

            DocumentPosition caret = document.CaretPosition;
            TextRange next = ranges.FirstOrDefault(r => r.StartPosition >= caret && r.StartPosition != caret) ?? ranges[0];
            document.Selection.SetSelection(next.StartPosition, next.EndPosition);
            document.CaretPosition.MoveToPosition(next.EndPosition);
            return true;
        }

        /// <summary>Whether the position is the other one or the position right after it.</summary>
        public static bool IsSameOrNextPosition(DocumentPosition position, DocumentPosition other)
        {
            if (position == other)
            {
                return true;
            }

            DocumentPosition next = new DocumentPosition(other);
            return next.MoveToNext() && next == position;
        }
    }
}
