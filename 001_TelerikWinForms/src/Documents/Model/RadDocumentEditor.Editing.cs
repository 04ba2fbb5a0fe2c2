/*
 * Implements the editor's editing commands for paragraph tab stops, paragraph and character
 * formatting, and table, row and cell properties. Every public method here first asks
 * permissionChecker whether the current content may be edited, and returns silently if it may not.
 * It then opens an UndoGroupScope named by a display text key, so that all commands run inside it
 * undo and redo as one step. Inside the scope it builds a command context and runs a command from
 * DocumentCommands. The tab stop methods also call
 * ExecuteAddClearTabStopsForParagraphStyleTabStops, which adds explicit copies of tab stops that a
 * paragraph gets from its style before those stops are removed or cleared.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.Documents.Commands.Styles.Paragraphs.TabStops;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Styles.Paragraphs;
using Telerik.WinForms.Documents.Commands.Styles.Tables;
using Telerik.WinForms.Documents.Commands.Styles.TableCells;
using Telerik.WinForms.Documents.Commands.Styles;
using Telerik.WinForms.Documents.Commands.Styles.TableRows;
using Telerik.WinForms.Documents.Commands.Styles.Spans;

namespace Telerik.WinForms.Documents.Model
{
    public partial class RadDocumentEditor : IDocumentEditor, ITextInputCommandsHandler
    {
        #region Commands

        #region TabStops

        /// <summary>
        /// Replaces the existing <paramref name="oldTabStop"/> with the specified <paramref name="newTabStop"/>
        /// </summary>
        /// <param name="oldTabStop">The old <see cref="TabStop"/> to be replaced.</param>
        /// <param name="newTabStop">The New <see cref="TabStop"/>.</param>
        public void ReplaceTabStop(TabStop oldTabStop, TabStop newTabStop)
        {
            // The permission check comes before the undo scope opens, so a refused call leaves no
            // empty undo entry and changes nothing.
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            // Every removal and addition below runs inside this one scope, so a single undo
            // restores the old tab stop across all selected paragraphs.
            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TabStopsCommand_Name")))
            {
                // ToList takes a fixed snapshot of the selected paragraphs. The commands run in
                // the loop change the document, and the same list is reused for the final add.
                var paragraphs = Document.GetSelectedParagraphs().ToList();
                foreach (var paragraph in paragraphs)
                {
                    // The actual tab stops include those inherited from the paragraph's style, not
                    // only its explicit ones.
                    TabStopCollection tabStops = paragraph.GetActualTabStops();
                    // A stop matches when its alignment and leader are equal and its position and
                    // dash offset pass OpenXmlNumberHelper.HasSameValue. Only paragraphs that
                    // actually hold the old stop reach the removal steps.
                    if (tabStops.Any(curr => curr.Alignment == oldTabStop.Alignment && OpenXmlNumberHelper.HasSameValue(curr.Position, oldTabStop.Position) &&
                                        OpenXmlNumberHelper.HasSameValue(curr.DashOffset, oldTabStop.DashOffset) && curr.Leader == oldTabStop.Leader))
                    {
                        // Explicit copies of any overlapping style stops are added first, so the
                        // following remove command has explicit entries to act on for this
                        // paragraph.
                        this.ExecuteAddClearTabStopsForParagraphStyleTabStops(paragraph, Enumerable.Repeat(oldTabStop, 1));
                        ChangeParagraphTabStopsCommandContext contextClear = new ChangeParagraphTabStopsCommandContext(this.Document, Enumerable.Repeat(oldTabStop, 1), Enumerable.Repeat(paragraph, 1));
                        // The removal targets just this one paragraph, not the whole selection.
                        DocumentCommands.RemoveParagraphTabStops.Execute(contextClear);
                    }
                }

                // The new stop is added to every selected paragraph, including those where no
                // matching old stop was found. For example, with three paragraphs selected and
                // only one holding the old stop, the old stop is removed from one paragraph and
                // the new stop is added to all three.
                ChangeParagraphTabStopsCommandContext context = new ChangeParagraphTabStopsCommandContext(this.Document, Enumerable.Repeat(newTabStop, 1), paragraphs);
                DocumentCommands.AddParagraphTabStopRange.Execute(context);
            }
        }

        /// <summary>
        /// Appends a <see cref="TabStop"/> to the explicit tab stops of a paragraph.
        /// </summary>
        /// <param name="tabStop">The tab stop.</param>
        public void AddTabStop(TabStop tabStop)
        {
            // Wraps the single stop in a one-element sequence, so the permission check and undo
            // handling happen only once, in AddTabStopRange.
            this.AddTabStopRange(Enumerable.Repeat(tabStop, 1));
        }

        /// <summary>
        /// Appends a range of <see cref="TabStop"/> objects to the explicit tab stops of a paragraph.
        /// </summary>
        /// <param name="tabStops">The tab stops.</param>
        public void AddTabStopRange(IEnumerable<TabStop> tabStops)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TabStopsCommand_Name")))
            {
                // No paragraph list is passed here, unlike the remove and clear paths, so the
                // command decides which paragraphs it targets. Style tab stops are not copied on
                // this path, because nothing is being removed.
                ChangeParagraphTabStopsCommandContext context = new ChangeParagraphTabStopsCommandContext(this.Document, tabStops);
                DocumentCommands.AddParagraphTabStopRange.Execute(context);
            }
        }

        /// <summary>
        /// Removes a <see cref="TabStop"/> object from the explicit tab stops of a paragraph.
        /// </summary>
        /// <param name="tabStop">The tab stop.</param>
        public void RemoveTabStop(TabStop tabStop)
        {
            // Delegates with a one-element sequence, the same way AddTabStop does.
            this.RemoveTabStopRange(Enumerable.Repeat(tabStop, 1));
        }

        /// <summary>
        /// Removes a range <see cref="TabStop"/> objects from the explicit tab stops of a paragraph.
        /// </summary>
        /// <param name="tabStops">The tab stops.</param>
        public void RemoveTabStopRange(IEnumerable<TabStop> tabStops)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TabStopsCommand_Name")))
            {
                // The paragraphs are materialized once, so the loop and the remove command see the
                // same set, even though the loop runs commands that change the document.
                IEnumerable<Paragraph> paragraphs = this.Document.GetSelectedParagraphs().ToList();
                foreach (var paragraph in paragraphs)
                {
                    // Runs for each paragraph before the removal, so stops coming from the
                    // paragraph's style that overlap the requested ones become explicit entries
                    // the remove command can act on.
                    this.ExecuteAddClearTabStopsForParagraphStyleTabStops(paragraph, tabStops);
                }

                // The removal uses the same tabStops sequence that was intersected in the loop. If
                // the caller passes a lazy sequence, it is enumerated again here.
                ChangeParagraphTabStopsCommandContext context = new ChangeParagraphTabStopsCommandContext(this.Document, tabStops, paragraphs);
                DocumentCommands.RemoveParagraphTabStops.Execute(context);
            }
        }

        /// <summary>
        /// Clears the explicit tab stops for each specified paragraph.
        /// </summary>
        public void ClearTabStops()
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TabStopsCommand_Name")))
            {
                // A snapshot is needed because the list is used twice: once by the clear command
                // and once by the loop after it.
                IEnumerable<Paragraph> paragraphs = this.Document.GetSelectedParagraphs().ToList();
                // A null tab stop list is passed because the clear applies to all explicit stops,
                // not to a chosen subset.
                ChangeParagraphTabStopsCommandContext context = new ChangeParagraphTabStopsCommandContext(this.Document, null, paragraphs);
                // The clear must run before the loop. If the order were reversed, clearing the
                // explicit stops would also remove the style copies the loop adds.
                DocumentCommands.ClearParagraphTabStops.Execute(context);

                foreach (Paragraph paragraph in paragraphs)
                {
                    // Passing null selects every tab stop defined by the paragraph's style, not an
                    // intersection.
                    this.ExecuteAddClearTabStopsForParagraphStyleTabStops(paragraph, null);
                }
            }
        }

        /// <summary>
        /// Adds to one paragraph explicit copies of the tab stops its paragraph style defines,
        /// limited to those that overlap tabStopsToBeCleared, or all of the style's stops when that
        /// argument is null. It runs its command with no undo scope or permission check of its own,
        /// so it relies on the calling method's scope and check.
        /// </summary>
        private void ExecuteAddClearTabStopsForParagraphStyleTabStops(Paragraph paragraph, IEnumerable<TabStop> tabStopsToBeCleared)
        {
            // A paragraph without a style has no inherited stops to copy, so nothing happens.
            if (paragraph.Style == null)
            {
                return;
            }

            IEnumerable<TabStop> paragraphStyleTabStopsToBeCleared;
            if (tabStopsToBeCleared == null)
            {
                paragraphStyleTabStopsToBeCleared = paragraph.Style.ParagraphProperties.TabStops;
            }
            else
            {
                // Intersect keeps the style's stops for which TabStopOverlappingComparer finds an
                // equal in the requested set, returns each one only once, and is lazy. For
                // example, style stops at two positions, with one overlapping a requested stop,
                // yield that one style stop.
                paragraphStyleTabStopsToBeCleared = paragraph.Style.ParagraphProperties.TabStops.Intersect(tabStopsToBeCleared, new TabStopOverlappingComparer());
            }

            // Any() runs the lazy intersection. When nothing overlaps, no command runs and no undo
            // entry is added.
            if (paragraphStyleTabStopsToBeCleared.Any())
            {
                // Each new stop is a copy of the style's stop. The Select is lazy and runs when the
                // command enumerates it.
                var paragraphClearedTabStops = paragraphStyleTabStopsToBeCleared.Select(item =>
                {
                    return new TabStop(item.TabStopType, item.Position, item.TabStopLeader);
                });
                // The context targets only this paragraph, so copies are never spread to other
                // selected paragraphs.
                ChangeParagraphTabStopsCommandContext context = new ChangeParagraphTabStopsCommandContext(this.Document, paragraphClearedTabStops, Enumerable.Repeat(paragraph, 1));
                DocumentCommands.AddParagraphTabStopRange.Execute(context);
            }
        }
        #endregion

        #region Formatting

        /// <summary>
        /// Resets the selected paragraphs' direct paragraph formatting and then their paragraph
        /// style name, both as one undo step.
        /// </summary>
        public void ClearParagraphFormatting()
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ClearFormattingCommand_Name")))
            {
                // Both values are null, so the context carries no property or value. The clear
                // command works from the document alone.
                ChangeParagraphStylePropertyCommandContext<ParagraphProperties> paragraphFormattingCommandContext = new ChangeParagraphStylePropertyCommandContext<ParagraphProperties>(
                  this.Document, null, null);

                DocumentCommands.ClearParagraphFormatting.Execute(paragraphFormattingCommandContext);

                // Setting the style name to null after the formatting clear removes the named
                // paragraph style as well as the direct properties.
                ChangeParagraphStyleNameCommandContext context = new ChangeParagraphStyleNameCommandContext(this.Document, null);
                DocumentCommands.ChangeParagraphStyleName.Execute(context);
            }
        }

        /// <summary>
        /// Executes the command to clear all text and paragraph formatting of the selected paragraphs.
        /// </summary>
        public void ClearAllFormatting()
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ClearAllFormattingCommand_Name")))
            {
                // Span formatting is cleared first, then the paragraph and character style names
                // are reset, all inside the same undo group.
                ChangeSpanStyleCommandBaseContext clearSpanFormattingContext = new ChangeSpanStyleCommandBaseContext(this.Document);
                DocumentCommands.ClearSpanFormatting.Execute(clearSpanFormattingContext);

                // These calls reset style names through a helper on this editor rather than
                // through a context created here.
                this.ExecuteChangeStyleNameCommand(StyleType.Paragraph, null);
                this.ExecuteChangeStyleNameCommand(StyleType.Character, null);

                // The Where is lazy. Count() enumerates it once, to check whether any selected
                // paragraph is in a list.
                var paragraphs = this.Document.GetSelectedParagraphs().Where(p => p.ListStyle != null);
                // The list style is reset only when at least one selected paragraph has one, so a
                // selection with no lists adds no list command to the undo group.
                if (paragraphs.Count() > 0)
                {
                    this.ChangeParagraphListStyle(null);
                }
            }
        }

        /// <summary>
        /// Sets one boolean paragraph property on the current selection, as a single undoable
        /// command.
        /// </summary>
        public void ChangeParagraphIsLineBreakingRuleEnabled(bool value)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ParagraphIsLineBreakingRuleEnabledCommand_Name")))
            {
                ChangeParagraphStylePropertyCommandContext<bool> context = new ChangeParagraphStylePropertyCommandContext<bool>(this.Document, value);
                DocumentCommands.ChangeParagraphIsLineBreakingRuleEnabled.Execute(context);
            }
        }
        #endregion
        #region Tables
        /// <summary>
        /// Applies a layout mode to a single given table rather than to the selection. The column
        /// widths are changed first, and then the table's layout mode.
        /// </summary>
        public void ChangeTableLayoutMode(Table table, TableLayoutMode tableLayoutMode)
        {
            // Wraps the one table in a sequence, because both the permission check and the style
            // context take a collection of tables.
            IEnumerable<Table> tables = Enumerable.Repeat(table, 1);
            if (!this.permissionChecker.HasEditingPermissionsForTables(tables))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeTableColumnsLayoutModeCommand_Name")))
            {
                // The column width changes run before the mode change, inside the same scope, so
                // undo restores the widths and the mode together.
                this.ExecuteChangeTableColumnWidths(table, tableLayoutMode);

                ChangeTableStylePropertyCommandContext<TableLayoutMode> context = new ChangeTableStylePropertyCommandContext<TableLayoutMode>(
                    this.Document, tableLayoutMode, tables);
                DocumentCommands.ChangeTableLayoutMode.Execute(context);
            }
        }

        /// <summary>
        /// Walks the table's grid columns by index, because the width command identifies a column
        /// by its index. A command runs only for columns whose preferred width type must change.
        /// </summary>
        private void ExecuteChangeTableColumnWidths(Table table, TableLayoutMode tableLayoutMode)
        {
            for (int i = 0; i < table.Grid.Columns.Count; i++)
            {
                TableGridColumn column = table.Grid.Columns[i];
                TableWidthUnit width = GetColumnWidthForTableWidth(tableLayoutMode, column);
                // A null width means the column already has the right width type, so no command
                // and no undo entry is created for it.
                if (width != null)
                {
                    ChangeTableGridColumnWidthCommandContext context = new ChangeTableGridColumnWidthCommandContext(this.Document, table, i, width);
                    DocumentCommands.ChangeTableGridColumnWidth.Execute(context);
                }
            }
        }

        /// <summary>
        /// Picks the new preferred width for a column under a layout mode, or returns null when the
        /// column already has it.
        /// </summary>
        private static TableWidthUnit GetColumnWidthForTableWidth(TableLayoutMode tableLayoutMode, TableGridColumn column)
        {
            switch (tableLayoutMode)
            {
                case TableLayoutMode.AutoFit:
                    // AutoFit: a column with no preferred width, or one that is not Auto, gets a
                    // new Auto width. For example, a column with a preferred Fixed width of 100
                    // becomes Auto, while a column already Auto returns null.
                    if (column.PreferredWidth == null || column.PreferredWidth.Type != TableWidthUnitType.Auto)
                    {
                        return new TableWidthUnit(TableWidthUnitType.Auto);
                    }
                    break;
                case TableLayoutMode.Fixed:
                    // Fixed: the new fixed width uses the column's current Width, not its
                    // preferred width. For example, a column with an Auto preferred width and a
                    // current Width of 120 becomes Fixed 120.
                    if (column.PreferredWidth == null || column.PreferredWidth.Type != TableWidthUnitType.Fixed)
                    {
                        return new TableWidthUnit(TableWidthUnitType.Fixed, column.Width);
                    }
                    break;
                default:
                    // Any mode other than AutoFit or Fixed throws. When called from
                    // ChangeTableLayoutMode, this happens inside the open undo scope.
                    throw new ArgumentException("Unsupported table layout mode.");
            }
            // Reached only through the break statements, when no change is needed.
            return null;
        }

        public void ChangeTableDefaultCellPadding(Padding padding)
        {
            // The selected tables are materialized once here and shared by the permission check
            // and the command context.
            IEnumerable<Table> selectedTables = this.Document.GetSelectedTables().ToList();
            if (!this.permissionChecker.HasEditingPermissionsForTables(selectedTables))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TableDefaultCellPaddingCommand_Name")))
            {
                ChangeTableStylePropertyCommandContext<Padding> context = new ChangeTableStylePropertyCommandContext<Padding>(
                    this.Document, padding, selectedTables);
                DocumentCommands.ChangeTableDefaultCellPadding.Execute(context);
            }
        }

        public void ChangeTableFlowDirection(FlowDirection flowDirection)
        {
            // The same table sequence is given to both the permission check and the command
            // context. The methods below follow this same pattern for other table properties.
            IEnumerable<Table> selectedTables = this.Document.GetSelectedTables();
            if (!this.permissionChecker.HasEditingPermissionsForTables(selectedTables))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeTableFlowDirectionCommand_Name")))
            {
                ChangeTableStylePropertyCommandContext<FlowDirection> context = new ChangeTableStylePropertyCommandContext<FlowDirection>(
                    this.Document, flowDirection, selectedTables);
                DocumentCommands.ChangeTableFlowDirection.Execute(context);
            }
        }

        /// <summary>
        /// Changes the indent of the selected table.
        /// </summary>
        public void ChangeTableIndent(double indent)
        {
            // Applies the indent to every selected table through a single command, so one undo
            // reverts all of them.
            IEnumerable<Table> selectedTables = this.Document.GetSelectedTables();
            if (!this.permissionChecker.HasEditingPermissionsForTables(selectedTables))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeTableIndentCommand_Name")))
            {
                ChangeTableStylePropertyCommandContext<double> context = new ChangeTableStylePropertyCommandContext<double>(
                    this.Document, indent, selectedTables);
                DocumentCommands.ChangeTableTableIndent.Execute(context);
            }
        }

        /// <summary>
        /// The alignment is stored on each selected table's style properties through the command
        /// context.
        /// </summary>
        public void ChangeTableHorizontalAlignment(RadHorizontalAlignment alignment)
        {
            IEnumerable<Table> selectedTables = this.Document.GetSelectedTables();
            if (!this.permissionChecker.HasEditingPermissionsForTables(selectedTables))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeTableHorizontalAlignment")))
            {
                ChangeTableStylePropertyCommandContext<RadHorizontalAlignment> context = new ChangeTableStylePropertyCommandContext<RadHorizontalAlignment>(
                    this.Document, alignment, selectedTables);
                DocumentCommands.ChangeTableHorizontalAlignment.Execute(context);
            }
        }

        /// <summary>
        /// The preferred width is passed as given, so its unit type is whatever the caller chose.
        /// </summary>
        public void ChangeTablePreferredWidth(TableWidthUnit tableWidth)
        {
            IEnumerable<Table> selectedTables = this.Document.GetSelectedTables();
            if (!this.permissionChecker.HasEditingPermissionsForTables(selectedTables))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeTablePreferredWidthCommand_Name")))
            {
                ChangeTableStylePropertyCommandContext<TableWidthUnit> context = new ChangeTableStylePropertyCommandContext<TableWidthUnit>(
                    this.Document, tableWidth, selectedTables);
                DocumentCommands.ChangeTablePreferredWidth.Execute(context);
            }
        }

        /// <summary>
        /// One TableBorders value is applied to every selected table.
        /// </summary>
        public void ChangeTableBorders(TableBorders tableBorders)
        {
            IEnumerable<Table> selectedTables = this.Document.GetSelectedTables();
            if (!this.permissionChecker.HasEditingPermissionsForTables(selectedTables))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeTableBordersCommand_Name")))
            {
                ChangeTableStylePropertyCommandContext<TableBorders> context = new ChangeTableStylePropertyCommandContext<TableBorders>(
                    this.Document, tableBorders, selectedTables);
                DocumentCommands.ChangeTableBorders.Execute(context);
            }
        }

        /// <summary>
        /// The spacing value is applied to all selected tables in one command.
        /// </summary>
        public void ChangeTableCellSpacing(double cellSpacing)
        {
            IEnumerable<Table> selectedTables = this.Document.GetSelectedTables();
            if (!this.permissionChecker.HasEditingPermissionsForTables(selectedTables))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TableCellSpacingCommand_Name")))
            {
                ChangeTableStylePropertyCommandContext<double> context = new ChangeTableStylePropertyCommandContext<double>(
                    this.Document, cellSpacing, selectedTables);
                DocumentCommands.ChangeTableCellSpacing.Execute(context);
            }
        }

        public void ChangeTableLook(TableLook tableLook)
        {
            IEnumerable<Table> selectedTables = this.Document.GetSelectedTables();
            if (!this.permissionChecker.HasEditingPermissionsForTables(selectedTables))
            {
                return;
            }

            // The scope is not kept in a variable; the using statement still disposes it, which
            // closes the undo group after the command runs.
            using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TablePropertiesCompositeCommand_Name")))
            {
                ChangeTableStylePropertyCommandContext<TableLook> context = new ChangeTableStylePropertyCommandContext<TableLook>(
                    this.Document, tableLook, selectedTables);
                DocumentCommands.ChangeTableTableLook.Execute(context);
            }
        }

        /// <summary>
        /// Works on one given row instead of the selection, and checks permission against that
        /// row's parent table.
        /// </summary>
        public void ChangeTableRowHeight(TableRow tableRow, double height)
        {
            // The check uses tableRow.Table, so the row must belong to a table when this is
            // called.
            if (!this.permissionChecker.HasEditingPermissionsForTable(tableRow.Table))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeTableRowHeightCommand_Name")))
            {
                ChangeTableRowStylePropertyCommandContext<double> context = new ChangeTableRowStylePropertyCommandContext<double>(this.Document, height, Enumerable.Repeat(tableRow, 1));
                DocumentCommands.ChangeTableRowHeight.Execute(context);
            }
        }

        public void ChangeTableCellBackground(Color color)
        {
            // The selected cells are materialized once, so the permission check and the command
            // context see the same list.
            List<TableCell> selectedTableCells = this.Document.GetSelectedTableCells().ToList();
            if (!this.permissionChecker.HasEditingPermissionsForTableCells(selectedTableCells))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TableCellBackgroundCommand_Name")))
            {
                ChangeTableCellStylePropertyCommandContext<Color> context = new ChangeTableCellStylePropertyCommandContext<Color>(
                    this.Document, color, selectedTableCells);
                DocumentCommands.ChangeTableCellBackground.Execute(context);
            }
        }

        /// <summary>
        /// Builds a TableCellBorders from the single border and delegates, so permission and undo
        /// handling stay in the overload below.
        /// </summary>
        public void ChangeTableCellBorders(Border border)
        {
            this.ChangeTableCellBorders(new TableCellBorders(border));
        }

        /// <summary>
        /// Applies one TableCellBorders value to every selected cell through one command.
        /// </summary>
        public void ChangeTableCellBorders(TableCellBorders tableCellBorders)
        {
            List<TableCell> selectedTableCells = this.Document.GetSelectedTableCells().ToList();
            if (!this.permissionChecker.HasEditingPermissionsForTableCells(selectedTableCells))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TableCellBordersCommand_Name")))
            {
                ChangeTableCellStylePropertyCommandContext<TableCellBorders> context = new ChangeTableCellStylePropertyCommandContext<TableCellBorders>(
                    this.Document, tableCellBorders, selectedTableCells);
                DocumentCommands.ChangeTableCellBorders.Execute(context);
            }
        }

        /// <summary>
        /// Vertical and then horizontal alignment are applied inside one undo group, so a single
        /// undo reverts both for all selected cells.
        /// </summary>
        public void ChangeTableCellContentAlignment(RadTextAlignment textAlignment, RadVerticalAlignment verticalAlignment)
        {
            IEnumerable<TableCell> selectedTableCells = this.Document.GetSelectedTableCells().ToList();
            if (!this.permissionChecker.HasEditingPermissionsForTableCells(selectedTableCells))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TableCellContentAlignmentCommand_Name")))
            {
                // Both helpers receive the same snapshot of cells taken before any change.
                this.ExecuteChangeTableVerticalContentAlignemntCommands(verticalAlignment, selectedTableCells);
                this.ExecuteChangeTableHorizontalContentAlignmentCommands(textAlignment, selectedTableCells);
            }
        }

        /// <summary>
        /// Uses the same undo display name as the combined alignment method, but changes only the
        /// vertical alignment.
        /// </summary>
        public void ChangeTableCellVerticalContentAlignment(RadVerticalAlignment verticalAlignment)
        {
            IEnumerable<TableCell> selectedTableCells = this.Document.GetSelectedTableCells().ToList();
            if (!this.permissionChecker.HasEditingPermissionsForTableCells(selectedTableCells))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TableCellContentAlignmentCommand_Name")))
            {
                this.ExecuteChangeTableVerticalContentAlignemntCommands(verticalAlignment, selectedTableCells);
            }
        }

        /// <summary>
        /// Changes only the horizontal text alignment of the selected cells, under the same undo
        /// display name.
        /// </summary>
        public void ChangeTableCellHorizontalContentAlignment(RadTextAlignment textAlignment)
        {
            IEnumerable<TableCell> selectedTableCells = this.Document.GetSelectedTableCells().ToList();
            if (!this.permissionChecker.HasEditingPermissionsForTableCells(selectedTableCells))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TableCellContentAlignmentCommand_Name")))
            {
                this.ExecuteChangeTableHorizontalContentAlignmentCommands(textAlignment, selectedTableCells);
            }
        }

        #endregion
        #endregion
    }
}
