/*
 * The first test checks that the default theme serves the background2 slot with its Light2 colour.
 * The second builds a live editor whose custom layers builder adds the cell-border resize layer,
 * inserts a 1x1 table, and drives the left border's thumb with mouse calls. The third inserts a
 * merge field into a document, saves it to DOCX in memory, loads it into an editor and previews a
 * one-record source. The live tests install a Windows Forms synchronization context first, then
 * call Pump so that layout and posted work finish before the assertions.
 */
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers;
using Xunit;
using Color = Telerik.WinControls.RichTextEditor.UI.Color;
using MouseButtonEventArgs = Telerik.WinControls.RichTextEditor.UI.MouseButtonEventArgs;
using ResizeThumb = Telerik.WinControls.RichTextEditor.UI.ResizeThumb;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// The theme's colour slots as a document asks for them; the cell-border resize layer that an editor's layers
    /// builder can add (run under xvfb-run): a table's left border dragged to the right stops at the cell's right edge.
    /// The editor shows fields by their results: a loaded document's merge fields preview a record's values.
    /// </summary>
    public class ThemeTableBordersAndFieldsTests
    {
        [Fact]
        public void DefaultThemeGivesTheSecondBackgroundItsLight2Colour()
        {
            Theme theme = new Theme();
            Color color;
            // GetColor reports success through its return value and hands the colour back through
            // the out parameter.
            Assert.True(theme.GetColor(ThemeColorsEnum.background2, out color));
            Assert.Equal(theme.ThemeColors.Light2, color);
        }

        /// <summary>
        /// The override adds one layer, the cell-border resize layer, at the end of the container's
        /// layer list.
        /// </summary>
        private class CellBordersLayersBuilder : UILayersBuilder
        {
            protected override void BuildUILayersOverride(IUILayerContainer uiLayerContainer)
            {
#pragma warning disable 618
                uiLayerContainer.UILayers.AddLast(new TableCellBordersResizeDecorationUILayer(new ObjectPool()));
#pragma warning restore 618
            }
        }

        [Fact]
        public void LeftBorderOfASingleColumnTableDraggedRightStopsAtTheCellsRightEdge()
        {
            // Work posted to the synchronization context then runs through the form's message
            // loop, which Pump drives.
            System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            using (Form form = new Form { Size = new Size(1000, 700) })
            {
                RadRichTextEditor editor = new RadRichTextEditor { Dock = DockStyle.Fill };
                editor.RichTextBoxElement.UILayersBuilder = new CellBordersLayersBuilder();
                form.Controls.Add(editor);
                form.Show();
                editor.Document = new TxtFormatProvider().Import("Table:");
                // The caret is moved past "Table:" so that the table is inserted after that text.
                editor.Document.CaretPosition.MoveToLastPositionInDocument();
                editor.InsertTable(1, 1);
                Pump();
                Table table = editor.Document.EnumerateChildrenOfType<Table>().Single();
                // This width is the reference for the check below: after the drag, the preferred
                // width has to lie between 1 and half of it.
                float width = table.Grid.Columns[0].Width;
                // The layer's thumbs are 5 wide; the column layer's are 2.
                ResizeThumb thumb = editor.RichTextBoxElement.ChildrenHierarchy.OfType<ResizeThumb>().Single(t => t.IsLeftBorder && t.Width == 5);

                // The press is at x=2 and the pointer then moves to x=1000, far past the table,
                // with y at 10 throughout. The border is expected to stop at the cell's right edge
                // instead of following the pointer.
                thumb.CallDoMouseDown(new MouseButtonEventArgs(new MouseEventArgs(MouseButtons.Left, 1, 2, 10, 0)));
                thumb.CallDoMouseMove(new MouseButtonEventArgs(new MouseEventArgs(MouseButtons.Left, 0, 1000, 10, 0)));
                thumb.CallDoMouseUp(new MouseButtonEventArgs(new MouseEventArgs(MouseButtons.Left, 1, 1000, 10, 0)));

                // A width between 1 and half the original shows the column shrank from the left
                // without going to zero or past the cell's right edge.
                Assert.InRange(table.Grid.Columns[0].PreferredWidth.Value, 1, width / 2);
                form.Close();
            }
        }

        [Fact]
        public void MergeFieldOfALoadedDocumentShowsTheRecordInThePreview()
        {
            RadDocument source = new TxtFormatProvider().Import("Dear ");
            source.MeasureAndArrangeInDefaultSize();
            source.CaretPosition.MoveToLastPositionInDocument();
            // The caret is at the end, so the Name field is inserted after "Dear " and shows its
            // result.
            new RadDocumentEditor(source).InsertField(new MergeField { PropertyPath = "Name" }, FieldDisplayMode.Result);
            MemoryStream docx = new MemoryStream();
            // Exporting to DOCX and importing it below means the field under test comes from a
            // loaded file, not from the editor's own insert.
            new DocxFormatProvider().Export(source, docx);

            System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            using (Form form = new Form { Size = new Size(1000, 700) })
            {
                RadRichTextEditor editor = new RadRichTextEditor { Dock = DockStyle.Fill };
                form.Controls.Add(editor);
                form.Show();
                editor.Document = new DocxFormatProvider().Import(docx.ToArray());
                // A single record whose Name is "Ann" is the data the preview should show.
                editor.Document.MailMergeDataSource.ItemsSource = new[] { new EditorRoundTripTests.Customer { Name = "Ann" } };
                Pump();

                Assert.True(editor.PreviewFirstMailMergeDataRecord());
                // The field now displays the record's value, so the plain-text export reads "Dear
                // Ann"; Trim drops the trailing line ends.
                Assert.Equal("Dear Ann", new TxtFormatProvider().Export(editor.Document).Trim());
                form.Close();
            }
        }

        private static void Pump()
        {
            // Ten rounds of DoEvents with 20 ms pauses, about 200 ms in all, give queued layout
            // and posted work time to run.
            for (int i = 0; i < 10; i++)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
        }
    }
}
