/*
 * Commands for paragraph formatting, list membership, tab stops, span styles and list indents,
 * each with its own way of undoing. The property commands reuse the getter and setter scheme of
 * ChangeParagraphStylePropertyCommand, so undo writes back each paragraph's own earlier value. The
 * list and tab stop commands derive from SnapshotUndoableCommandBase and implement only
 * ChangeDocument. SaveParagraphStyleCommand changes nothing; it keeps property copies that its
 * undo writes back. The list indent command undoes by applying the negated amount. Contexts that
 * take paragraphs fall back to the selected ones when given null.
 */
namespace Telerik.WinForms.Documents.Commands.Styles.Paragraphs
{
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.Styles;

    internal class ChangeParagraphStyleNameCommandContext : ChangeParagraphStylePropertyCommandContext<string>
    {
        public ChangeParagraphStyleNameCommandContext(RadDocument document, string styleName)
            : base(document, styleName)
        {
        }
    }

    /// <summary>Gives the selected paragraphs a style (null: no explicit style).</summary>
    internal class ChangeParagraphStyleNameCommand : ChangeParagraphStylePropertyCommand<string>
    {
        /// <summary>
        /// With no property definition, nothing is cleared. Every change, a null name included,
        /// goes through the StyleName setter, and undo sets the old name back the same way.
        /// </summary>
        public ChangeParagraphStyleNameCommand()
            : base(null, p => p.StyleName, (p, v) => p.StyleName = v)
        {
        }
    }

    internal class ChangeParagraphListLevelCommand : ChangeParagraphStylePropertyCommand<int>
    {
        /// <summary>
        /// Each selected paragraph gets the same level, and undo restores each paragraph's own
        /// previous level.
        /// </summary>
        public ChangeParagraphListLevelCommand()
            : base(Paragraph.ListLevelProperty, p => p.ListLevel, (p, v) => p.ListLevel = v)
        {
        }
    }

    /// <summary>Takes the paragraphs' own left indent away, so the list or style indent shows.</summary>
    internal class ClearParagraphLeftIndentPropertyCommand : ChangeParagraphStylePropertyCommand<double>
    {
        public ClearParagraphLeftIndentPropertyCommand()
            : base(Paragraph.LeftIndentProperty, p => p.LeftIndent, (p, v) => p.ClearValue(Paragraph.LeftIndentProperty))
        {
        }
    }

    /// <summary>Clears the paragraphs' own paragraph properties (a non-null value replaces them: undo).</summary>
    internal class ClearParagraphFormattingCommand : ChangeParagraphStylePropertyCommand<ParagraphProperties>
    {
        public ClearParagraphFormattingCommand()
            : base(null, CopyOf, Apply)
        {
        }

        /// <summary>
        /// Returns a separate copy because Apply later clears the paragraph's own
        /// ParagraphProperties object in place; a plain reference to that object would lose the
        /// recorded values.
        /// </summary>
        private static ParagraphProperties CopyOf(Paragraph paragraph)
        {
            ParagraphProperties copy = new ParagraphProperties();
            copy.CopyPropertiesFrom(paragraph.ParagraphProperties);
            return copy;
        }

        /// <summary>
        /// With no definition, execution reaches this with the context's value, which is null when
        /// asked to clear. Undo reaches it with the non-null copies made by CopyOf.
        /// </summary>
        private static void Apply(Paragraph paragraph, ParagraphProperties properties)
        {
            if (properties == null)
            {
                // The list id and level are read before the clear and written back after it, so a
                // paragraph in a list stays in the same list at the same level.
                int listId = paragraph.ListId;
                int listLevel = paragraph.ListLevel;
                paragraph.ParagraphProperties.ClearProperties();
                paragraph.ListId = listId;
                paragraph.ListLevel = listLevel;
            }
            else
            {
                // The properties are copied into the paragraph's existing ParagraphProperties
                // object rather than replacing that object.
                paragraph.ParagraphProperties.CopyPropertiesFrom(properties);
            }
        }
    }

    internal class ChangeParagraphListStyleCommandContext : SnapshotCommandContext
    {
        public ChangeParagraphListStyleCommandContext(RadDocument document, Telerik.WinForms.Documents.Model.ListStyle listStyle, IEnumerable<Paragraph> paragraphs)
            : base(document)
        {
            this.ListStyle = listStyle;
            this.Paragraphs = paragraphs;
        }

        public Telerik.WinForms.Documents.Model.ListStyle ListStyle { get; private set; }

        /// <summary>The paragraphs to change; null: the selected ones (the caret's).</summary>
        public IEnumerable<Paragraph> Paragraphs { get; private set; }
    }

    /// <summary>
    /// Puts the paragraphs into one new list of the style (each keeps its level), or, with no
    /// style, takes them out of their lists.
    /// </summary>
    internal class ChangeParagraphListStyleCommand : SnapshotUndoableCommandBase<ChangeParagraphListStyleCommandContext>
    {
        protected override void ChangeDocument(ChangeParagraphListStyleCommandContext context)
        {
            RadDocument document = context.Document;
            // The paragraphs are fixed in a list before any of them is moved between lists.
            List<Paragraph> paragraphs = (context.Paragraphs ?? CommandHelper.GetSelectedParagraphs(document)).ToList();
            if (context.ListStyle == null)
            {
                // Only paragraphs in a list are touched. Each is removed from its list when the
                // list manager still finds that list, and its ListId is set to -1 either way.
                foreach (Paragraph paragraph in paragraphs.Where(p => p.IsInList))
                {
                    Telerik.WinForms.Documents.Lists.DocumentList list = document.ListManager.GetDocumentListById(paragraph.ListId);
                    if (list != null)
                    {
                        list.RemoveParagraph(paragraph);
                    }

                    paragraph.ListId = -1;
                }

                return;
            }

            // One new list, made from a copy of the given style, is shared by all the paragraphs.
            Telerik.WinForms.Documents.Lists.DocumentList newList = new Telerik.WinForms.Documents.Lists.DocumentList(new Telerik.WinForms.Documents.Model.ListStyle(context.ListStyle), document);
            foreach (Paragraph paragraph in paragraphs)
            {
                // A paragraph already in a list keeps its level, and one outside any list starts
                // at level 0. For example, levels 0, 2 and no list become 0, 2 and 0 in the new
                // list.
                int level = paragraph.IsInList ? paragraph.ListLevel : 0;
                Telerik.WinForms.Documents.Lists.DocumentList oldList = paragraph.IsInList ? document.ListManager.GetDocumentListById(paragraph.ListId) : null;
                if (oldList != null)
                {
                    // The paragraph is taken out of its old list first, when that list is found.
                    oldList.RemoveParagraph(paragraph);
                }

                newList.AddParagraph(paragraph, level);
                newList.AddParagraphInternal(paragraph, level);
            }
        }
    }

    internal class SaveParagraphStyleCommandContext : DocumentCommandContextBase
    {
        public SaveParagraphStyleCommandContext(RadDocument document, bool includeSelection)
            : base(document)
        {
            this.IncludeSelection = includeSelection;
        }

        /// <summary>True: the paragraphs of the selection; false: the caret's paragraph.</summary>
        public bool IncludeSelection { get; private set; }

        /// <summary>
        /// Property copies of paragraphs, keyed by the index of each paragraph's first layout box.
        /// Filled before execution and read by undo.
        /// </summary>
        internal Dictionary<HierarchicalIndex, Paragraph> SavedParagraphs { get; set; }
    }

    /// <summary>
    /// Keeps the formatting of the paragraphs an insert or delete is about to change (joining
    /// paragraphs, splitting one); it changes nothing itself, and its undo, run after the undo of
    /// that edit, gives them their formatting back.
    /// </summary>
    internal class SaveParagraphStyleCommand : UndoableDocumentCommandBase<SaveParagraphStyleCommandContext>
    {
        protected override void PreserveStateBeforeExecute(SaveParagraphStyleCommandContext context)
        {
            // With IncludeSelection false, only the caret's paragraph is taken. If the caret has
            // no paragraph box, the sequence is empty and nothing is saved.
            IEnumerable<Paragraph> paragraphs = context.IncludeSelection
                ? CommandHelper.GetSelectedParagraphs(context.Document)
                : Enumerable.Repeat(context.Document.CaretPosition.GetCurrentParagraphBox(), 1).Where(b => b != null).Select(b => b.AssociatedParagraph);
            context.SavedParagraphs = new Dictionary<HierarchicalIndex, Paragraph>();
            foreach (Paragraph paragraph in paragraphs)
            {
                // A fresh paragraph receives the properties through CopyPropertiesFrom, and no
                // inlines are added to it.
                Paragraph copy = new Paragraph();
                copy.CopyPropertiesFrom(paragraph);
                context.SavedParagraphs[HierarchicalIndex.GetHierarchicalIndexByBox(paragraph.FirstLayoutBox)] = copy;
            }
        }

        /// <summary>
        /// There is nothing to do here; the saved state is used only by undo.
        /// </summary>
        protected override void ExecuteOverride(SaveParagraphStyleCommandContext context)
        {
        }

        protected override void UndoOverride(SaveParagraphStyleCommandContext context)
        {
            context.Document.BeginStructureChange();
            foreach (KeyValuePair<HierarchicalIndex, Paragraph> saved in context.SavedParagraphs)
            {
                // Indexes are resolved in the document after the other edit's undo has run, and a
                // paragraph that is no longer found is skipped.
                Paragraph paragraph = saved.Key.GetElement<Paragraph>(context.Document);
                if (paragraph != null)
                {
                    // The current list id is kept across the copy, so undo restores formatting
                    // without moving the paragraph back into the list it had when saved.
                    int listId = paragraph.ListId;
                    paragraph.CopyPropertiesFrom(saved.Value);
                    paragraph.ListId = listId;
                }
            }

            context.Document.EndStructureChange(true);
        }
    }
}

namespace Telerik.WinForms.Documents.Commands.Styles.Paragraphs.TabStops
{
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Model;

    internal class ChangeParagraphTabStopsCommandContext : SnapshotCommandContext
    {
        public ChangeParagraphTabStopsCommandContext(RadDocument document, IEnumerable<TabStop> tabStops)
            : this(document, tabStops, null)
        {
        }

        public ChangeParagraphTabStopsCommandContext(RadDocument document, IEnumerable<TabStop> tabStops, IEnumerable<Paragraph> paragraphs)
            : base(document)
        {
            // The tab stops are copied into a list at construction, so later changes to the
            // caller's sequence do not reach the command. Null stays null, as used by the clear
            // command, which never reads them.
            this.TabStops = tabStops == null ? null : tabStops.ToList();
            this.Paragraphs = paragraphs;
        }

        public IList<TabStop> TabStops { get; private set; }

        public IEnumerable<Paragraph> GetParagraphs()
        {
            // Given paragraphs take precedence; otherwise the selected ones are read at call time.
            // ToList fixes them before any paragraph is changed.
            return (this.Paragraphs ?? CommandHelper.GetSelectedParagraphs(this.Document)).ToList();
        }

        private IEnumerable<Paragraph> Paragraphs { get; set; }
    }

    /// <summary>Adds copies of the tab stops to each paragraph's own tab stops (one at a position replaces the old one).</summary>
    internal class AddParagraphTabStopRangeCommand : SnapshotUndoableCommandBase<ChangeParagraphTabStopsCommandContext>
    {
        protected override void ChangeDocument(ChangeParagraphTabStopsCommandContext context)
        {
            foreach (Paragraph paragraph in context.GetParagraphs())
            {
                // A new collection is built from the paragraph's tab stops and assigned back as a
                // whole, rather than being edited in place.
                TabStopCollection tabStops = new TabStopCollection(paragraph.TabStops);
                foreach (TabStop tabStop in context.TabStops)
                {
                    // Any stop at the same position is removed first, and ToList snapshots the
                    // matches so the collection is not changed while it is enumerated. Own stops
                    // at 36 and 72 plus given stops at 72 and 108 give 36, the new 72 and 108.
                    foreach (TabStop existing in tabStops.Where(t => t.Position == tabStop.Position).ToList())
                    {
                        tabStops.Remove(existing);
                    }

                    // A clone is added, so the paragraph gets its own copy rather than the
                    // context's object.
                    tabStops.Add(tabStop.Clone());
                }

                paragraph.TabStops = tabStops;
            }
        }
    }

    /// <summary>Removes the tab stops equal to the given ones from each paragraph's own tab stops.</summary>
    internal class RemoveParagraphTabStopsCommand : SnapshotUndoableCommandBase<ChangeParagraphTabStopsCommandContext>
    {
        protected override void ChangeDocument(ChangeParagraphTabStopsCommandContext context)
        {
            foreach (Paragraph paragraph in context.GetParagraphs())
            {
                TabStopCollection tabStops = new TabStopCollection(paragraph.TabStops);
                foreach (TabStop tabStop in context.TabStops)
                {
                    // Each given stop is passed to the collection's Remove, and stops that were
                    // not given remain.
                    tabStops.Remove(tabStop);
                }

                paragraph.TabStops = tabStops;
            }
        }
    }

    /// <summary>Removes all of each paragraph's own tab stops.</summary>
    internal class ClearParagraphTabStopsCommand : SnapshotUndoableCommandBase<ChangeParagraphTabStopsCommandContext>
    {
        protected override void ChangeDocument(ChangeParagraphTabStopsCommandContext context)
        {
            foreach (Paragraph paragraph in context.GetParagraphs())
            {
                // An empty collection replaces the paragraph's own stops; the context's tab stops
                // are not used.
                paragraph.TabStops = new TabStopCollection();
            }
        }
    }
}

namespace Telerik.WinForms.Documents.Commands.Styles.Spans
{
    using Telerik.WinForms.Documents.Model.Styles;

    /// <summary>Gives the selected spans the properties of a style definition.</summary>
    internal class ApplySpanStyleCommand : ChangeSpanStylePropertyCommand<StyleDefinition>
    {
        public ApplySpanStyleCommand()
            : base((s, v) => s.CopyPropertiesFromStyle(v))
        {
        }
    }
}

namespace Telerik.WinForms.Documents.Commands.DocumentLists
{
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Model;

    internal class IncreaseDocumentListLeftIndentCommandContext : DocumentCommandContextBase
    {
        public IncreaseDocumentListLeftIndentCommandContext(RadDocument document, int listId, double value)
            : base(document)
        {
            this.ListId = listId;
            this.Value = value;
        }

        public int ListId { get; private set; }
        public double Value { get; private set; }
        /// <summary>
        /// Set by execution to record whether the indent actually changed. Undo acts only when it
        /// is true.
        /// </summary>
        internal bool WasChanged { get; set; }
    }

    /// <summary>Moves every level of a list by the value (not when a level would go left of the margin).</summary>
    internal class IncreaseDocumentListLeftIndentCommand : UndoableDocumentCommandBase<IncreaseDocumentListLeftIndentCommandContext>
    {
        /// <summary>
        /// Nothing is saved because undo applies the negated amount instead of restoring a copy.
        /// </summary>
        protected override void PreserveStateBeforeExecute(IncreaseDocumentListLeftIndentCommandContext context)
        {
        }

        protected override void ExecuteOverride(IncreaseDocumentListLeftIndentCommandContext context)
        {
            Telerik.WinForms.Documents.Lists.DocumentList list = context.Document.ListManager.GetDocumentListById(context.ListId);
            // The list must exist and accept the amount. Otherwise nothing changes and WasChanged
            // is false, so the later undo does nothing either.
            context.WasChanged = list != null && list.CanUpdateLeftIndent(context.Value);
            if (context.WasChanged)
            {
                context.Document.BeginStructureChange();
                list.IncreaseLeftIndent(context.Value);
                context.Document.EndStructureChange(true);
            }
        }

        protected override void UndoOverride(IncreaseDocumentListLeftIndentCommandContext context)
        {
            Telerik.WinForms.Documents.Lists.DocumentList list = context.Document.ListManager.GetDocumentListById(context.ListId);
            if (context.WasChanged && list != null)
            {
                context.Document.BeginStructureChange();
                // Applying the negated amount undoes execution: an increase of 24 is undone with
                // an increase of -24.
                list.IncreaseLeftIndent(-context.Value);
                context.Document.EndStructureChange(true);
            }
        }
    }
}
