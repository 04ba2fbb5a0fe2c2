/*
 * Undoable document commands for header and footer content and linking, a table grid column's
 * preferred width, table cell borders, header watermarks and caption label definitions. Each
 * command follows one pattern: PreserveStateBeforeExecute records the current value in the
 * context, then ExecuteOverride and UndoOverride both call one private Set with either the new
 * value or the recorded one. All but the caption command wrap the change in BeginStructureChange
 * and EndStructureChange(true), and header or footer changes then call HeadersFootersChanged.
 * Contexts hold positions rather than element references, either a section's child index or a
 * hierarchical index, and resolve the element against the document each time it is needed.
 */
namespace Telerik.WinForms.Documents.Commands.HeadersFooters
{
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// Holds the target section by its position among the document's sections, not by reference,
    /// together with the header or footer kind and the replacement object; the same context type
    /// serves headers and footers through T.
    /// </summary>
    internal class ChangeSectionHeaderFooterCommandContext<T> : DocumentCommandContextBase
        where T : HeaderFooterBase
    {
        public ChangeSectionHeaderFooterCommandContext(RadDocument document, Section section, HeaderFooterType type, T headerFooter)
            : base(document)
        {
            // The index is read once, at construction, and GetSection looks the section up again
            // by this number, so the command acts on whichever section sits at that position when
            // it runs or is undone.
            this.SectionIndex = section.ChildIndex;
            this.Type = type;
            this.HeaderFooter = headerFooter;
        }

        public int SectionIndex { get; private set; }
        public HeaderFooterType Type { get; private set; }
        public T HeaderFooter { get; private set; }
        /// <summary>
        /// Filled by PreserveStateBeforeExecute with the object that was in place before the
        /// change; undo hands it back to the section's setter.
        /// </summary>
        internal T OldHeaderFooter { get; set; }

        public Section GetSection()
        {
            // ToArray materializes the sections so they can be indexed; for a document with three
            // sections and SectionIndex 1 this returns the second one.
            return this.Document.Sections.ToArray()[this.SectionIndex];
        }
    }

    /// <summary>Replaces a section's header of one kind (first page, odd/default, even); undo puts the old one back.</summary>
    internal class ChangeSectionHeaderCommand : UndoableDocumentCommandBase<ChangeSectionHeaderFooterCommandContext<Header>>
    {
        protected override void PreserveStateBeforeExecute(ChangeSectionHeaderFooterCommandContext<Header> context)
        {
            // Runs before execution, so the recorded header is the one the section had for this
            // kind before HeaderFooter replaced it.
            context.OldHeaderFooter = context.GetSection().GetHeaderByType(context.Type);
        }

        protected override void ExecuteOverride(ChangeSectionHeaderFooterCommandContext<Header> context)
        {
            Set(context, context.HeaderFooter);
        }

        protected override void UndoOverride(ChangeSectionHeaderFooterCommandContext<Header> context)
        {
            Set(context, context.OldHeaderFooter);
        }

        /// <summary>
        /// Shared by execute and undo; the structure change is closed before HeadersFootersChanged
        /// is called, so the notification comes after the section already holds the header being
        /// set.
        /// </summary>
        private static void Set(ChangeSectionHeaderFooterCommandContext<Header> context, Header header)
        {
            context.Document.BeginStructureChange();
            context.GetSection().SetHeaderByType(context.Type, header);
            context.Document.EndStructureChange(true);
            context.Document.HeadersFootersChanged();
        }
    }

    /// <summary>Replaces a section's footer of one kind; undo puts the old one back.</summary>
    internal class ChangeSectionFooterCommand : UndoableDocumentCommandBase<ChangeSectionHeaderFooterCommandContext<Footer>>
    {
        protected override void PreserveStateBeforeExecute(ChangeSectionHeaderFooterCommandContext<Footer> context)
        {
            // Mirrors the header command, reading the footer of the same kind through
            // GetFooterByType.
            context.OldHeaderFooter = context.GetSection().GetFooterByType(context.Type);
        }

        protected override void ExecuteOverride(ChangeSectionHeaderFooterCommandContext<Footer> context)
        {
            Set(context, context.HeaderFooter);
        }

        protected override void UndoOverride(ChangeSectionHeaderFooterCommandContext<Footer> context)
        {
            Set(context, context.OldHeaderFooter);
        }

        private static void Set(ChangeSectionHeaderFooterCommandContext<Footer> context, Footer footer)
        {
            context.Document.BeginStructureChange();
            context.GetSection().SetFooterByType(context.Type, footer);
            context.Document.EndStructureChange(true);
            context.Document.HeadersFootersChanged();
        }
    }

    /// <summary>
    /// Same position-based section lookup as the header and footer context, but it carries the
    /// requested linked state instead of a replacement object; T only tells header use from footer
    /// use and is not read in the body.
    /// </summary>
    internal class ChangeSectionHeaderFooterLinkToPreviousCommandContext<T> : DocumentCommandContextBase
        where T : HeaderFooterBase
    {
        public ChangeSectionHeaderFooterLinkToPreviousCommandContext(RadDocument document, Section section, HeaderFooterType type, bool linkToPrevious)
            : base(document)
        {
            this.SectionIndex = section.ChildIndex;
            this.Type = type;
            this.LinkToPrevious = linkToPrevious;
        }

        public int SectionIndex { get; private set; }
        public HeaderFooterType Type { get; private set; }
        public bool LinkToPrevious { get; private set; }
        /// <summary>
        /// The linked state before execution, so undo brings back either the link or the section's
        /// own header or footer.
        /// </summary>
        internal bool OldLinkToPrevious { get; set; }

        public Section GetSection()
        {
            return this.Document.Sections.ToArray()[this.SectionIndex];
        }
    }

    /// <summary>Makes a section's header of one kind follow the previous section's (linked) or be its own.</summary>
    internal class ChangeSectionHeaderLinkToPreviousCommand : UndoableDocumentCommandBase<ChangeSectionHeaderFooterLinkToPreviousCommandContext<Header>>
    {
        protected override void PreserveStateBeforeExecute(ChangeSectionHeaderFooterLinkToPreviousCommandContext<Header> context)
        {
            context.OldLinkToPrevious = context.GetSection().IsHeaderLinkedToPrevious(context.Type);
        }

        protected override void ExecuteOverride(ChangeSectionHeaderFooterLinkToPreviousCommandContext<Header> context)
        {
            Set(context, context.LinkToPrevious);
        }

        protected override void UndoOverride(ChangeSectionHeaderFooterLinkToPreviousCommandContext<Header> context)
        {
            Set(context, context.OldLinkToPrevious);
        }

        /// <summary>
        /// The flag picks between linking and unlinking; undoing a change that linked a previously
        /// unlinked header passes false and so calls UnlinkHeaderFromPrevious.
        /// </summary>
        private static void Set(ChangeSectionHeaderFooterLinkToPreviousCommandContext<Header> context, bool link)
        {
            context.Document.BeginStructureChange();
            if (link)
            {
                context.GetSection().LinkHeaderToPrevious(context.Type);
            }
            else
            {
                context.GetSection().UnlinkHeaderFromPrevious(context.Type);
            }

            context.Document.EndStructureChange(true);
            context.Document.HeadersFootersChanged();
        }
    }

    /// <summary>Makes a section's footer of one kind follow the previous section's (linked) or be its own.</summary>
    internal class ChangeSectionFooterLinkToPreviousCommand : UndoableDocumentCommandBase<ChangeSectionHeaderFooterLinkToPreviousCommandContext<Footer>>
    {
        protected override void PreserveStateBeforeExecute(ChangeSectionHeaderFooterLinkToPreviousCommandContext<Footer> context)
        {
            context.OldLinkToPrevious = context.GetSection().IsFooterLinkedToPrevious(context.Type);
        }

        protected override void ExecuteOverride(ChangeSectionHeaderFooterLinkToPreviousCommandContext<Footer> context)
        {
            Set(context, context.LinkToPrevious);
        }

        protected override void UndoOverride(ChangeSectionHeaderFooterLinkToPreviousCommandContext<Footer> context)
        {
            Set(context, context.OldLinkToPrevious);
        }

        /// <summary>
        /// Same choice as the header version, applied to the footer of the given kind.
        /// </summary>
        private static void Set(ChangeSectionHeaderFooterLinkToPreviousCommandContext<Footer> context, bool link)
        {
            context.Document.BeginStructureChange();
            if (link)
            {
                context.GetSection().LinkFooterToPrevious(context.Type);
            }
            else
            {
                context.GetSection().UnlinkFooterFromPrevious(context.Type);
            }

            context.Document.EndStructureChange(true);
            context.Document.HeadersFootersChanged();
        }
    }
}

namespace Telerik.WinForms.Documents.Commands.Styles.Tables
{
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// Takes a live Table at construction but keeps it only until the first execution; from then on
    /// the table is known only through TableIndex.
    /// </summary>
    internal class ChangeTableGridColumnWidthCommandContext : DocumentCommandContextBase
    {
        private Table table;

        public ChangeTableGridColumnWidthCommandContext(RadDocument document, Table table, int gridColumnIndex, TableWidthUnit width)
            : base(document)
        {
            this.table = table;
            this.GridColumnIndex = gridColumnIndex;
            this.Width = width;
        }

        public int GridColumnIndex { get; private set; }
        public TableWidthUnit Width { get; private set; }
        public HierarchicalIndex TableIndex { get; private set; }
        internal TableWidthUnit OldWidth { get; set; }

        protected override void InitializeContextBeforeFirstExecute()
        {
            // The index is computed from the table's first layout box, so the table must have a
            // layout box at the first execution; the reference is then dropped, and later
            // executions and undos resolve the table through the index against the current
            // document.
            this.TableIndex = HierarchicalIndex.GetHierarchicalIndexByBox(this.table.FirstLayoutBox);
            this.table = null;
        }
    }

    /// <summary>Sets the preferred width of one grid column of a table.</summary>
    internal class ChangeTableGridColumnWidthCommand : UndoableDocumentCommandBase<ChangeTableGridColumnWidthCommandContext>
    {
        protected override void PreserveStateBeforeExecute(ChangeTableGridColumnWidthCommandContext context)
        {
            // Reads the width through the same GetColumn that Set uses, so the old value comes
            // from the very grid column the change will write.
            context.OldWidth = GetColumn(context).PreferredWidth;
        }

        protected override void ExecuteOverride(ChangeTableGridColumnWidthCommandContext context)
        {
            Set(context, context.Width);
        }

        protected override void UndoOverride(ChangeTableGridColumnWidthCommandContext context)
        {
            Set(context, context.OldWidth);
        }

        private static TableGridColumn GetColumn(ChangeTableGridColumnWidthCommandContext context)
        {
            Table table = context.TableIndex.GetElement<Table>(context.Document);
            // Called before Columns is indexed, so Columns[GridColumnIndex] is read only after the
            // grid's column count has been made proper for the table.
            table.EnsureProperTableGridColumnsCount();
            return table.Grid.Columns[context.GridColumnIndex];
        }

        private static void Set(ChangeTableGridColumnWidthCommandContext context, TableWidthUnit width)
        {
            context.Document.BeginStructureChange();
            GetColumn(context).PreferredWidth = width;
            Table table = context.TableIndex.GetElement<Table>(context.Document);
            // Every layout box associated with the table is invalidated after the width changes,
            // so its layout is computed again with the new grid column width.
            foreach (LayoutBox box in table.GetAssociatedLayoutBoxes())
            {
                box.InvalidateLayoutAfterEdit();
            }

            context.Document.EndStructureChange(true);
        }
    }
}

namespace Telerik.WinForms.Documents.Commands.Styles.TableCells
{
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Model;

    internal class ClearSelectedTableCellsBordersCommandContext : DocumentCommandContextBase
    {
        public ClearSelectedTableCellsBordersCommandContext(RadDocument document, IEnumerable<TableCell> cells, Dictionary<HierarchicalIndex, TableCellBorders> newBorders)
            : base(document)
        {
            // ToList takes a snapshot of the given sequence; the command itself works only from
            // the index-keyed border dictionaries.
            this.Cells = cells.ToList();
            this.NewBorders = newBorders;
        }

        public IList<TableCell> Cells { get; private set; }

        /// <summary>The borders each cell gets, by the index of the cell.</summary>
        public Dictionary<HierarchicalIndex, TableCellBorders> NewBorders { get; private set; }

        /// <summary>
        /// Built from the keys of NewBorders, so undo restores exactly the cells that execute
        /// changed and no others.
        /// </summary>
        internal Dictionary<HierarchicalIndex, TableCellBorders> OldBorders { get; set; }
    }

    /// <summary>
    /// Takes away the borders between selected cells and the selection's outline (the context
    /// worked out which side of which cell keeps its border).
    /// </summary>
    internal class ClearSelectedTableCellsBordersCommand : UndoableDocumentCommandBase<ClearSelectedTableCellsBordersCommandContext>
    {
        protected override void PreserveStateBeforeExecute(ClearSelectedTableCellsBordersCommandContext context)
        {
            // Example: with NewBorders keyed by the indexes of two cells, OldBorders gets those
            // two indexes, each with that cell's current Borders value; cells outside NewBorders
            // are not recorded.
            context.OldBorders = context.NewBorders.Keys.ToDictionary(index => index, index => index.GetElement<TableCell>(context.Document).Borders);
        }

        protected override void ExecuteOverride(ClearSelectedTableCellsBordersCommandContext context)
        {
            Set(context, context.NewBorders);
        }

        protected override void UndoOverride(ClearSelectedTableCellsBordersCommandContext context)
        {
            Set(context, context.OldBorders);
        }

        private static void Set(ClearSelectedTableCellsBordersCommandContext context, Dictionary<HierarchicalIndex, TableCellBorders> borders)
        {
            context.Document.BeginStructureChange();
            foreach (KeyValuePair<HierarchicalIndex, TableCellBorders> item in borders)
            {
                TableCell cell = item.Key.GetElement<TableCell>(context.Document);
                // An index that no longer resolves to a cell is skipped instead of failing, and
                // the remaining cells are still set.
                if (cell != null)
                {
                    cell.Borders = item.Value;
                }
            }

            context.Document.EndStructureChange(true);
        }
    }
}

namespace Telerik.WinForms.Documents.Commands.Styles.Documents
{
    using System.Collections.Generic;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Model;

    internal class ChangeWatermarkCommandContext : DocumentCommandContextBase
    {
        public ChangeWatermarkCommandContext(RadDocument document, DocumentWatermarkSettings watermarkSettings)
            : base(document)
        {
            this.WatermarkSettings = watermarkSettings;
        }

        public DocumentWatermarkSettings WatermarkSettings { get; private set; }
        /// <summary>
        /// One entry per header in the order GetHeaders yields them; undo matches entries to
        /// headers by that position alone.
        /// </summary>
        internal List<DocumentWatermarkSettings> OldSettings { get; set; }
    }

    /// <summary>Gives every header of every section the watermark; undo gives each its old one.</summary>
    internal class ChangeWatermarkCommand : UndoableDocumentCommandBase<ChangeWatermarkCommandContext>
    {
        protected override void PreserveStateBeforeExecute(ChangeWatermarkCommandContext context)
        {
            // Example: two sections, the first with first-page and default headers and the second
            // with only a default header, give three entries in that order.
            context.OldSettings = new List<DocumentWatermarkSettings>();
            foreach (Header header in GetHeaders(context.Document))
            {
                context.OldSettings.Add(header.WatermarkSettings);
            }
        }

        protected override void ExecuteOverride(ChangeWatermarkCommandContext context)
        {
            context.Document.BeginStructureChange();
            foreach (Header header in GetHeaders(context.Document))
            {
                header.WatermarkSettings = context.WatermarkSettings;
            }

            context.Document.EndStructureChange(true);
            context.Document.HeadersFootersChanged();
        }

        protected override void UndoOverride(ChangeWatermarkCommandContext context)
        {
            context.Document.BeginStructureChange();
            int index = 0;
            foreach (Header header in GetHeaders(context.Document))
            {
                // Entries are handed out in order while any remain; headers past the recorded
                // count keep the settings they already have.
                if (index < context.OldSettings.Count)
                {
                    header.WatermarkSettings = context.OldSettings[index++];
                }
            }

            context.Document.EndStructureChange(true);
            context.Document.HeadersFootersChanged();
        }

        private static IEnumerable<Header> GetHeaders(RadDocument document)
        {
            foreach (Section section in document.Sections)
            {
                // Within each section the order is first-page, default, then even; a kind the
                // section lacks is null and skipped, so preserve and undo walk the same sequence
                // while the set of headers is unchanged.
                foreach (Header header in new[] { section.Headers.First, section.Headers.Default, section.Headers.Even })
                {
                    if (header != null)
                    {
                        yield return header;
                    }
                }
            }
        }
    }
}

namespace Telerik.WinForms.Documents.Commands
{
    using Telerik.WinForms.Documents.Model;

    internal class ChangeCaptionDefinitionCommandContext : DocumentCommandContextBase
    {
        public ChangeCaptionDefinitionCommandContext(RadDocument document, string label, CaptionDefinition captionDefinition)
            : base(document)
        {
            this.Label = label;
            this.CaptionDefinition = captionDefinition;
        }

        public string Label { get; private set; }

        /// <summary>The new definition of the label; null removes the label.</summary>
        public CaptionDefinition CaptionDefinition { get; private set; }
        /// <summary>
        /// Null when the label had no definition before execution, in which case undo removes the
        /// label.
        /// </summary>
        internal CaptionDefinition OldCaptionDefinition { get; set; }
    }

    /// <summary>Adds, changes or removes a caption label (Figure, Table ...) of the document.</summary>
    internal class ChangeCaptionDefinitionCommand : UndoableDocumentCommandBase<ChangeCaptionDefinitionCommandContext>
    {
        protected override void PreserveStateBeforeExecute(ChangeCaptionDefinitionCommandContext context)
        {
            CaptionDefinition old;
            // TryGetValue keeps a missing label from failing: adding a new label records null, so
            // undo takes it out again, while changing an existing label records its previous
            // definition.
            context.OldCaptionDefinition = context.Document.CaptionDefinitions.TryGetValue(context.Label, out old) ? old : null;
        }

        protected override void ExecuteOverride(ChangeCaptionDefinitionCommandContext context)
        {
            Set(context.Document, context.Label, context.CaptionDefinition);
        }

        protected override void UndoOverride(ChangeCaptionDefinitionCommandContext context)
        {
            Set(context.Document, context.Label, context.OldCaptionDefinition);
        }

        /// <summary>
        /// Both execute and undo go through this, so null on either side means removal and any
        /// other value is stored under the label, adding or overwriting it; only the definitions
        /// collection changes, with no structure change around it.
        /// </summary>
        private static void Set(RadDocument document, string label, CaptionDefinition definition)
        {
            if (definition == null)
            {
                document.CaptionDefinitions.Remove(label);
            }
            else
            {
                document.CaptionDefinitions[label] = definition;
            }
        }
    }
}
