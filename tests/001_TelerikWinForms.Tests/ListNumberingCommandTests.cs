/*
 * Each test imports an HTML fragment and lays it out. It then moves the caret or passes paragraphs
 * to an editor command, and reads back the list numbers or levels. CreateEditor is the shared
 * setup: it returns the editor together with the list paragraphs in document order. Numbers joins
 * those paragraphs' item strings with commas, so one assertion covers a whole list. Continue,
 * restart and indent act where the caret is, so those tests place the caret on the target
 * paragraph before calling them.
 */
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders.Html;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// Numbering paragraphs, and continuing and restarting a list's numbering, through the document editor, and undoing it.
    /// </summary>
    public class ListNumberingCommandTests
    {
        private static RadDocumentEditor CreateEditor(string html, out Paragraph[] items)
        {
            RadDocument document = new HtmlFormatProvider().Import("<html><body>" + html + "</body></html>");
            // The document is measured and arranged before the editor is built, because the tests
            // move the caret through it and read rendered item strings from it.
            document.MeasureAndArrangeInDefaultSize();
            // Only paragraphs in a list are kept, so the "x" paragraph between two lists is
            // skipped and items[2] is the second list's first item. A fragment with no lists gives
            // an empty array.
            items = document.EnumerateChildrenOfType<Paragraph>().Where(p => p.IsInList).ToArray();
            return new RadDocumentEditor(document);
        }

        private static string Numbers(Paragraph[] items)
        {
            // The test expectations show each item string is a bare number, so two continued lists
            // read "1,2,3,4".
            return string.Join(",", items.Select(p => ListItemStringFormatter.GetListItemString(p, true)));
        }

        [Fact]
        public void ContinuedNumberingCountsOnAndRestartedNumberingStartsAgain()
        {
            Paragraph[] items;
            RadDocumentEditor editor = CreateEditor("<ol><li>a</li><li>b</li></ol><p>x</p><ol><li>c</li><li>d</li></ol>", out items);
            // With the caret on "c", the second list continues the first, so c and d count on as 3
            // and 4 across the "x" paragraph.
            editor.Document.CaretPosition.MoveToStartOfDocumentElement(items[2]);
            Assert.True(editor.ContinueListNumbering());
            Assert.Equal("1,2,3,4", Numbers(items));

            // Restarting at "d" starts a new count there: d shows 1, while a, b and c keep 1, 2
            // and 3.
            editor.Document.CaretPosition.MoveToStartOfDocumentElement(items[3]);
            Assert.True(editor.RestartListNumbering());
            Assert.Equal("1,2,3,1", Numbers(items));
        }

        [Fact]
        public void UndoingContinuedNumberingGivesTheListItsOwnStyleBack()
        {
            Paragraph[] items;
            // A bulleted list is followed by a numbered one. Continuing the numbered list puts its
            // items under the bulleted list's style, and undo has to reverse that.
            RadDocumentEditor editor = CreateEditor("<ul><li>a</li><li>b</li></ul><ol><li>c</li><li>d</li></ol>", out items);
            editor.Document.CaretPosition.MoveToStartOfDocumentElement(items[2]);
            Assert.True(editor.ContinueListNumbering());
            Assert.True(items[3].IsInBulletedList(editor.Document));

            editor.Undo();
            // After undo, c and d count 1 and 2 again as their own numbered list.
            Assert.Equal("1,2", Numbers(items.Skip(2).ToArray()));
        }

        [Fact]
        public void NumberingParagraphsCountsThemAndUndoTakesItOff()
        {
            Paragraph[] items;
            RadDocumentEditor editor = CreateEditor("<p>a</p><p>b</p><p>c</p>", out items);
            // CreateEditor found no list paragraphs in plain paragraphs, so all three paragraphs
            // are fetched here instead.
            items = editor.Document.EnumerateChildrenOfType<Paragraph>().ToArray();
            editor.ChangeParagraphListStyle(DefaultListStyles.Numbered, items);
            Assert.Equal("1,2,3", Numbers(items));

            editor.Undo();
            // Undo takes the list off every paragraph, not only the numbers.
            Assert.DoesNotContain(editor.Document.EnumerateChildrenOfType<Paragraph>(), p => p.IsInList);
        }

        [Fact]
        public void IndentingASecondListItemLowersItOneLevelAndLeavesTheList()
        {
            Paragraph[] items;
            RadDocumentEditor editor = CreateEditor("<ol><li>a</li><li>b</li></ol>", out items);
            // Level 0's indent is read before indenting, so the test can check that the command
            // changes the item's level and leaves the list style's level indent alone.
            double indent = editor.Document.ListManager.GetDocumentListById(items[0].ListId).ActualStyle.Levels[0].Indent;
            editor.Document.CaretPosition.MoveToStartOfDocumentElement(items[1]);
            editor.IncreaseLeftIndent();
            // "a" stays at level 0 and "b" moves down to level 1.
            Assert.Equal(new[] { 0, 1 }, items.Select(p => p.ListLevel).ToArray());
            Assert.Equal(indent, editor.Document.ListManager.GetDocumentListById(items[0].ListId).ActualStyle.Levels[0].Indent);
        }
    }
}
