/*
 * Builds small documents in memory, edits them through a document editor or the caret, and checks
 * the resulting text, run formatting, code highlighting styles and caret movement. Each test makes
 * its own document, and every test that moves the caret lays the document out first.
 */
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Code;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// Editing a document in code (as the CRM's templates do) and formatting code snippets.
    /// </summary>
    public class EditingTests
    {
        [Fact]
        public void EditorInsertsTextAtTheCaretAndBoldsTheSelection()
        {
            RadDocument document = new TxtFormatProvider().Import("world");
            document.MeasureAndArrangeInDefaultSize();
            RadDocumentEditor editor = new RadDocumentEditor(document);

            // The caret goes to the very start, so the inserted text must come before the imported
            // word, giving "Hello world".
            document.CaretPosition.MoveToFirstPositionInDocument();
            editor.Insert("Hello ");
            // SelectAll covers both the inserted and the imported runs, so every span with text
            // must come out bold; spans with no text are left out of the check below.
            document.Selection.SelectAll();
            editor.ChangeFontWeight(Telerik.WinControls.RichTextEditor.UI.FontWeights.Bold);

            Assert.Equal("Hello world", new TxtFormatProvider().Export(document));
            Assert.All(document.EnumerateChildrenOfType<Span>().Where(s => s.Text.Length > 0), s => Assert.Equal(Telerik.WinControls.RichTextEditor.UI.FontWeights.Bold, s.FontWeight));
        }

        [Fact]
        public void TextTypedAfterARunJoinsItWithTheEqualRunBeforeIt()
        {
            RadDocument document = new TxtFormatProvider().Import("ab");
            document.MeasureAndArrangeInDefaultSize();
            // Importing "ab" gives a single paragraph, so Single cannot throw; "cd" is added with
            // default formatting and "EF" in bold.
            Paragraph paragraph = document.EnumerateChildrenOfType<Paragraph>().Single();
            paragraph.Inlines.Add(new Span("cd"));
            Span bold = new Span("EF") { FontWeight = Telerik.WinControls.RichTextEditor.UI.FontWeights.Bold };
            paragraph.Inlines.Add(bold);
            // Layout runs again so the added inlines are measured before the caret is placed on
            // one of them.
            document.MeasureAndArrangeInDefaultSize();

            // The caret starts the bold run, right after "cd": the typed "x" must join the
            // default-formatted text before it, and the equal runs "ab" and "cd" are expected
            // merged with it into "abcdx", while "EF" stays separate.
            document.CaretPosition.MoveToStartOfDocumentElement(bold);
            new RadDocumentEditor(document).Insert("x");

            Assert.Equal(new[] { "abcdx", "EF" }, paragraph.EnumerateChildrenOfType<Span>().Select(s => s.Text));
        }

        [Fact]
        public void CodeFormatterStylesCSharpKeywordsAndComments()
        {
            CodeFormatter formatter = new CodeFormatter();
            // The settings choose the C# classifier; the fragment becomes a document only so its
            // spans can be enumerated.
            DocumentFragment fragment = formatter.GetFormattedFragment("int count = 1; // one", new CodeFormattingSettings(CodeLanguages.CSharp));
            Span[] spans = fragment.ToDocument().EnumerateChildrenOfType<Span>().ToArray();

            // A classified token's span carries the classification's name as StyleName; other
            // spans may exist too, so only membership is checked.
            Assert.Contains(spans, s => s.Text == "int" && s.StyleName == ClassificationTypes.Keyword.Name);
            Assert.Contains(spans, s => s.Text == "// one" && s.StyleName == ClassificationTypes.Comment.Name);
        }

        [Fact]
        public void CaretStaysInATableThatStartsTheDocumentWhenMovedUp()
        {
            // Built by hand so a 2x2 table is the first block and nothing lies above its first
            // cell; the paragraph after it gives the document a block past the table.
            RadDocument document = new RadDocument();
            document.Sections.Add(new Section());
            Table table = new Table(2, 2);
            document.Sections.First.Blocks.Add(table);
            document.Sections.First.Blocks.Add(new Paragraph());
            document.MeasureAndArrangeInDefaultSize();
            TableCell firstCell = table.Rows.First.Cells.First;
            document.CaretPosition.MoveToStartOfDocumentElement(firstCell);

            // MoveUp reports false when there is nowhere to go, and the caret must still be in the
            // same cell rather than leaving the table.
            Assert.False(document.CaretPosition.MoveUp());
            Assert.Same(firstCell, document.CaretPosition.GetCurrentTableCellBox().AssociatedTableCell);
        }
    }
}
