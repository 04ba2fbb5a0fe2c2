/*
 * Edits documents through a document editor and checks the result as plain text and after export
 * and re-import through the HTML, RTF and DOCX providers. Every test builds its document with
 * CreateEditor, which imports plain text and lays it out before wrapping it in an editor, and
 * reads it back with Text. The field tests fill merge fields from Customer records through the
 * document's mail-merge data source. The tracked-change test shares EditWithTrackedChanges to
 * produce one insertion and one deletion. The table tests place the caret or a cell selection
 * before row, column and merge commands, which act there.
 */
using System.IO;
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders.Html;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx;
using Telerik.WinForms.Documents.FormatProviders.Rtf;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// Edits made through the document editor (undo, tables, links, bullets, bookmarks) and how
    /// they come back through the format providers.
    /// </summary>
    public class EditorRoundTripTests
    {
        /// <summary>
        /// The editor works on the same document that is handed back through the out parameter, so
        /// edits show in it directly; layout happens before the editor is made because the tests
        /// move the caret right away.
        /// </summary>
        private static RadDocumentEditor CreateEditor(string text, out RadDocument document)
        {
            document = new TxtFormatProvider().Import(text);
            document.MeasureAndArrangeInDefaultSize();
            return new RadDocumentEditor(document);
        }

        /// <summary>
        /// Plain-text export; paragraphs and mail-merge records come out separated by CRLF, which
        /// the table test splits on.
        /// </summary>
        private static string Text(RadDocument document)
        {
            return new TxtFormatProvider().Export(document);
        }

        [Fact]
        public void InsertAndDeleteUndoAndRedo()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("abc", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
            editor.Insert("def");
            Assert.Equal("abcdef", Text(document));

            // Undo reverts the whole three-letter insert as one step, and Redo reapplies it.
            editor.Undo();
            Assert.Equal("abc", Text(document));
            editor.Redo();
            Assert.Equal("abcdef", Text(document));

            // The caret goes back to the end; Delete(true) removes the character before it, so
            // "abcdef" loses its final "f".
            document.CaretPosition.MoveToLastPositionInDocument();
            editor.Delete(true);
            Assert.Equal("abcde", Text(document));
        }

        [Fact]
        public void InsertedTableGoesThroughHtmlAndIsUndone()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("abc", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
            editor.InsertTable(2, 2);
            Assert.Single(document.EnumerateChildrenOfType<Table>());

            string html = new HtmlFormatProvider().Export(document);
            Assert.Contains("<table", html);
            Assert.Single(new HtmlFormatProvider().Import(html).EnumerateChildrenOfType<Table>());

            // Undo removes the whole table, so InsertTable is recorded as a single undoable step.
            editor.Undo();
            Assert.Empty(document.EnumerateChildrenOfType<Table>());
        }

        [Fact]
        public void HyperlinkKeepsTextAndAddressInRtfAndDocx()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("abc", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
            // The display text "link" is inserted at the caret, while the address lives in the
            // HyperlinkInfo and shows up in the HTML export.
            editor.InsertHyperlink(new HyperlinkInfo { NavigateUri = "http://example.com" }, "link");
            Assert.Contains("http://example.com", new HtmlFormatProvider().Export(document));

            // RTF holds the link as a HYPERLINK field; after import only the display text remains
            // in plain text, joined to "abc" with no space.
            string rtf = new RtfFormatProvider().Export(document);
            Assert.Contains("HYPERLINK", rtf);
            Assert.Equal("abclink", Text(new RtfFormatProvider().Import(rtf)));

            using (MemoryStream output = new MemoryStream())
            {
                // The DOCX bytes are re-imported, and the address is checked through an HTML
                // export of the imported document.
                new DocxFormatProvider().Export(document, output);
                RadDocument imported = new DocxFormatProvider().Import(output.ToArray());
                Assert.Equal("abclink", Text(imported));
                Assert.Contains("http://example.com", new HtmlFormatProvider().Export(imported));
            }
        }

        [Fact]
        public void BulletedParagraphsStayListsInHtmlRtfAndDocx()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("one\r\ntwo", out document);
            document.Selection.SelectAll();
            // With everything selected, both paragraphs join the bulleted list.
            editor.ChangeParagraphListStyle(DefaultListStyles.Bulleted);
            Assert.All(document.EnumerateChildrenOfType<Paragraph>(), p => Assert.True(p.IsInList));

            string html = new HtmlFormatProvider().Export(document);
            Assert.Contains("<li", html);
            // Each provider is checked by counting list paragraphs after re-import: a count of 2
            // shows neither paragraph lost its list membership.
            Assert.Equal(2, new HtmlFormatProvider().Import(html).EnumerateChildrenOfType<Paragraph>().Count(p => p.IsInList));

            string rtf = new RtfFormatProvider().Export(document);
            Assert.Equal(2, new RtfFormatProvider().Import(rtf).EnumerateChildrenOfType<Paragraph>().Count(p => p.IsInList));

            using (MemoryStream output = new MemoryStream())
            {
                new DocxFormatProvider().Export(document, output);
                Assert.Equal(2, new DocxFormatProvider().Import(output.ToArray()).EnumerateChildrenOfType<Paragraph>().Count(p => p.IsInList));
            }
        }

        [Fact]
        public void BookmarkIsAddedAroundTheSelection()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("abc def", out document);
            document.Selection.SelectAll();
            // The bookmark wraps the whole selection, so GetAllBookmarks must hold exactly one,
            // named as given.
            editor.InsertBookmark("bm1");

            Assert.Equal("bm1", document.GetAllBookmarks().Single().Name);
        }

        /// <summary>
        /// Mail-merge record: the fields' PropertyPath values Name, City and Id resolve against
        /// these property names, and Id supplies a value that is neither text nor number.
        /// </summary>
        public class Customer
        {
            public string Name { get; set; }

            public string City { get; set; }

            public System.Guid Id { get; set; }
        }

        /// <summary>The document's own field calls (insert, switch display mode, update) put the field's content between its markers.</summary>
        [Fact]
        public void DocumentFieldCallsShowTheFieldInEachDisplayMode()
        {
            RadDocument document;
            CreateEditor("Dear ", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
#pragma warning disable 618
            // The obsolete RadDocument field methods are called directly, hence warning 618 is
            // disabled; Code mode shows the field code in braces, as in "Dear {MERGEFIELD Name}".
            Assert.True(document.InsertField(new MergeField { PropertyPath = "Name" }, FieldDisplayMode.Code));
            FieldRangeStart start = document.EnumerateChildrenOfType<FieldRangeStart>().Single();
            Assert.Equal("Dear {MERGEFIELD Name}", Text(document).Trim());

            // DisplayName mode shows the property name between guillemets instead of the code.
            document.ChangeFieldDisplayMode(start, FieldDisplayMode.DisplayName);
            Assert.Equal("Dear \u00abName\u00bb", Text(document).Trim());

            // With no data source set, updating keeps the DisplayName text; UpdateAllFields with a
            // mode sets each field to that mode as it updates.
            document.UpdateField(start);
            Assert.Equal("Dear \u00abName\u00bb", Text(document).Trim());
            document.ChangeAllFieldsDisplayMode(FieldDisplayMode.Code);
            Assert.Equal("Dear {MERGEFIELD Name}", Text(document).Trim());
            document.UpdateAllFields(FieldDisplayMode.DisplayName);
            Assert.Equal("Dear \u00abName\u00bb", Text(document).Trim());
            // The field start is still the second inline, right after "Dear ", so the mode changes
            // and updates replaced only the content between the markers, not the field itself.
            Assert.Same(start, document.EnumerateChildrenOfType<Inline>().ElementAt(1));
            // A null field start is rejected with ArgumentNullException rather than ignored.
            Assert.Throws<System.ArgumentNullException>(() => document.UpdateField(null));
#pragma warning restore 618
        }

        [Fact]
        public void MergeFieldsAreFilledPerRecordAndKeptInRtfAndDocx()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("Dear ", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
            // Text is typed after each field, so the template reads "Dear ", Name field, " from ",
            // City field, "!".
            editor.InsertField(new MergeField { PropertyPath = "Name" }, FieldDisplayMode.Code);
            editor.Insert(" from ");
            editor.InsertField(new MergeField { PropertyPath = "City" }, FieldDisplayMode.Code);
            editor.Insert("!");
            Assert.Equal(2, document.EnumerateChildrenOfType<FieldRangeStart>().Count());

            // Each item of ItemsSource becomes one record of the merge.
            document.MailMergeDataSource.ItemsSource = new[] { new Customer { Name = "Ann", City = "Oslo" }, new Customer { Name = "Bo", City = "Rome" } };
            // MailMerge returns a new document, checked instead of the template: Ann and Oslo give
            // "Dear Ann from Oslo!", and the two records' texts are separated by CRLF.
            Assert.Equal("Dear Ann from Oslo!\r\nDear Bo from Rome!", Text(editor.MailMerge(false)).Trim());

            // RTF keeps the fields as MERGEFIELD codes.
            Assert.Contains("MERGEFIELD", new RtfFormatProvider().Export(document));
            using (MemoryStream output = new MemoryStream())
            {
                new DocxFormatProvider().Export(document, output);
                RadDocument imported = new DocxFormatProvider().Import(output.ToArray());
                Assert.Equal(2, imported.EnumerateChildrenOfType<FieldRangeStart>().Count());

                // The fields come back with empty results; each record's values still go where the fields stand.
                imported.MeasureAndArrangeInDefaultSize();
                // One record is enough here: the result shows both fields resolved by their paths
                // after the DOCX round trip.
                imported.MailMergeDataSource.ItemsSource = new[] { new Customer { Name = "Ann", City = "Oslo" } };
                Assert.Equal("Dear Ann from Oslo!", Text(imported.MailMerge(false)).Trim());
            }
        }

        [Fact]
        public void MergeFieldShowsAValueThatIsNeitherTextNorNumber()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("Ref ", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
            editor.InsertField(new MergeField { PropertyPath = "Id" }, FieldDisplayMode.Code);
            editor.Insert(".");
            // A fixed Guid keeps the expected text stable; the merged value is compared with the
            // Guid's default string form, built by the same string concatenation.
            System.Guid id = new System.Guid("0f8fad5b-d9cb-469f-a165-70867728950e");
            document.MailMergeDataSource.ItemsSource = new[] { new Customer { Name = "Ann", Id = id } };
            Assert.Equal("Ref " + id + ".", Text(editor.MailMerge(false)).Trim());
        }

        [Fact]
        public void PageCountFieldFollowsAddedPages()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("Pages ", out document);
            // Paged layout is switched on and the document laid out again, so there are pages for
            // the field to count.
            document.LayoutMode = DocumentLayoutMode.Paged;
            document.MeasureAndArrangeInDefaultSize();
            document.CaretPosition.MoveToLastPositionInDocument();
            editor.InsertField(new NumPagesField(), FieldDisplayMode.Result);
            // UpdateAllFields fills in the count: a single page gives "Pages 1".
            editor.UpdateAllFields();
            Assert.StartsWith("Pages 1", Text(document));

            document.CaretPosition.MoveToLastPositionInDocument();
            // A page break plus text makes a second page, and the document is laid out again so
            // that the field update sees it and gives "Pages 2".
            editor.InsertPageBreak();
            editor.Insert("more");
            document.MeasureAndArrangeInDefaultSize();
            editor.UpdateField(document.EnumerateChildrenOfType<FieldRangeStart>().Single());
            Assert.StartsWith("Pages 2", Text(document));
        }

        [Fact]
        public void SelectionWithAHyperlinkCanBeDeleted()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("abc ", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
            editor.InsertHyperlink(new HyperlinkInfo { NavigateUri = "http://example.com" }, "link");
            editor.Insert(" end");

            // The selection spans text before, inside and after the link; Delete must report
            // success and leave no HyperlinkRangeStart behind.
            document.Selection.SelectAll();
            Assert.True(editor.Delete(false));
            Assert.Equal(string.Empty, Text(document));
            Assert.Empty(document.EnumerateChildrenOfType<HyperlinkRangeStart>());
        }

        [Fact]
        public void RemovingAHyperlinkKeepsItsTextWhileOtherTextIsSelected()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("abc ", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
            editor.InsertHyperlink(new HyperlinkInfo { NavigateUri = "http://example.com" }, "link");
            editor.Insert(" end");
            // A new DocumentPosition starts at the document's beginning; three MoveToNext steps
            // make the selection "abc", text outside the link.
            DocumentPosition start = new DocumentPosition(document);
            DocumentPosition end = new DocumentPosition(document);
            for (int i = 0; i < 3; i++)
            {
                end.MoveToNext();
            }

            document.Selection.SetSelectionStart(start);
            document.Selection.AddSelectionEnd(end);
            HyperlinkRangeStart link = document.EnumerateChildrenOfType<HyperlinkRangeStart>().Single();
            // The caret sits at the link's end marker while the selection covers other text;
            // DeleteHyperlink must still act on the link it is given.
            document.CaretPosition.MoveToStartOfDocumentElement(link.End);

            editor.DeleteHyperlink(link);
            // Only the link's markers go: the text "link" stays and the plain text is unchanged.
            Assert.Equal("abc link end", Text(document));
            Assert.Empty(document.EnumerateChildrenOfType<HyperlinkRangeStart>());
        }

        /// <summary>
        /// Builds "The cat sat" with change tracking on, appends " down" as a tracked insertion,
        /// then selects positions 4 to 8, which is "cat ", and deletes it as a tracked deletion;
        /// the text still reads "The cat sat down" until the revisions are resolved.
        /// </summary>
        private static RadDocumentEditor EditWithTrackedChanges(out RadDocument document)
        {
            RadDocumentEditor editor = CreateEditor("The cat sat", out document);
            // Tracking is switched on before either edit so that both become revisions.
            document.IsTrackChangesEnabled = true;
            document.CaretPosition.MoveToLastPositionInDocument();
            editor.Insert(" down");
            DocumentPosition start = new DocumentPosition(document);
            for (int i = 0; i < 4; i++)
            {
                start.MoveToNext();
            }

            DocumentPosition end = new DocumentPosition(start);
            for (int i = 0; i < 4; i++)
            {
                end.MoveToNext();
            }

            document.Selection.SetSelectionStart(start);
            document.Selection.AddSelectionEnd(end);
            editor.Delete(false);
            return editor;
        }

        [Fact]
        public void TrackedChangesAreKeptUntilAcceptedOrRejected()
        {
            RadDocument document;
            RadDocumentEditor editor = EditWithTrackedChanges(out document);
            Assert.Equal("The cat sat down", Text(document));
            // Two revisions are expected, the insertion and the deletion.
            Assert.Equal(2, document.GetAllRevisions().Count());
            editor.AcceptAllRevisions();
            // Accepting keeps " down" and really removes "cat ", leaving no revisions.
            Assert.Equal("The sat down", Text(document));
            Assert.Empty(document.GetAllRevisions());

            // A fresh document is built so that rejection starts from the same two revisions;
            // rejecting drops " down" and restores "cat ".
            editor = EditWithTrackedChanges(out document);
            editor.RejectAllRevisions();
            Assert.Equal("The cat sat", Text(document));
        }

        [Fact]
        public void FootnoteIsNumberedAndKeptInDocx()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("Body text", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
            // The footnote reference goes in at the caret; its note body is a separate document
            // with its own layout and caret, edited through its own editor.
            editor.InsertFootnote();
            Note note = document.EnumerateChildrenOfType<FootnoteRangeStart>().Single().Note;
            note.Body.MeasureAndArrangeInDefaultSize();
            note.Body.CaretPosition.MoveToLastPositionInDocument();
            new RadDocumentEditor(note.Body).Insert("A note");
            // The main text shows the reference number 1 right after "Body text", and the note
            // body starts with the same number and a space before the typed text.
            Assert.Equal("Body text1", Text(document));
            Assert.Equal("1 A note", Text(note.Body));

            using (MemoryStream output = new MemoryStream())
            {
                new DocxFormatProvider().Export(document, output);
                RadDocument imported = new DocxFormatProvider().Import(output.ToArray());
                // The imported document is laid out before its note text is read back.
                imported.MeasureAndArrangeInDefaultSize();
                Assert.Equal("1 A note", Text(imported.EnumerateChildrenOfType<FootnoteRangeStart>().Single().Note.Body));
            }
        }

        [Fact]
        public void TableRowsAndColumnsAreInsertedDeletedAndCellsMerged()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("abc", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
            editor.InsertTable(2, 2);
            Table table = document.EnumerateChildrenOfType<Table>().Single();
            document.CaretPosition.MoveToStartOfDocumentElement(table.Rows.First.Cells.First);
            editor.Insert("A1");
            // Row and column inserts act at the caret's cell: one row below and one column to the
            // right turn the 2x2 table into 3x3.
            editor.InsertTableRowBelow();
            editor.InsertTableColumnToTheRight();
            Assert.Equal(3, table.Rows.Count);
            Assert.All(table.Rows, row => Assert.Equal(3, row.Cells.Count));

            // Deleting at the last cell removes the last row and the last column, bringing the
            // table back to 2x2.
            document.CaretPosition.MoveToStartOfDocumentElement(table.Rows.Last.Cells.Last);
            editor.DeleteTableRow();
            editor.DeleteTableColumn();
            Assert.Equal(2, table.Rows.Count);
            Assert.All(table.Rows, row => Assert.Equal(2, row.Cells.Count));

            // The selection is cleared first so that it holds only the two first-row cells;
            // merging them leaves one cell spanning two columns.
            document.Selection.Clear();
            document.Selection.AddTableCellToSelection(table.Rows.First.Cells.First);
            document.Selection.AddTableCellToSelection(table.Rows.First.Cells.Last);
            editor.MergeTableCells();
            TableCell merged = table.Rows.First.Cells.Single();
            Assert.Equal(2, merged.ColumnSpan);
            // Element 0 of the split text is "abc" and element 1 is the first table row, where the
            // merged cell keeps "A1".
            Assert.Equal("A1", Text(document).Split(new[] { "\r\n" }, System.StringSplitOptions.None)[1].Trim());
        }

        [Fact]
        public void DeletingTheFirstTableColumnKeepsTheRows()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("abc", out document);
            document.CaretPosition.MoveToLastPositionInDocument();
            editor.InsertTable(2, 2);
            Table table = document.EnumerateChildrenOfType<Table>().Single();
            document.CaretPosition.MoveToStartOfDocumentElement(table.Rows.First.Cells.First);
            // Deleting the column at the first cell must leave both rows, each with a single cell.
            editor.DeleteTableColumn();

            Assert.Equal(2, table.Rows.Count);
            Assert.All(table.Rows, row => Assert.Single(row.Cells));
        }

        [Fact]
        public void IndentingParagraphsShiftsEachFromItsOwnIndent()
        {
            RadDocument document;
            RadDocumentEditor editor = CreateEditor("one\r\ntwo", out document);
            // The first paragraph starts at 48 and the second at 0; one increment adds 24 to each,
            // giving 72 and 24, rather than setting both to one value.
            document.EnumerateChildrenOfType<Paragraph>().First().LeftIndent = 48;
            document.Selection.SelectAll();
            editor.IncrementParagraphLeftIndent();
            Assert.Equal(new double[] { 72, 24 }, document.EnumerateChildrenOfType<Paragraph>().Select(p => p.LeftIndent).ToArray());
        }
    }
}
