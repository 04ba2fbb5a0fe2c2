/*
 * Builds a form with an editor and a ribbon bound to it, then selects the whole document. It
 * clicks the Home tab's Bold button and checks that every non-empty span is bold and the toggle
 * shows checked. It then picks Heading1 from the Styles list and checks the paragraph's style
 * name. Find locates a control by group name and visible text, looking inside button groups as
 * well. Messages are pumped after each UI step so the ribbon's command has run on the document
 * before the assertions read it.
 */
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Model;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// The editor's ribbon (run under xvfb-run): its Home tab's buttons and lists run the associated editor's
    /// commands on the selection and show the formatting that results.
    /// </summary>
    public class RibbonTests
    {
        [Fact]
        public void HomeTabBoldsTheSelectionAndAppliesAStyle()
        {
            using (Form form = new Form())
            {
                RadRichTextEditor editor = new RadRichTextEditor { Dock = DockStyle.Fill };
                RichTextEditorRibbonBar ribbon = new RichTextEditorRibbonBar { AssociatedRichTextEditor = editor };
                form.Controls.Add(editor);
                form.Controls.Add(ribbon);
                form.Size = new Size(900, 500);
                // The form is shown and messages are pumped before the text is selected, so the
                // editor and the ribbon exist and the imported document is in place.
                form.Show();
                editor.Document = new TxtFormatProvider().Import("Hello ribbon");
                Application.DoEvents();
                editor.Document.Selection.SelectAll();

                // The tab is matched by its visible text, so Single throws if no tab, or more than
                // one, is named "Home".
                RibbonTab home = ribbon.CommandTabs.Cast<RibbonTab>().Single(t => t.Text == "Home");
                RadToggleButtonElement bold = (RadToggleButtonElement)Find(home, "Font", "Bold");
                bold.PerformClick();
                Application.DoEvents();

                // Spans with empty text are left out, so only spans that hold text must carry the
                // bold weight.
                Assert.All(editor.Document.EnumerateChildrenOfType<Span>().Where(s => s.Text.Length > 0), s => Assert.Equal(Telerik.WinControls.RichTextEditor.UI.FontWeights.Bold, s.FontWeight));
                Assert.True(bold.IsChecked);

                RadRibbonBarGroup styles = home.Items.Cast<RadRibbonBarGroup>().Single(g => g.Text == "Styles");
                // The style list is taken as the first item of the Styles group.
                RadDropDownListElement styleList = (RadDropDownListElement)styles.Items[0];
                styleList.SelectedItem = styleList.Items.Single(i => (string)i.Value == "Heading1");
                Application.DoEvents();

                // "Hello ribbon" imports as one paragraph, so Single finds it; it now carries the
                // Heading1 style name.
                Assert.Equal("Heading1", editor.Document.EnumerateChildrenOfType<Paragraph>().Single().StyleName);
                form.Close();
            }
        }

        private static RadItem Find(RibbonTab tab, string group, string text)
        {
            RadRibbonBarGroup found = tab.Items.Cast<RadRibbonBarGroup>().Single(g => g.Text == group);
            // A button group contributes its child items and any other item contributes itself.
            // Single then throws on no match or on two items with the same text.
            return found.Items.SelectMany(i => i is RadRibbonBarButtonGroup ? ((RadRibbonBarButtonGroup)i).Items.Cast<RadItem>() : new[] { i })
                .Single(i => i.Text == text);
        }
    }
}
