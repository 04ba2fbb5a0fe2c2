/*
 * Applies table-cell, section page-setup, footnote/endnote numbering, watermark and header/footer
 * changes to the editor's document. Each public or internal operation either forwards to an
 * overload or checks editing permission, opens an UndoGroupScope with a localized label, builds a
 * command context and runs one DocumentCommands command inside that scope. The commands run inside
 * the scope, so each operation's changes form one undo step. Section-level methods have a public
 * overload that passes null sections to an internal overload. Clearing borders on selected cells
 * is the one non-trivial step: a padded grid of marks over the table decides, per cell, which
 * sides face a selected cell and should become inherited.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Styles;
using Telerik.WinForms.Documents.Commands.Styles.Documents;
using Telerik.WinForms.Documents.Commands.Styles.Paragraphs;
using Telerik.WinForms.Documents.Commands.Styles.Sections;
using Telerik.WinForms.Documents.Commands.Styles.TableCells;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Model.Notes;

namespace Telerik.WinForms.Documents.Model
{
    public partial class RadDocumentEditor : IDocumentEditor, ITextInputCommandsHandler
    {
        /// <summary>
        /// Sets the alignment on the selected cells first, then on each cell's paragraphs and on
        /// the table cells found inside it. This method has no permission check or undo scope of
        /// its own.
        /// </summary>
        private void ExecuteChangeTableHorizontalContentAlignmentCommands(RadTextAlignment textAlignment, IEnumerable<TableCell> selectedTableCells)
        {
            DocumentCommands.ChangeTableCellTextAlignment.Execute(new ChangeTableCellStylePropertyCommandContext<RadTextAlignment>(this.Document, textAlignment, selectedTableCells));

            foreach (TableCell selectedTableCell in selectedTableCells)
            {
                IEnumerable<Paragraph> paragraphs = selectedTableCell.EnumerateChildrenOfType<Paragraph>();
                // Paragraphs get the alignment directly as well, not only their enclosing cell.
                DocumentCommands.ChangeParagraphTextAlignment.Execute(new ChangeParagraphStylePropertyCommandContext<RadTextAlignment>(this.Document, textAlignment, paragraphs));

                // Cells of nested tables also get the cell-level alignment, so nested content
                // follows the outer selection.
                IEnumerable<TableCell> nestedTableCells = selectedTableCell.EnumerateChildrenOfType<TableCell>();
                DocumentCommands.ChangeTableCellTextAlignment.Execute(new ChangeTableCellStylePropertyCommandContext<RadTextAlignment>(this.Document, textAlignment, nestedTableCells));
            }
        }

        /// <summary>
        /// Unlike the horizontal variant, only the selected cells' own vertical alignment is
        /// changed; no paragraphs or nested cells are touched.
        /// </summary>
        private void ExecuteChangeTableVerticalContentAlignemntCommands(RadVerticalAlignment verticalAlignment, IEnumerable<TableCell> selectedTableCells)
        {
            DocumentCommands.ChangeTableCellVerticalAlignment.Execute(new ChangeTableCellStylePropertyCommandContext<RadVerticalAlignment>(this.Document, verticalAlignment, selectedTableCells));
        }

        public void ChangeTableCellPadding(Padding padding)
        {
            // The list is materialized once, so the permission check and the command see the same
            // cells.
            var tableCells =
                CommandHelper.GetSelectedTableCells(this.Document).ToList();
            // Without permission the method returns quietly and nothing is recorded in the undo
            // history.
            if (!this.permissionChecker.HasEditingPermissionsForTableCells(tableCells, false))
            {
                return;
            }
            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_TableCellPaddingCommand_Name")))
            {
                var context = new ChangeTableCellStylePropertyCommandContext<Padding>(this.Document, padding, tableCells);
                DocumentCommands.ChangeTableCellPadding.Execute(context);
            }
        }

        internal void ClearAllCellBorders(Table table)
        {
            // The permission API takes a sequence of tables, so the single table is wrapped in a
            // one-item sequence.
            IEnumerable<Table> tables = Enumerable.Repeat<Table>(table, 1);
            if (!this.permissionChecker.HasEditingPermissionsForTables(tables, false))
            {
                return;
            }
            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ClearAllCellBordersInTableCommand_Name")))
            {
                // Every cell of every row is reset, whether selected or not.
                IEnumerable<TableCell> cells = table.Rows.SelectMany(row => row.Cells);
                var context = new ChangeTableCellStylePropertyCommandContext<TableCellBorders>(this.Document, TableCellBorders.DefaultTableCellBorders, cells);
                DocumentCommands.ChangeTableCellBorders.Execute(context);
            }
        }

        internal void ClearSelectedCellBorders(Table table, IEnumerable<TableCell> cells)
        {
            // An empty selection returns before the permission check, so nothing is checked or
            // recorded.
            if (!cells.Any())
            {
                return;
            }

            if (!this.permissionChecker.HasEditingPermissionsForTable(table, false))
            {
                return;
            }

            // The context, with all new borders, is computed before the undo scope opens; only
            // executing the command falls inside it.
            ClearSelectedTableCellsBordersCommandContext context = PrepareContextForClearSelectedCells(table, cells);
            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ClearSelectedCellBordersCommand_Name")))
            {
                DocumentCommands.ClearSelectedTableCellsBorders.Execute(context);
            }
        }

        /// <summary>
        /// Builds the new borders for every cell of the table, not only the selected ones. Selected
        /// cells have all four sides set to inherit. An unselected cell has a side set to inherit
        /// only where that side touches a selected cell. Cells with no such side are left out of
        /// both the list and the dictionary, so the command does not touch them.
        /// </summary>
        private ClearSelectedTableCellsBordersCommandContext PrepareContextForClearSelectedCells(Table table, IEnumerable<TableCell> cells)
        {
            List<TableCell> cellsToChange = new List<TableCell>();
            Dictionary<HierarchicalIndex, TableCellBorders> newBorders = new Dictionary<HierarchicalIndex, TableCellBorders>();

            // The mark grid has one extra row and column on each side, so the neighbour lookups
            // below can read one slot before the first and after the last column or row without
            // going out of range.
            bool[,] marks = new bool[table.Rows.Count + 2, table.Grid.Columns.Count + 2];

            foreach (TableCell cell in cells)
            {
                // Cells that do not belong to this table, such as cells of nested tables, are
                // ignored.
                if (cell.Row.Table == table)
                {
                    // Every grid slot a cell covers through its row and column span is marked,
                    // shifted by one for the padding. Example: a cell at grid row 0, column 1 with
                    // ColumnSpan 2 marks [1,2] and [1,3].
                    for (int i = cell.GridRowIndex; i < cell.GridRowIndex + cell.RowSpan; i++)
                    {
                        for (int j = cell.GridColumnIndex; j < cell.GridColumnIndex + cell.ColumnSpan; j++)
                        {
                            marks[i + 1, j + 1] = true;
                        }
                    }
                }
            }

            foreach (TableRow row in table.Rows)
            {
                foreach (TableCell cell in row.Cells)
                {
                    bool withLeftNeighbour = false;
                    bool withRightNeighbour = false;
                    bool withTopNeighbour = false;
                    bool withBottomNeighbour = false;

                    // A cell counts as selected when the slot at its top-left corner is marked;
                    // then every side faces the selection.
                    if (marks[cell.GridRowIndex + 1, cell.GridColumnIndex + 1])
                    {
                        withLeftNeighbour = withRightNeighbour = withTopNeighbour = withBottomNeighbour = true;
                    }
                    else
                    {
                        /* check border neighbours */
                        for (int i = cell.GridRowIndex; i < cell.GridRowIndex + cell.RowSpan; i++)
                        {
                            // In padded coordinates GridColumnIndex is the column just left of the
                            // cell. Example: a cell at grid column 2 checks padded column 2, which
                            // is grid column 1.
                            if (marks[i + 1, cell.GridColumnIndex])
                            {
                                withLeftNeighbour = true;
                            }

                            // GridColumnIndex + ColumnSpan + 1 is the padded column just past the
                            // cell's last spanned column. For a cell at column 2 with span 1 this
                            // is padded column 4, which is grid column 3.
                            if (marks[i + 1, cell.GridColumnIndex + cell.ColumnSpan + 1])
                            {
                                withRightNeighbour = true;
                            }
                        }

                        for (int i = cell.GridColumnIndex; i < cell.GridColumnIndex + cell.ColumnSpan; i++)
                        {
                            // GridRowIndex in padded coordinates is the row directly above the
                            // cell; the checks run along every column the cell spans.
                            if (marks[cell.GridRowIndex, i + 1])
                            {
                                withTopNeighbour = true;
                            }

                            // GridRowIndex + RowSpan + 1 is the padded row just below the cell's
                            // last spanned row.
                            if (marks[cell.GridRowIndex + cell.RowSpan + 1, i + 1])
                            {
                                withBottomNeighbour = true;
                            }
                        }
                    }

                    /* don't remove all the borders for all the cells if there is neighbour selected cell to the side of the respective border */
                    if (withLeftNeighbour || withRightNeighbour || withTopNeighbour || withBottomNeighbour)
                    {
                        // A side facing a selected cell becomes Inherit; every other side keeps a
                        // copy of the cell's current border.
                        Border left = withLeftNeighbour == false ? new Border(cell.Borders.Left) : new Border(BorderStyle.Inherit);
                        Border right = withRightNeighbour == false ? new Border(cell.Borders.Right) : new Border(BorderStyle.Inherit);
                        Border top = withTopNeighbour == false ? new Border(cell.Borders.Top) : new Border(BorderStyle.Inherit);
                        Border bottom = withBottomNeighbour == false ? new Border(cell.Borders.Bottom) : new Border(BorderStyle.Inherit);

                        // The constructor takes the sides in the order left, top, right, bottom,
                        // not the left, right, top, bottom order of the variables above.
                        TableCellBorders newCellBorders = new TableCellBorders(left, top, right, bottom);

                        // The new borders are keyed by the hierarchical index of the cell's first
                        // layout box.
                        HierarchicalIndex cellBoxIndex = HierarchicalIndex.GetHierarchicalIndexByBox(cell.FirstLayoutBox, 0);
                        // The indexer assignment overwrites an existing entry for the same key
                        // instead of throwing.
                        newBorders[cellBoxIndex] = newCellBorders;

                        // The list and the dictionary are filled together, so each changed cell
                        // has one entry in each.
                        cellsToChange.Add(cell);
                    }
                }
            }

            ClearSelectedTableCellsBordersCommandContext context = new ClearSelectedTableCellsBordersCommandContext(this.Document, cellsToChange, newBorders);
            return context;
        }

        /// <summary>
        /// Passes null as the section list; the internal overload puts it into the context
        /// unchanged.
        /// </summary>
        public void ChangeSectionActualPageMargin(Padding sectionMargin)
        {
            this.ChangeSectionActualPageMargin(sectionMargin, null);
        }

        /// <summary>
        /// Identical to ChangeSectionPageMargin except for the command it runs; both use the same
        /// undo label.
        /// </summary>
        internal void ChangeSectionActualPageMargin(Padding sectionMargin, IEnumerable<Section> sections)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SectionChangeMarginCommand_Name")))
            {
                // The sections argument, possibly null, goes to the context as given.
                var context = new ChangeSectionStylePropertyCommandContext<Padding>(this.Document, sectionMargin, sections);
                DocumentCommands.ChangeSectionActualPageMargin.Execute(context);
            }
        }

        /// <summary>
        /// Passes null as the section list to the internal overload.
        /// </summary>
        public void ChangeSectionPageMargin(Padding sectionMargin)
        {
            this.ChangeSectionPageMargin(sectionMargin, null);
        }

        /// <summary>
        /// Uses the same undo label as the actual-margin variant, so the undo history shows both
        /// changes with the same name.
        /// </summary>
        internal void ChangeSectionPageMargin(Padding sectionMargin, IEnumerable<Section> sections)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SectionChangeMarginCommand_Name")))
            {
                var context = new ChangeSectionStylePropertyCommandContext<Padding>(this.Document, sectionMargin, sections);
                DocumentCommands.ChangeSectionPageMargin.Execute(context);
            }
        }

        /// <summary>
        /// Passes null as the section list to the internal overload.
        /// </summary>
        public void ChangeSectionPageOrientation(PageOrientation sectionPageOrientation)
        {
            this.ChangeSectionPageOrientation(sectionPageOrientation, null);
        }

        /// <summary>
        /// Applies the orientation through a section style context; the page size is not changed
        /// here.
        /// </summary>
        internal void ChangeSectionPageOrientation(PageOrientation sectionPageOrientation, IEnumerable<Section> sections)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SectionChangePageOrientationCommand_Name")))
            {
                var context = new ChangeSectionStylePropertyCommandContext<PageOrientation>(this.Document, sectionPageOrientation, sections);
                DocumentCommands.ChangeSectionPageOrientation.Execute(context);
            }
        }

        /// <summary>
        /// Passes null as the section list to the internal overload.
        /// </summary>
        public void ChangeSectionPageSize(Size newSize)
        {
            this.ChangeSectionPageSize(newSize, null);
        }

        /// <summary>
        /// The new size is applied as given, without checking the current orientation.
        /// </summary>
        internal void ChangeSectionPageSize(Size newSize, IEnumerable<Section> sections)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SectionChangePageSizeCommand_Name")))
            {
                var context = new ChangeSectionStylePropertyCommandContext<Size>(this.Document, newSize, sections);
                DocumentCommands.ChangeSectionPageSize.Execute(context);
            }
        }

        /// <summary>
        /// Passes null as the section list to the internal overload.
        /// </summary>
        public void ChangeDifferentFirstPageHeaderFooter(bool value)
        {
            this.ChangeDifferentFirstPageHeaderFooter(value, null);
        }

        /// <summary>
        /// The boolean is stored through a section style context, like the other page-setup values.
        /// </summary>
        internal void ChangeDifferentFirstPageHeaderFooter(bool value, IEnumerable<Section> sections)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SectionChangeDifferentFirstPageHeaderFooterCommand_Name")))
            {
                var context = new ChangeSectionStylePropertyCommandContext<bool>(this.Document, value, sections);
                DocumentCommands.ChangeSectionHasDifferentFirstPageHeaderFooter.Execute(context);
            }
        }

        /// <summary>
        /// Passes null as the section list to the internal overload.
        /// </summary>
        public void ChangeSectionHeaderTopMargin(int sectionHeaderTopMargin)
        {
            this.ChangeSectionHeaderTopMargin(sectionHeaderTopMargin, null);
        }

        /// <summary>
        /// The margin is an int and is passed to the context without any range check.
        /// </summary>
        internal void ChangeSectionHeaderTopMargin(int sectionHeaderTopMargin, IEnumerable<Section> sections)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SectionChangeHeaderTopMarginCommand_Name")))
            {
                var context = new ChangeSectionStylePropertyCommandContext<int>(this.Document, sectionHeaderTopMargin, sections);
                DocumentCommands.ChangeSectionHeaderTopMargin.Execute(context);
            }
        }

        /// <summary>
        /// Passes null as the section list to the internal overload.
        /// </summary>
        public void ChangeSectionFooterBottomMargin(int sectionFooterBottomMargin)
        {
            this.ChangeSectionFooterBottomMargin(sectionFooterBottomMargin, null);
        }

        /// <summary>
        /// Mirrors ChangeSectionHeaderTopMargin and passes the value on without a range check.
        /// </summary>
        internal void ChangeSectionFooterBottomMargin(int sectionFooterBottomMargin, IEnumerable<Section> sections)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SectionChangeFooterBottomMarginCommand_Name")))
            {
                var context = new ChangeSectionStylePropertyCommandContext<int>(this.Document, sectionFooterBottomMargin, sections);
                DocumentCommands.ChangeSectionFooterBottomMargin.Execute(context);
            }
        }

        /// <summary>
        /// Section-level footnote setting; the context is built without a section list.
        /// </summary>
        public void ChangeSectionFootnotesNumberingFormat(ListNumberingFormat numberingFormat)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            // All three footnote section methods share one undo label.
            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_FootnoteCommand_Name")))
            {
                ChangeSectionStylePropertyCommandContext<ListNumberingFormat> context = new ChangeSectionStylePropertyCommandContext<ListNumberingFormat>(this.Document, numberingFormat);
                DocumentCommands.ChangeSectionFootnotesNumberingFormat.Execute(context);
            }
        }

        /// <summary>
        /// The first number goes to the context unchanged; no range is enforced here.
        /// </summary>
        public void ChangeSectionFootnotesFirstNumber(int firstNumber)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_FootnoteCommand_Name")))
            {
                ChangeSectionStylePropertyCommandContext<int> context = new ChangeSectionStylePropertyCommandContext<int>(this.Document, firstNumber);
                DocumentCommands.ChangeSectionFootnotesFirstNumber.Execute(context);
            }
        }

        /// <summary>
        /// Uses the same footnote undo label as the format and first-number changes.
        /// </summary>
        public void ChangeSectionFootnotesNumberingRestartType(NumberingRestartType numberingRestartType)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_FootnoteCommand_Name")))
            {
                ChangeSectionStylePropertyCommandContext<NumberingRestartType> context = new ChangeSectionStylePropertyCommandContext<NumberingRestartType>(this.Document, numberingRestartType);
                DocumentCommands.ChangeSectionFootnotesNumberingRestartType.Execute(context);
            }
        }

        /// <summary>
        /// Endnote counterpart of ChangeSectionFootnotesNumberingFormat, with its own endnote undo
        /// label.
        /// </summary>
        public void ChangeSectionEndnotesNumberingFormat(ListNumberingFormat numberingFormat)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_EndnoteCommand_Name")))
            {
                ChangeSectionStylePropertyCommandContext<ListNumberingFormat> context = new ChangeSectionStylePropertyCommandContext<ListNumberingFormat>(this.Document, numberingFormat);
                DocumentCommands.ChangeSectionEndnotesNumberingFormat.Execute(context);
            }
        }

        /// <summary>
        /// The first number goes to the context unchanged; no range is enforced here.
        /// </summary>
        public void ChangeSectionEndnotesFirstNumber(int firstNumber)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_EndnoteCommand_Name")))
            {
                ChangeSectionStylePropertyCommandContext<int> context = new ChangeSectionStylePropertyCommandContext<int>(this.Document, firstNumber);
                DocumentCommands.ChangeSectionEndnotesFirstNumber.Execute(context);
            }
        }

        /// <summary>
        /// Shares the endnote undo label with the other two endnote methods.
        /// </summary>
        public void ChangeSectionEndnotesNumberingRestartType(NumberingRestartType numberingRestartType)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_EndnoteCommand_Name")))
            {
                ChangeSectionStylePropertyCommandContext<NumberingRestartType> context = new ChangeSectionStylePropertyCommandContext<NumberingRestartType>(this.Document, numberingRestartType);
                DocumentCommands.ChangeSectionEndnotesNumberingRestartType.Execute(context);
            }
        }

        /// <summary>
        /// Builds new settings from the predefined type and forwards them. The permission check
        /// happens only in the overload, after the settings have been built.
        /// </summary>
        public void SetWatermark(PredefinedWatermarkType predefinedType)
        {
            var watermarkSettings = new DocumentWatermarkSettings();
            watermarkSettings.SetPredefinedWatermark(predefinedType);
            this.SetWatermark(watermarkSettings);
        }

        /// <summary>
        /// The settings object is put into the context unchanged; the command reads it.
        /// </summary>
        public void SetWatermark(DocumentWatermarkSettings watermarkSettings)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ChangeWatermarkCommand_Name")))
            {
                ChangeWatermarkCommandContext context = new ChangeWatermarkCommandContext(this.Document, watermarkSettings);
                DocumentCommands.ChangeWatermark.Execute(context);
            }
        }

        /// <summary>
        /// A nullable value is accepted and passed through as is.
        /// </summary>
        public void ChangeSectionFirstPageNumber(int? firstPageNumber)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SectionChangeFirstPageNumberCommand_Name")))
            {
                // Only the first section that GetSelectedSections returns is changed, even if
                // several are selected.
                Section section = CommandHelper.GetSelectedSections(this.Document).First();
                ChangeSectionPropertyCommandContext<int?> context = new ChangeSectionPropertyCommandContext<int?>(this.Document, section, firstPageNumber);
                DocumentCommands.ChangeSectionFirstPageNumber.Execute(context);
            }
        }

        /// <summary>
        /// The value is set on the document, not on a section, so it affects every section.
        /// </summary>
        public void ChangeDifferentOddAndEvenPagesHeaderFooter(bool value)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SectionChangeDifferentEvenAndOddPagesHeaderFooterCommand_Name")))
            {
                // A document style context holds the value; no section list is involved.
                ChangeDocumentStylePropertyCommandContext<bool> context = new ChangeDocumentStylePropertyCommandContext<bool>(this.Document, value);
                DocumentCommands.ChangeDocumentHasDifferentEvenAndOddHeadersFooters.Execute(context);
            }
        }

        /// <summary>
        /// Document-wide counterpart of ChangeSectionFootnotesNumberingFormat, using a document
        /// style context instead of a section one.
        /// </summary>
        public void ChangeDocumentFootnotesNumberingFormat(ListNumberingFormat numberingFormat)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_FootnoteCommand_Name")))
            {
                ChangeDocumentStylePropertyCommandContext<ListNumberingFormat> context = new ChangeDocumentStylePropertyCommandContext<ListNumberingFormat>(this.Document, numberingFormat);
                DocumentCommands.ChangeDocumentFootnotesNumberingFormat.Execute(context);
            }
        }

        /// <summary>
        /// Document-level first footnote number, passed on without a range check, under the same
        /// footnote undo label as the section-level methods.
        /// </summary>
        public void ChangeDocumentFootnotesFirstNumber(int firstNumber)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_FootnoteCommand_Name")))
            {
                ChangeDocumentStylePropertyCommandContext<int> context = new ChangeDocumentStylePropertyCommandContext<int>(this.Document, firstNumber);
                DocumentCommands.ChangeDocumentFootnotesFirstNumber.Execute(context);
            }
        }
    }
}
