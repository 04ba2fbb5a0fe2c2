/*
 * Each test loads plain text into an editor hosted on a shown form, calls one of the editor's
 * Show...Dialog methods and then checks the document model or its plain-text export. A modal
 * dialog's Show call returns only once the dialog closes, so the test first hands WhenShown an
 * answer, which a timer runs inside the dialog's own message loop. A window that the Show call
 * leaves open is taken straight from Application.OpenForms and driven in place. Controls are found
 * either by their position in a depth-first walk of the dialog (Find) or by Name (Named). If a
 * dialog's layout changes, the index-based lookups can pick the wrong control.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Proofing;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// The editor's dialogs (run under xvfb-run), each opened from the editor as its ribbon or menu opens it, filled in
    /// as a user would and confirmed; the document shows the result.
    /// </summary>
    public sealed class DialogTests : IDisposable
    {
        /// <summary>
        /// The form is shown in the constructor, so the editor has a window and can lay itself out
        /// before any dialog opens.
        /// </summary>
        private readonly Form form = new Form { Size = new Size(900, 600) };
        private readonly RadRichTextEditor editor = new RadRichTextEditor { Dock = DockStyle.Fill };

        /// <summary>
        /// xunit builds a new instance for each test, so every test gets its own form, editor and
        /// message-box timer, and Dispose tears them down.
        /// </summary>
        public DialogTests()
        {
            this.form.Controls.Add(this.editor);
            this.form.Show();
            this.boxCloser.Tick += CloseMessageBoxes;
            this.boxCloser.Start();
        }

        /// <summary>
        /// This field is declared below the constructor, but field initializers run before any
        /// constructor body, so the timer already exists when the constructor subscribes to it. It
        /// ticks only while some message loop runs, such as a modal dialog's loop or DoEvents.
        /// </summary>
        private readonly Timer boxCloser = new Timer { Interval = 100 };

        /// <summary>Message boxes a dialog raises on the way (such as "done") are closed as a user would.</summary>
        private static void CloseMessageBoxes(object sender, EventArgs e)
        {
            // The match is on the type name alone. ToList takes a snapshot first, because closing
            // a form removes it from OpenForms while the loop is still going.
            foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
            {
                box.Close();
            }
        }

        /// <summary>
        /// The timer is disposed first so it stops ticking. Then any form other than the host is
        /// closed, such as a dialog a failed test left open, before the host itself is disposed.
        /// ToList snapshots OpenForms for the same reason as in CloseMessageBoxes.
        /// </summary>
        public void Dispose()
        {
            this.boxCloser.Dispose();
            foreach (Form open in Application.OpenForms.Cast<Form>().Where(f => f != this.form).ToList())
            {
                open.Close();
            }

            this.form.Dispose();
        }

        private void Load(string text)
        {
            // The test thread is a UI thread: delayed layout work goes to its message loop, as in the program, not to
            // xunit's context, which waits for such work before it ends a test while nothing runs that loop.
            System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            // The import replaces the whole document. DoEvents then runs the layout work queued on
            // the loop before the selection is made.
            this.editor.Document = new TxtFormatProvider().Import(text);
            Application.DoEvents();
            // With everything selected, dialogs that act on the selection (font, paragraph,
            // bookmark) apply to all the text. Tests that need a bare caret clear the selection
            // afterwards.
            this.editor.Document.Selection.SelectAll();
        }

        private string Text()
        {
            return new TxtFormatProvider().Export(this.editor.Document);
        }

        /// <summary>Answers the dialog of type T once it shows (a modal dialog runs its own message loop, where timers still tick).</summary>
        private static void WhenShown<T>(Action<T> answer) where T : Form
        {
            // Call this before the blocking Show call, or the answer never gets a chance to run.
            // The timer disposes itself before calling the answer, so the answer runs at most
            // once, even when the answer opens a nested modal dialog whose loop keeps ticking.
            Timer timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                // Only a visible form of type T counts, and the first one found is used.
                T dialog = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
                if (dialog != null)
                {
                    timer.Dispose();
                    answer(dialog);
                }
            };
            timer.Start();
        }

        /// <summary>The index-th control of type T in the dialog, in the order the dialog lays them out.</summary>
        private static T Find<T>(Control parent, int index = 0) where T : Control
        {
            // The index counts controls of type T in the order All yields them. ElementAt throws
            // when there are fewer than index + 1 such controls.
            return All(parent).OfType<T>().ElementAt(index);
        }

        private static System.Collections.Generic.IEnumerable<Control> All(Control parent)
        {
            // The walk is depth-first and pre-order: each child comes before its own descendants,
            // which come before its next sibling.
            foreach (Control child in parent.Controls)
            {
                yield return child;
                foreach (Control inner in All(child))
                {
                    yield return inner;
                }
            }
        }

        private static void Click(Control dialog, string text)
        {
            // Single throws if no button, or more than one, carries that text, so an ambiguous or
            // renamed caption fails the test instead of clicking the wrong button. PerformClick
            // raises the button's click as a user's click does.
            All(dialog).OfType<Button>().Single(b => b.Text == text).PerformClick();
        }

        private static T Named<T>(Control dialog, string name) where T : Control
        {
            // This matches on the control's Name, with the same one-and-only-one rule as Click.
            return All(dialog).OfType<T>().Single(c => c.Name == name);
        }

        [Fact]
        public void FontDialogMakesTheSelectionBoldAndLarger()
        {
            this.Load("Some words");
            WhenShown<FontPropertiesDialog>(dialog =>
            {
                // Per the assertions, the first spin box is the font size and the first check box
                // is bold.
                Find<NumericUpDown>(dialog).Value = 20;
                Find<CheckBox>(dialog).CheckState = CheckState.Checked;
                Click(dialog, "Ok");
            });
            // This blocks until the answer's Ok closes the dialog, so the assertions below see the
            // applied result.
            this.editor.ShowFontPropertiesDialog();

            Span span = this.editor.Document.EnumerateChildrenOfType<Span>().First();
            Assert.Equal(Telerik.WinControls.RichTextEditor.UI.FontWeights.Bold, span.FontWeight);
            // Sizes in the model are in DIPs, so the 20 points typed in are converted with
            // Unit.PointToDip and compared to 3 decimal places.
            Assert.Equal(Unit.PointToDip(20), span.FontSize, 3);
        }

        [Fact]
        public void ParagraphDialogCentresAndSpacesTheParagraph()
        {
            this.Load("A paragraph");
            WhenShown<ParagraphPropertiesDialog>(dialog =>
            {
                ComboBox alignment = Find<ComboBox>(dialog);
                // The item is matched by Equals against the enum value. Single fails if the list
                // does not hold exactly one Center entry.
                alignment.SelectedItem = alignment.Items.Cast<object>().Single(i => i.Equals(RadTextAlignment.Center));
                // Per the assertion below, the fifth spin box in layout order (index 4) is the
                // spacing after the paragraph, in points.
                Find<NumericUpDown>(dialog, 4).Value = 24;
                Click(dialog, "Ok");
            });
            this.editor.ShowParagraphPropertiesDialog();

            Paragraph paragraph = this.editor.Document.EnumerateChildrenOfType<Paragraph>().Single();
            Assert.Equal(RadTextAlignment.Center, paragraph.TextAlignment);
            Assert.Equal(Unit.PointToDip(24), paragraph.SpacingAfter, 3);
        }

        [Fact]
        public void FindReplaceDialogReplacesEveryMatch()
        {
            this.Load("cat and cat");
            this.editor.Document.Selection.Clear();
            // This dialog is not waited on: the Show call returns with it open, so it is taken
            // from OpenForms and driven directly. The first text box is the search text and the
            // second is the replacement.
            this.editor.ShowFindReplaceDialog();
            FindReplaceDialog dialog = Application.OpenForms.OfType<FindReplaceDialog>().Single();
            Find<TextBox>(dialog, 0).Text = "cat";
            Find<TextBox>(dialog, 1).Text = "dog";
            Click(dialog, "Replace all");

            Assert.Equal("dog and dog", this.Text());
        }

        [Fact]
        public void InsertCaptionDialogNamesWhatEachCheckBoxDoes()
        {
            this.Load("A chart");
            // No caption is inserted here. The test only checks the captions of two check boxes
            // found by Name.
            this.editor.ShowInsertCaptionDialog();
            InsertCaptionDialog dialog = Application.OpenForms.OfType<InsertCaptionDialog>().Single();

            Assert.Equal("Exclude label from caption", Named<RadCheckBox>(dialog, "radCheckBoxExcludeLabel").Text);
            Assert.Equal("Include chapter number", Named<RadCheckBox>(dialog, "radCheckBoxIncludeChapterNumber").Text);
        }

        [Fact]
        public void InsertTableDialogInsertsATableOfTheGivenSize()
        {
            this.Load("Before");
            // The caret goes to the end of the text so the table lands after "Before". Per the
            // assertions, the first spin box is the column count and the second the row count.
            this.editor.Document.CaretPosition.MoveToLastPositionInDocument();
            WhenShown<InsertTableDialog>(dialog =>
            {
                Find<NumericUpDown>(dialog, 0).Value = 3;
                Find<NumericUpDown>(dialog, 1).Value = 2;
                Click(dialog, "Ok");
            });
            this.editor.ShowInsertTableDialog();

            Table table = this.editor.Document.EnumerateChildrenOfType<Table>().Single();
            Assert.Equal(2, table.Rows.Count);
            Assert.Equal(3, table.Rows.First.Cells.Count);
        }

        [Fact]
        public void InsertHyperlinkDialogLinksTheText()
        {
            this.Load("See ");
            this.editor.Document.Selection.Clear();
            // With no selection and the caret after "See ", the link is inserted rather than
            // wrapped around existing text.
            this.editor.Document.CaretPosition.MoveToLastPositionInDocument();
            WhenShown<InsertHyperlinkDialog>(dialog =>
            {
                // Per the assertions, the first box is the text to display, which joins the
                // exported text, and the second is the address kept on the hyperlink range start.
                Find<TextBox>(dialog, 0).Text = "our site";
                Find<TextBox>(dialog, 1).Text = "http://example.com/";
                Click(dialog, "Ok");
            });
            this.editor.ShowInsertHyperlinkDialog();

            Assert.Equal("See our site", this.Text());
            HyperlinkRangeStart link = this.editor.Document.EnumerateChildrenOfType<HyperlinkRangeStart>().Single();
            Assert.Equal("http://example.com/", link.HyperlinkInfo.NavigateUri);
        }

        [Fact]
        public void SymbolWindowPutsTheSymbolInPlaceOfTheSelection()
        {
            this.Load("old");
            // The loaded text's font is recorded so a different font can be picked in the window.
            // That way the final assertion can tell the symbol's font from the font of the text it
            // replaced.
            string font = this.editor.Document.EnumerateChildrenOfType<Span>().First().FontFamily.Source;
            this.editor.ShowInsertSymbolWindow();
            InsertSymbolDialog dialog = Application.OpenForms.OfType<InsertSymbolDialog>().Single();
            ComboBox fonts = Find<ComboBox>(dialog);
            fonts.SelectedItem = fonts.Items.Cast<string>().First(f => f != font);
            ListView symbols = Find<ListView>(dialog);
            symbols.Items[0].Selected = true;
            // The button caption comes from the localization manager here, whereas
            // InsertSymbolWindowInsertsTheChosenCharacter uses the literal "Insert".
            Click(dialog, Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_InsertSymbolDialog_Insert"));

            // The symbol takes the font the window lists it in, not the font of the text it replaces.
            Assert.Equal(symbols.Items[0].Text, this.Text());
            // Exactly one non-empty span is left, which shows that "old" was replaced by the
            // symbol rather than kept beside it.
            Assert.Equal((string)fonts.SelectedItem, this.editor.Document.EnumerateChildrenOfType<Span>().Single(s => s.Text.Length > 0).FontFamily.Source);
        }

        [Fact]
        public void SpellingDialogChangesAMisspeltWordToASuggestion()
        {
            DoubleMetaphone metaphone = new DoubleMetaphone();
            // This builds a three-word dictionary in memory. Each line is the word, its primary
            // and alternate double-metaphone codes separated by colons, then CRLF, and a blank
            // line follows the last one.
            string lines = string.Concat(new[] { "a", "word", "here" }.Select(w => w + ":" + metaphone.Encode(w) + ":" + metaphone.Encode(w, true) + "\r\n"));
            RadDictionary dictionary = new RadDictionary();
            using (MemoryStream words = new MemoryStream(Encoding.UTF8.GetBytes(lines + "\r\n")))
            {
                dictionary.Load(words);
            }

            DocumentSpellChecker checker = (DocumentSpellChecker)this.editor.SpellChecker;
            // The current culture is used both as the checking culture and as the dictionary's
            // culture, so the checker consults this dictionary whatever the machine's locale.
            checker.SpellCheckingCulture = System.Globalization.CultureInfo.CurrentCulture;
            checker.AddDictionary(dictionary, checker.SpellCheckingCulture);
            this.Load("a wrod here");
            this.editor.Document.Selection.Clear();
            // The check starts at the document start, so the first word it stops at is the
            // misspelt "wrod".
            this.editor.Document.CaretPosition.MoveToFirstPositionInDocument();
            WhenShown<SpellCheckingDialog>(dialog =>
            {
                ListBox suggestions = Find<ListBox>(dialog);
                suggestions.SelectedItem = "word";
                Click(dialog, "Change");
            });
            this.editor.ShowSpellCheckingDialog();

            Assert.Equal("a word here", this.Text());
        }

        [Fact]
        public void BookmarksDialogAddsABookmarkAroundTheSelection()
        {
            // Load's select-all makes the bookmark span the whole text "Chapter one".
            this.Load("Chapter one");
            WhenShown<ManageBookmarksDialog>(dialog =>
            {
                Named<TextBox>(dialog, "radTextBoxBookmarkName").Text = "chapter";
                Named<Button>(dialog, "radButtonAdd").PerformClick();
            });
            this.editor.ShowManageBookmarksDialog();

            Assert.Equal("chapter", this.editor.Document.EnumerateChildrenOfType<BookmarkRangeStart>().Single().Name);
        }

        [Fact]
        public void NotesDialogInsertsAFootnoteAtTheCaret()
        {
            this.Load("Body text");
            this.editor.Document.Selection.Clear();
            // With the caret at the end and nothing selected, the footnote is inserted after "Body
            // text". Its reference mark, "1" for the first footnote, joins the exported text.
            this.editor.Document.CaretPosition.MoveToLastPositionInDocument();
            WhenShown<NotesDialog>(dialog =>
            {
                Named<RadioButton>(dialog, "radRadioButtonFootnotes").Checked = true;
                Named<Button>(dialog, "radButtonInsert").PerformClick();
            });
            this.editor.ShowNotesDialog();

            Assert.Single(this.editor.Document.EnumerateChildrenOfType<FootnoteRangeStart>());
            Assert.Equal("Body text1", this.Text());
        }

        [Fact]
        public void NotesDialogKeepsTheFootnoteStartAfterALookAtEndnotes()
        {
            this.Load("Body text");
            this.editor.Document.Selection.Clear();
            this.editor.Document.CaretPosition.MoveToLastPositionInDocument();
            WhenShown<NotesDialog>(dialog =>
            {
                // The start number is set to 5 and the note type is switched to endnotes and back
                // before inserting. The exported mark "5" shows the footnote start survived the
                // switch.
                Named<NumericUpDown>(dialog, "radSpinEditorStartAt").Value = 5;
                Named<RadioButton>(dialog, "radRadioButtonEndnotes").Checked = true;
                Named<RadioButton>(dialog, "radRadioButtonFootnotes").Checked = true;
                Named<Button>(dialog, "radButtonInsert").PerformClick();
            });
            this.editor.ShowNotesDialog();

            Assert.Equal("Body text5", this.Text());
        }

        [Fact]
        public void TableBordersDialogGivesEveryEdgeTheDefaultBorderWithAll()
        {
            this.Load("Before");
            this.editor.Document.CaretPosition.MoveToLastPositionInDocument();
            // The table is inserted through the editor's API, not a dialog. The caret is then put
            // in its first cell so the borders dialog acts on this table.
            this.editor.InsertTable(2, 2);
            Table table = this.editor.Document.EnumerateChildrenOfType<Table>().Single();
            this.editor.Document.CaretPosition.MoveToStartOfDocumentElement(table.Rows.First.Cells.First);
            // This checks that the starting state has a single inside vertical line, so the None
            // step below visibly changes something.
            Assert.Equal(Telerik.WinForms.Documents.Model.BorderStyle.Single, table.Borders.InsideVertical.Style);
            WhenShown<TableBordersDialog>(dialog =>
            {
                // The toggle buttons are looked up only inside the first TableBordersProperties
                // panel, not across the whole dialog.
                Control tableTab = Find<Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders.TableBordersProperties>(dialog);
                Named<Telerik.WinControls.UI.RadToggleButton>(tableTab, "btnNoneBorder").IsChecked = true;
                Click(dialog, "Ok");
            });
            this.editor.ShowTableBordersDialog();
            Assert.Equal(Telerik.WinForms.Documents.Model.BorderStyle.None, table.Borders.InsideVertical.Style);

            WhenShown<TableBordersDialog>(dialog =>
            {
                Control tableTab = Find<Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders.TableBordersProperties>(dialog);
                // None is chosen before All in the same dialog, so All has to restore every edge,
                // not just keep the ones already there.
                Named<Telerik.WinControls.UI.RadToggleButton>(tableTab, "btnNoneBorder").IsChecked = true;
                Named<Telerik.WinControls.UI.RadToggleButton>(tableTab, "btnAllBorder").IsChecked = true;
                Click(dialog, "Ok");
            });
            this.editor.ShowTableBordersDialog();

            TableBorders borders = table.Borders;
            foreach (Border edge in new[] { borders.Top, borders.Bottom, borders.Left, borders.Right, borders.InsideHorizontal, borders.InsideVertical })
            {
                Assert.Equal(Telerik.WinForms.Documents.Model.BorderStyle.Single, edge.Style);
                // All is expected to give each of the six edges a single line of thickness 1.
                Assert.Equal(1f, edge.Thickness);
            }
        }

        [Fact]
        public void TablePropertiesDialogCentresTheTable()
        {
            this.Load("Before");
            this.editor.Document.CaretPosition.MoveToLastPositionInDocument();
            this.editor.InsertTable(2, 2);
            Table table = this.editor.Document.EnumerateChildrenOfType<Table>().Single();
            this.editor.Document.CaretPosition.MoveToStartOfDocumentElement(table.Rows.First.Cells.First);
            WhenShown<TablePropertiesDialog>(dialog =>
            {
                // The alignment toggles are set one by one: left is cleared before center is set.
                Named<Telerik.WinControls.UI.RadToggleButton>(dialog, "alignLeftButton").IsChecked = false;
                Named<Telerik.WinControls.UI.RadToggleButton>(dialog, "alignCenterButton").IsChecked = true;
                Click(dialog, "Ok");
            });
            this.editor.ShowTablePropertiesDialog();

            Assert.Equal(RadHorizontalAlignment.Center, table.HorizontalAlignment);
        }

        [Fact]
        public void InsertSymbolWindowInsertsTheChosenCharacter()
        {
            this.Load("Sign: ");
            this.editor.Document.Selection.Clear();
            this.editor.Document.CaretPosition.MoveToLastPositionInDocument();
            this.editor.ShowInsertSymbolWindow();
            InsertSymbolDialog window = Application.OpenForms.OfType<InsertSymbolDialog>().Single();
            // The window stays open after Insert, so the test picks the item whose text is "#",
            // inserts it at the caret and then closes the window itself.
            Find<ListView>(window).Items.Cast<ListViewItem>().First(i => i.Text == "#").Selected = true;
            Click(window, "Insert");
            window.Close();

            Assert.False(window.Visible);
            Assert.Equal("Sign: #", this.Text());
        }

        [Fact]
        public void WatermarkDialogPutsATextWatermarkOnThePages()
        {
            this.Load("Letter");
            this.editor.ShowWatermarkSettingsDialog();
            WatermarkSettingsDialog dialog = Application.OpenForms.OfType<WatermarkSettingsDialog>().Single();
            // The watermark dialog is also driven in place. The result is read from the default
            // header of the first section.
            Named<RadRadioButton>(dialog, "radRadioButtonTextWatermark").IsChecked = true;
            Named<RadTextBox>(dialog, "radTextBoxText").Text = "DRAFT";
            Named<RadButton>(dialog, "radButtonOK").PerformClick();

            Assert.False(dialog.Visible);
            DocumentWatermarkSettings watermark = this.editor.Document.Sections.First.Headers.Default.WatermarkSettings;
            Assert.Equal(WatermarkType.TextWatermark, watermark.Type);
            Assert.Equal("DRAFT", watermark.TextSettings.Text);
        }

        [Fact]
        public void StylesDialogMakesANewStyleAndAppliesIt()
        {
            this.Load("Minutes of the meeting");
            this.editor.Document.Selection.Clear();
            // The styles dialog stays open, but its New button opens
            // StyleFormattingPropertiesDialog modally. So the answer is registered before that
            // button is clicked, and the new style exists in the repository once it returns.
            this.editor.ShowManageStylesDialog();
            ManageStylesDialog styles = Application.OpenForms.OfType<ManageStylesDialog>().Single();
            WhenShown<StyleFormattingPropertiesDialog>(dialog =>
            {
                Named<RadTextBoxControl>(dialog, "radTextBoxControlStyleName").Text = "Memo";
                Named<RadButton>(dialog, "radButtonOK").PerformClick();
            });
            Named<RadButton>(styles, "radButtonNew").PerformClick();
            Assert.NotNull(this.editor.Document.StyleRepository.GetValueOrNull("Memo", false));

            RadListView list = Named<RadListView>(styles, "radListViewStyleDefinitions");
            // With the selection cleared, the assertions expect that selecting "Memo" in the list
            // and then closing the dialog leaves the caret's paragraph in that style. They also
            // expect that a second Close does no harm.
            list.SelectedItem = list.Items.Single(i => i.Text == "Memo");
            styles.Close();
            styles.Close(); // again, as every open form is closed on exit

            Assert.False(styles.Visible);
            Assert.Equal("Memo", this.editor.Document.EnumerateChildrenOfType<Paragraph>().Single().StyleName);
        }

        [Fact]
        public void MultilevelListDialogsDefineAListStyleWithItsLevelTexts()
        {
            this.Load("Agenda");
            WhenShown<StyleFormattingPropertiesDialog>(dialog =>
            {
                Named<RadTextBoxControl>(dialog, "radTextBoxControlStyleName").Text = "Outline";
                // The nested answer is registered inside the outer one, before Advanced opens the
                // level dialog modally within the style dialog's loop.
                WhenShown<ModifyMultiLevelListDialog>(levels =>
                {
                    Named<RadTextBoxControl>(levels, "radTextBoxControlLevel1").Text = "Part {1}.";
                    Named<RadButton>(levels, "radButtonOK").PerformClick();
                });
                Named<RadButton>(dialog, "radButtonAdvanced").PerformClick();
                Named<RadButton>(dialog, "radButtonOK").PerformClick();
            });
            this.editor.ShowDefineNewListStyleDialog();

            Telerik.WinForms.Documents.Model.Styles.StyleDefinition outline = this.editor.Document.StyleRepository.GetValueOrNull("Outline", false);
            Assert.Equal(Telerik.WinForms.Documents.Model.Styles.StyleType.Numbering, outline.Type);
            ListStyle list = this.editor.Document.ListManager.GetDocumentListById(outline.ParagraphProperties.ListId).Style;
            Assert.Equal(9, list.Levels.Count);
            // The test expects the "{1}" typed for level 1 to be stored as "{0}" on level index 0,
            // and the list style to have 9 levels.
            Assert.Equal("Part {0}.", list.Levels[0].LevelText);
        }

        [Fact]
        public void ListStyleLevelsKeepTheirTextsWhenLookedThrough()
        {
            this.Load("Agenda");
            WhenShown<StyleFormattingPropertiesDialog>(dialog =>
            {
                Named<RadTextBoxControl>(dialog, "radTextBoxControlStyleName").Text = "Outline";
                WhenShown<ModifyMultiLevelListDialog>(levels =>
                {
                    Named<RadTextBoxControl>(levels, "radTextBoxControlLevel1").Text = "Part {1}.";
                    Named<RadButton>(levels, "radButtonOK").PerformClick();
                });
                Named<RadButton>(dialog, "radButtonAdvanced").PerformClick();
                RadDropDownList level = Named<RadDropDownList>(dialog, "radDropDownListListLevels");
                // Moving the level list to the second level and back before OK checks that the
                // first level's text is not lost by the switch.
                level.SelectedIndex = 1;
                level.SelectedIndex = 0;
                Named<RadButton>(dialog, "radButtonOK").PerformClick();
            });
            this.editor.ShowDefineNewListStyleDialog();

            Telerik.WinForms.Documents.Model.Styles.StyleDefinition outline = this.editor.Document.StyleRepository.GetValueOrNull("Outline", false);
            ListStyle list = this.editor.Document.ListManager.GetDocumentListById(outline.ParagraphProperties.ListId).Style;
            Assert.Equal("Part {0}.", list.Levels[0].LevelText);
        }
    }
}
