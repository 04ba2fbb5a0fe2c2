/*
 * Connects a ruler to the rich text editor in both directions. From the caret or selection it
 * derives ruler data: page bounds, scale, margin and table separators, indents and tab stops. When
 * the ruler is dragged, it turns the new positions into commands on the active editor. Each Get
 * call rebuilds the separator lists, and dictionaries map table separators back to their TableCell
 * or TableRow and each TabStopInfo to its TabStop, so Set and tab-stop calls must follow the Get
 * call that produced their arguments. Editor, paragraph and table events go through two
 * DelayedExecution instances, one raising PageChanged when page bounds or scale differ from the
 * cached values and one raising SeparatorsChanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Collections;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class RadRichTextBoxRulerController : IDocumentRulerController
    {
        #region Members
        /// <summary>
        /// Delay value given to both DelayedExecution instances created in the constructor.
        /// </summary>
        private static readonly int DelayedExecution = 20;
        /// <summary>
        /// Height used for a footer whose Body is null; GetVerticalSeparators adds the footer
        /// bottom margin to it to place the top separator while an empty footer is edited.
        /// </summary>
        private static readonly int EmtpyFooterDefaultHeight = 35;

        /// <summary>
        /// Host editor; ActiveEditor may return its header or footer editor instead.
        /// </summary>
        private readonly WinForms.RichTextEditor.RadRichTextBox richTextBox;

        /// <summary>
        /// Both lists are cleared and refilled by their Get methods, and the same instances are
        /// returned to callers, so a later Get call replaces what an earlier caller holds.
        /// </summary>
        private List<SeparatorInfo> horizontalSeparators;
        private List<SeparatorInfo> verticalSeparators;

        /// <summary>
        /// Maps each column separator at a cell's trailing edge to that cell; the leading
        /// table-indent separator has no entry, which is how ChangeTableColumnWidth tells it apart.
        /// </summary>
        private Dictionary<SeparatorInfo, TableCell> horizontalMapping;
        /// <summary>
        /// Maps each table-row separator to its row for SetSeparatorOffset; the top and bottom
        /// margin separators have no entry.
        /// </summary>
        private Dictionary<SeparatorInfo, TableRow> verticalMapping;
        /// <summary>
        /// Maps each TabStopInfo yielded by GetTabStops to its source TabStop;
        /// ChangeTabStopPosition and RemoveTabStop look infos up here.
        /// </summary>
        private Dictionary<TabStopInfo, TabStop> tabStopMapping;

        /// <summary>
        /// Runs UpdatePageAndScaleFactor after layout updates.
        /// </summary>
        private DelayedExecution sizeDelayedExecution;
        /// <summary>
        /// Runs UpdateUI, which raises SeparatorsChanged, after editor, paragraph, tab-stop and
        /// table changes.
        /// </summary>
        private DelayedExecution rulerUIDelayedExecution;

        /// <summary>
        /// Last page rectangle and scale reported; UpdatePageAndScaleFactor raises PageChanged only
        /// when either differs from these.
        /// </summary>
        Rect tmpPage;
        Size tmpScale;
        /// <summary>
        /// Paragraph and table whose events are currently subscribed; the LayoutUpdated handler
        /// compares against them to move subscriptions when the caret moves.
        /// </summary>
        Paragraph tmpCurrentParagraph;
        Table tmpCurrentTable;
        #endregion

        #region Constructor
        public RadRichTextBoxRulerController(Telerik.WinForms.RichTextEditor.RadRichTextBox richTextBox)
        {
            this.richTextBox = richTextBox;
            this.horizontalSeparators = new List<SeparatorInfo>();
            this.verticalSeparators = new List<SeparatorInfo>();
            this.horizontalMapping = new Dictionary<SeparatorInfo, TableCell>();
            this.verticalMapping = new Dictionary<SeparatorInfo, TableRow>();
            this.tabStopMapping = new Dictionary<TabStopInfo, TabStop>();

            // Subscribes only when the editor already has a Document; otherwise the controller
            // receives no layout or editor-switch events.
            this.AttachEvents();

            this.sizeDelayedExecution = new DelayedExecution(UpdatePageAndScaleFactor, DelayedExecution);
            this.rulerUIDelayedExecution = new DelayedExecution(UpdateUI, DelayedExecution);
        } 
        #endregion

        #region Private properties
        /// <summary>
        /// Editor whose document holds the caret: the header/footer editor while in header/footer
        /// edit mode, otherwise the main editor. Paragraph, table and tab-stop commands go through
        /// it, while page-margin commands go through the main editor.
        /// </summary>
        RadRichTextBox ActiveEditor
        {
            get
            {
                if (this.richTextBox == null)
                {
                    return null;
                }

                if (this.richTextBox.IsInHeaderFooterEditMode)
                {
                    return this.richTextBox.ActiveEditor;
                }

                return this.richTextBox;
            }
        }
        #endregion
        #region Public Interface
        public event EventHandler<EventArgs> SeparatorsChanged;
        public event EventHandler<EventArgs> PageChanged;

        #endregion

        #region Methods

        /// <summary>
        /// True when the current paragraph's parent is a TableCell; false when there is no current
        /// paragraph.
        /// </summary>
        private bool IsCurrentPositionInsideTable()
        {
            Paragraph par = this.GetCurrentParagraph();
            if (par == null)
            {
                return false;
            }

            return par.Parent is TableCell;
        }

        /// <summary>
        /// Walks up the document tree from the current paragraph until it reaches a Section.
        /// </summary>
        private Section GetCurrentSection()
        {
            Paragraph par = this.GetCurrentParagraph();
            if (par == null)
            {
                return null;
            }
            DocumentElement elem = par.Parent;
            while (!(elem is Section))
            {
                elem = elem.Parent;
            }
            return elem as Section;
        }

        /// <summary>
        /// Same walk over the layout tree, starting from the parent of the paragraph's first layout
        /// box, so a paragraph split across pages yields the section box that holds its first part.
        /// </summary>
        private SectionLayoutBox GetCurrentSectionLayoutBox()
        {
            Paragraph par = this.GetCurrentParagraph();
            if (par == null)
            {
                return null;
            }
            LayoutBox box = par.FirstLayoutBox.Parent;
            while (!(box is SectionLayoutBox))
            {
                box = box.Parent;
            }
            return box as SectionLayoutBox;
        }

        /// <summary>
        /// Subscribes to layout updates and editor switches, then attaches the per-editor events to
        /// the main editor with no previous editor to detach.
        /// </summary>
        private void AttachEvents()
        {
            if (this.richTextBox != null && this.richTextBox.Document != null)
            {
                this.richTextBox.LayoutUpdated += new EventHandler(this.AssociatedRichTextBox_LayoutUpdated);
                this.richTextBox.ActiveDocumentEditorChanged += new EventHandler<ActiveDocumentEditorChangedEventArgs>(this.RichTextBox_ActiveDocumentEditorChanged);

                this.InitializeActiveEditor(null, this.richTextBox);
            }
        }

        private void DetachActiveEditorEvents(WinForms.RichTextEditor.RadRichTextBox richTextBox)
        {
            if (richTextBox != null && richTextBox.Document != null)
            {
                // Removing a newly created delegate works because delegate equality compares
                // target and method, not instance.
                richTextBox.CurrentParagraphStyleChanged -= new EventHandler(this.RichTextBox_Changed);
                richTextBox.DocumentLayoutModeChanged -= new EventHandler(this.RichTextBox_Changed);
            }
        }

        private void AttachActiveEditorEvents(WinForms.RichTextEditor.RadRichTextBox richTextBox)
        {
            if (richTextBox != null && richTextBox.Document != null)
            {
                richTextBox.CurrentParagraphStyleChanged += new EventHandler(this.RichTextBox_Changed);
                richTextBox.DocumentLayoutModeChanged += new EventHandler(this.RichTextBox_Changed);
            }
        }

        private void AttachCurrentParagraphEvents(Paragraph par)
        {
            if (par == null)
            {
                return;
            }

            // Lets tab-stop edits on the caret paragraph refresh the ruler; the LayoutUpdated
            // handler moves this subscription between paragraphs.
            par.TabStopsChanged += new EventHandler(this.TabStops_Changed);
        }

        private void DeattachCurrentParagraphEvents(Paragraph par)
        {
            if (par == null)
            {
                return;
            }

            par.TabStopsChanged -= new EventHandler(this.TabStops_Changed);
        }

        private void AttachCurrentTableEvents(Table table)
        {
            if (table == null)
            {
                return;
            }

            // Lets table remeasurement refresh the ruler so column and row separators follow
            // resizing; moved between tables by the LayoutUpdated handler.
            table.MeasureInvalidated += new EventHandler(this.Table_MeasureInvalidated);
        }

        private void DetachCurrentTableEvents(Table table)
        {
            if (table == null)
            {
                return;
            }

            table.MeasureInvalidated -= new EventHandler(this.Table_MeasureInvalidated);
        }

        /// <summary>
        /// Moves style and layout-mode subscriptions from the previous active editor to the new
        /// one; either argument may be null and is then skipped.
        /// </summary>
        private void InitializeActiveEditor(WinForms.RichTextEditor.RadRichTextBox oldRichTextBox, WinForms.RichTextEditor.RadRichTextBox newRichTextBox)
        {
            this.DetachActiveEditorEvents(oldRichTextBox);

            this.AttachActiveEditorEvents(newRichTextBox);
        }

        private Paragraph GetCurrentParagraph()
        {
            ParagraphLayoutBox currentBox = this.GetCurrentParagraphBox();

            if (currentBox != null)
            {
                return currentBox.AssociatedParagraph;
            }

            return null;
        }

        private ParagraphLayoutBox GetCurrentParagraphBox()
        {
            // Uses the caret when nothing is selected, otherwise the start of the first selection
            // range, so with a selection the ruler reflects where the selection begins.
            if (this.ActiveEditor.Document.Selection.IsEmpty)
            {
                ParagraphLayoutBox currentBox = this.ActiveEditor.Document.CaretPosition.GetCurrentParagraphBox();
                return currentBox;
            }

            return this.ActiveEditor.Document.Selection.Ranges.First.StartPosition.GetCurrentParagraphBox();
        }

        protected virtual void OnPageChanged()
        {
            // Raised by UpdatePageAndScaleFactor when the page rectangle or scale has changed.
            if (this.PageChanged != null)
            {
                this.PageChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSeparatorsChanged()
        {
            // Raised by UpdateUI and when SetSeparatorRightIndent clamps a value, so the ruler
            // re-reads its separators.
            if (this.SeparatorsChanged != null)
            {
                this.SeparatorsChanged(this, new EventArgs());
            }
        }

        #endregion

        #region IDocumentRulerController Members


        /// <summary>
        /// Returns the current section's bounds in view coordinates. Two different empty results
        /// exist: new Rect() when there is no presenter and Rect.Empty when the section bounds are
        /// empty.
        /// </summary>
        public Rect GetPageSizeAndPosition()
        {
            if (this.richTextBox.ActiveEditorPresenter == null)
            {
                return new Rect();
            }

            Rect sectionBounds = this.richTextBox.ActiveEditorPresenter.GetCurrentSectionBoundsInView();
            if (sectionBounds.IsEmpty)
            {
                return Rect.Empty;
            }

            Rect pageAndOffset = new Rect();
            pageAndOffset.Width = sectionBounds.Width;
            pageAndOffset.Height = sectionBounds.Height;
            pageAndOffset.X = sectionBounds.X;
            // Y is taken from the section's Top edge.
            pageAndOffset.Y = sectionBounds.Top;

            return pageAndOffset;
        }

        public Size GetScaleFactor()
        {
            return this.richTextBox.ScaleFactor;
        }

        /// <summary>
        /// Builds the horizontal separators. Inside a table it yields a leading separator for the
        /// table indent followed by one per cell of the caret's row, each offset being that cell's
        /// width. Elsewhere it yields a LeftMargin and RightMargin pair. The list and cell mapping
        /// are cleared first, so every early return yields an empty list.
        /// </summary>
        public IEnumerable<SeparatorInfo> GetHorizontalSeparators()
        {
            Rect section = this.richTextBox.ActiveEditorPresenter.GetCurrentSectionBoundsInView();
            Paragraph par = this.GetCurrentParagraph();
            this.horizontalSeparators.Clear();

            this.horizontalMapping.Clear();
            
            // A zero-width section yields no separators.
            if (section.Width == 0)
            {
                return this.horizontalSeparators;
            }

            if (par == null)
            {
                return this.horizontalSeparators;
            }

            if (this.IsCurrentPositionInsideTable())
            {
                TableCell cell = par.Parent as TableCell;
                TableRow row = cell.Row;
                TableLayoutBox layoutTable = cell.Row.Table.FirstLayoutBox as TableLayoutBox;
                // Distance from the section's leading edge to the table's. In left-to-right flow
                // it is table X minus section X, e.g. 130 - 100 = 30. Otherwise it is section
                // width minus table X minus table width, e.g. 600 - 50 - 400 = 150.
                double tableStartOffset = 0;

                SectionLayoutBox sectionLayoutBox = this.GetCurrentSectionLayoutBox();
                if (sectionLayoutBox != null)
                {
                    if (this.GetFlowDirection() == FlowDirection.LeftToRight)
                    {
                        tableStartOffset = layoutTable.BoundingRectangle.X - sectionLayoutBox.BoundingRectangle.X;
                    }
                    else
                    {
                        tableStartOffset = sectionLayoutBox.BoundingRectangle.Width - layoutTable.BoundingRectangle.X - layoutTable.LastMeasuredSize.Width;
                    }
                }

                // Half the cell spacing goes to each side of an inner boundary, so two
                // neighbouring cells together account for one full spacing; spacing 4 gives 2 per
                // side.
                double cellSpacing = row.Table.CellSpacing;
                double spacingWithoutJoining = cellSpacing / 2;

                // Leading separator: its offset is the table indent and its LeftMargin the rest of
                // the gap, so indent plus margin equals tableStartOffset. RightCellLeftPadding
                // starts at the full spacing and gains the first cell's leading padding in the
                // loop. It is fixed for nested tables.
                SeparatorInfo currentSeparator = new SeparatorInfo() 
                { 
                    Type = SeparatorType.TableColumn, 
                    Offset = row.Table.TableIndent,
                    LeftMargin = tableStartOffset - row.Table.TableIndent,
                    IsFirstColumn = true,
                    IsFixed = cell.Row.Table.IsNestedTable,
                    LeftCellRightPadding = 0,
                    RightCellLeftPadding = cellSpacing
                };
                this.horizontalSeparators.Add(currentSeparator);
                foreach (TableCell tableCell in row.Cells)
                {
                    RectangleF cellBounds = tableCell.FirstLayoutBox.ControlBoundingRectangle;
                    // currentSeparator is the boundary on this cell's leading side, so it receives
                    // the cell's leading padding (the right padding in right-to-left tables).
                    currentSeparator.RightCellLeftPadding += tableCell.Row.Table.FlowDirection != FlowDirection.LeftToRight ? tableCell.Padding.Right : tableCell.Padding.Left;

                    // Separator at this cell's trailing edge: the offset is the cell's rendered
                    // width, the padding on its leading side is the cell's trailing padding plus
                    // half spacing, and its margin is the full spacing.
                    SeparatorInfo separator = new SeparatorInfo()
                    {
                        Type = SeparatorType.TableColumn,
                        Offset = cellBounds.Width,
                        LeftCellRightPadding = tableCell.Row.Table.FlowDirection != FlowDirection.LeftToRight ? tableCell.Padding.Left + spacingWithoutJoining : tableCell.Padding.Right + spacingWithoutJoining,
                        RightCellLeftPadding = spacingWithoutJoining,
                        LeftMargin = cellSpacing
                    };
                    // Only the leading table separator has IsFirstColumn set, so only the first
                    // cell's trailing separator gains this extra half spacing.
                    if (currentSeparator.IsFirstColumn)
                    {
                        separator.LeftMargin += spacingWithoutJoining;
                    }
                    this.horizontalMapping[separator] = tableCell;
                    this.horizontalSeparators.Add(separator);
                    currentSeparator = separator;
                }
                // The last separator is the table's outer edge: it takes the remaining half
                // spacing on its inner side and in its margin, and no outer padding. Spacing 4 and
                // trailing padding 5 give 5 + 2 + 2 = 9.
                currentSeparator = this.horizontalSeparators.Last();
                currentSeparator.LeftCellRightPadding += spacingWithoutJoining;
                currentSeparator.LeftMargin += spacingWithoutJoining;
                currentSeparator.RightCellLeftPadding = 0;
            }
            else
            {
                // Outside tables, paged layout uses the section's page margins; other layout modes
                // report zero margins.
                if (this.richTextBox.Document.LayoutMode == DocumentLayoutMode.Paged)
                {
                    Section section1 = this.GetCurrentSection();
                    if (section1 != null)
                    {
                        this.horizontalSeparators.Add(new SeparatorInfo() { Type = SeparatorType.LeftMargin, Offset = section1.ActualPageMargin.Left });
                        this.horizontalSeparators.Add(new SeparatorInfo() { Type = SeparatorType.RightMargin, Offset = section1.ActualPageMargin.Right });
                    }
                }
                else
                {
                    this.horizontalSeparators.Add(new SeparatorInfo() { Type = SeparatorType.LeftMargin, Offset = 0 });
                    this.horizontalSeparators.Add(new SeparatorInfo() { Type = SeparatorType.RightMargin, Offset = 0 });
                }
            }

            return this.horizontalSeparators;
        }

        /// <summary>
        /// Builds a TopMargin separator, then one TableRow separator per row when the caret is in a
        /// table, then a BottomMargin. When the page height is zero it returns the previous list
        /// unchanged, because clearing happens only after that check.
        /// </summary>
        public IEnumerable<SeparatorInfo> GetVerticalSeparators()
        {
            Rect section = this.GetPageSizeAndPosition();

            if (section.Height == 0)
            {
                return this.verticalSeparators;
            }

            ParagraphLayoutBox paragraphBox = this.GetCurrentParagraphBox();
            this.verticalSeparators.Clear();
            this.verticalMapping.Clear();

            if (paragraphBox == null)
            {
                return this.verticalSeparators;
            }

            SectionLayoutBox sectionBox = this.GetCurrentSectionLayoutBox();
            Section currentSection = sectionBox != null ? sectionBox.AssociatedSection : null;

            double topMargin = 0;
            double bottomMargin = 0;
            bool isFixed = false;
            // In header/footer edit mode the two margin separators frame the header or footer area
            // instead of the body.
            if (this.richTextBox.IsInHeaderFooterEditMode)
            {
                SectionLayoutBox sectionLayoutBox = this.richTextBox.Document.CaretPosition.GetCurrentSectionBox();
                Section associatedSection = sectionLayoutBox.AssociatedSection;

                // Header: top separator at the header's top margin, bottom separator at page
                // height minus the computed final top page margin, rounded up; page 1056 and final
                // margin 120.4 give 936.
                if (((IDocumentEditorPresenterContainer)this.richTextBox).HeaderFooterUIContext.IsHeaderFocused)
                {
                    topMargin = associatedSection.HeaderTopMargin;
                    double finalTopMargin = sectionLayoutBox.CalculateFinalTopPageMargin();
                    bottomMargin = (int)Math.Ceiling(associatedSection.ActualPageSize.Height - finalTopMargin);
                }
                else
                {
                    // Footer: the top separator sits at page height minus the footer height, with
                    // an empty footer counted as 35 plus its bottom margin. Page 1056 and bottom
                    // margin 48 give 1056 - 83 = 973. The bottom separator is a constant 5 and is
                    // fixed.
                    if (sectionLayoutBox.GetFooter().Body == null)
                    {
                        int emtpyFooterHeight = EmtpyFooterDefaultHeight + associatedSection.FooterBottomMargin;
                        topMargin = (int)(associatedSection.
                            ActualPageSize.Height - emtpyFooterHeight);
                    }
                    else
                    {
                        topMargin = (int)(associatedSection.
                            ActualPageSize.Height - sectionLayoutBox.GetFooterHeight());
                    }

                    bottomMargin = 5;
                    isFixed = true;
                }
            }
            else if (currentSection != null)
            {
                topMargin = currentSection.ActualPageMargin.Top;
                bottomMargin = currentSection.ActualPageMargin.Bottom;
            }

            this.verticalSeparators.Add(new SeparatorInfo() { Type = SeparatorType.TopMargin, Offset = topMargin });

            if (this.IsCurrentPositionInsideTable())
            {
                // Climbs three layout levels from the paragraph box to the table box, relying on a
                // cell box and a row box lying between them.
                TableLayoutBox table = (TableLayoutBox)paragraphBox.Parent.Parent.Parent;
                bool first = true;
                foreach (TableRowLayoutBox row in table.ChildLayoutBoxes)
                {
                    // Each row separator's offset is that row's rendered height.
                    SeparatorInfo currentSeparator = new SeparatorInfo() { Type = SeparatorType.TableRow, Offset = row.ControlBoundingRectangle.Height };

                    if (first)
                    {
                        first = false;
                        currentSeparator.IsFirstRow = true;

                        // Only the first row carries a TopMargin, the gap between the top
                        // separator and the table. In footer editing it is the table's Y;
                        // otherwise it is table Y minus section Y minus the top margin, e.g. 300 -
                        // 200 - 96 = 4.
                        double offset = 0;
                        if (this.richTextBox.IsInHeaderFooterEditMode && !((IDocumentEditorPresenterContainer)this.richTextBox).HeaderFooterUIContext.IsHeaderFocused)
                        {
                            offset = table.BoundingRectangle.Y;
                        }
                        else if (sectionBox != null)
                        {
                            offset = table.BoundingRectangle.Y - sectionBox.BoundingRectangle.Y - topMargin;
                        }
                        currentSeparator.TopMargin = offset;
                    }

                    this.verticalMapping[currentSeparator] = row.AssociatedTableRow;
                    this.verticalSeparators.Add(currentSeparator);
                }
            }
            // The bottom separator is fixed only while a footer is edited.
            this.verticalSeparators.Add(new SeparatorInfo() { Type = SeparatorType.BottomMargin, Offset = bottomMargin, IsFixed = isFixed});

            return this.verticalSeparators;
        }

        /// <summary>
        /// Iterator: the current paragraph is read when enumeration starts, and yields nothing if
        /// there is none.
        /// </summary>
        public IEnumerable<double> GetDefaultTabStopsByWidth(double width)
        {
            Paragraph par = this.GetCurrentParagraph();
            if (par == null)
            {
                yield break;
            }

            foreach (TabStop tab in par.TabStops.GetTrailingDefaultTabStopsByWidth((float)width))
            {
                yield return tab.Position;
            }
        }

        /// <summary>
        /// Iterator: the mapping is cleared and refilled only while the caller enumerates, and only
        /// for the items actually reached.
        /// </summary>
        public IEnumerable<TabStopInfo> GetTabStops()
        {
            this.tabStopMapping.Clear();
            Paragraph par = this.GetCurrentParagraph();
            if (par == null)
            {
                yield break;
            }

            foreach (TabStop tab in par.GetActualTabStops())
            {
                TabStopInfo tabStopInfo = new TabStopInfo()
                {
                    Type = tab.TabStopType,
                    Position = tab.Position
                };
                this.tabStopMapping[tabStopInfo] = tab;
                yield return tabStopInfo;
            }
        }

        /// <summary>
        /// Applies a dragged separator position. Margin values are truncated to int and written
        /// into the section's page margin. With no current section the padding starts at zero on
        /// all sides.
        /// </summary>
        public void SetSeparatorOffset(SeparatorInfo separator, double offset)
        {
            Section currentSection = this.richTextBox.GetCurrentSection();
            Padding pagePadding = currentSection != null ? currentSection.ActualPageMargin : new Padding(0);

            switch (separator.Type)
            {
                case SeparatorType.LeftMargin:
                    pagePadding.Left = (int)offset;
                    this.richTextBox.ChangeSectionActualPageMargin(pagePadding);
                    break;

                case SeparatorType.TableColumn:
                    this.ChangeTableColumnWidth(separator, offset);
                    break;

                case SeparatorType.RightMargin:
                    pagePadding.Right = (int)offset;
                    this.richTextBox.ChangeSectionActualPageMargin(pagePadding);
                    break;

                // The top separator means the header top margin in a header, the footer bottom
                // margin in a footer, and the page top margin otherwise.
                case SeparatorType.TopMargin:
                    if (this.richTextBox.CurrentEditingContext.HeaderContext != null)
                    {
                        this.richTextBox.ChangeSectionHeaderTopMargin((int)offset);
                    }
                    else if (this.richTextBox.CurrentEditingContext.FooterContext != null)
                    {
                        Section section = this.richTextBox.GetCurrentSection();
                        Footer footer = section.GetFooterByType(this.richTextBox.CurrentEditingContext.FooterContext.CurrentHeaderFooterType);
                        // Converts the ruler position to a footer bottom margin: page height minus
                        // offset minus footer height, e.g. 1056 - 973 - 35 = 48.
                        int newOffset = (int)((section.ActualPageSize.Height - offset) - footer.Size.Height);
                        this.richTextBox.ChangeSectionFooterBottomMargin(newOffset);
                    }
                    else
                    {
                        pagePadding.Top = (int)offset;
                        this.richTextBox.ChangeSectionActualPageMargin(pagePadding);
                    }
                    break;

                case SeparatorType.TableRow:
                    if (this.verticalMapping.ContainsKey(separator))
                    {
                        TableRow row = this.verticalMapping[separator];
                        // The stored height excludes one and a half cell spacings; offset 40 with
                        // spacing 2 gives 37. Only separators from the last GetVerticalSeparators
                        // call are found in the mapping.
                        double newHeight = offset - row.Table.CellSpacing * 1.5f;
                        this.ActiveEditor.ChangeTableRowHeight(row, newHeight);
                    }
                    break;

                case SeparatorType.BottomMargin:
                    // While a header is edited, the bottom separator sets the page top margin to
                    // page height minus offset, mirroring how GetVerticalSeparators placed it.
                    if (this.richTextBox.CurrentEditingContext.HeaderContext != null)
                    {
                        Section section = this.richTextBox.GetCurrentSection();
                        pagePadding.Top = (int)(section.ActualPageSize.Height - offset);
                    }
                    else
                    {
                        pagePadding.Bottom = (int)offset;
                    }

                    this.richTextBox.ChangeSectionActualPageMargin(pagePadding);
                    break;
            }
        }

        /// <summary>
        /// Resizes a column inside one undo group, switching the table to fixed layout first. A
        /// cell separator sets the grid column at the cell's last spanned index. The leading
        /// separator changes the table indent instead.
        /// </summary>
        private void ChangeTableColumnWidth(SeparatorInfo separator, double offset)
        {
            Paragraph par = this.GetCurrentParagraph();
            if (par == null)
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.ActiveEditor.Document, Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_Commands_ChangeTableGridColumnWidthCommand_Name")))
            {
                Table table = (par.Parent as TableCell).Row.Table;
                if (table != null && table.LayoutMode != TableLayoutMode.Fixed)
                {
                    this.ActiveEditor.ChangeTableLayoutMode(table, TableLayoutMode.Fixed);
                }
                if (this.horizontalMapping.ContainsKey(separator))
                {
                    TableCell cell = this.horizontalMapping[separator];
                    // Last grid column the cell covers; grid index 2 with span 2 gives 3.
                    int gridIndex = cell.GridColumnIndex + cell.ColumnSpan - 1;

                    RectangleF bounds = cell.FirstLayoutBox.ControlBoundingRectangle;
                    // Grid width is the dragged width minus the gap between the cell's rendered
                    // width and its grid width, at least 30. Offset 150, cell 120 and grid 110
                    // give 140.
                    float width = Math.Max((float)offset - (bounds.Width - cell.Row.Table.Grid.Columns[gridIndex].Width), 30);
                    this.ActiveEditor.ChangeTableGridColumnWidth(table, gridIndex, new TableWidthUnit((double)width));
                }
                else if (separator.IsFirstColumn)
                {
                    this.ActiveEditor.ChangeTableIndent(offset);
                }
            }
        }

        /// <summary>
        /// Inside a table the table's direction is used; otherwise the active editor's.
        /// </summary>
        public FlowDirection GetFlowDirection()
        {
            if (this.IsCurrentPositionInsideTable())
            {
                Paragraph currentParagraph = this.GetCurrentParagraph();
                if (currentParagraph == null)
                {
                    return FlowDirection.LeftToRight;
                }

                return (currentParagraph.Parent as TableCell).Row.Table.FlowDirection;
            }

            return this.ActiveEditor.FlowDirection;
        }

        /// <summary>
        /// Unlike GetFlowDirection, outside tables this uses the paragraph's own direction, and it
        /// falls back to left-to-right without a paragraph.
        /// </summary>
        public FlowDirection GetMarkersFlowDirection()
        {
            Paragraph currentParagraph = this.GetCurrentParagraph();
            if (currentParagraph == null)
            {
                return FlowDirection.LeftToRight;
            }

            if (IsCurrentPositionInsideTable())
            {
                return (currentParagraph.Parent as TableCell).Row.Table.FlowDirection;
            }
            return currentParagraph.FlowDirection;
        }
        /// <summary>
        /// Reports the separators bounding the current paragraph and its indents. With no paragraph
        /// it outputs null separators and -1 indents. The separators come from the list and mapping
        /// filled by GetHorizontalSeparators, so that call must have run for the same position.
        /// </summary>
        public void GetIndents(out FlowDirection textFlowDirection, out SeparatorInfo leftSeparator, out SeparatorInfo rightSeparator, out double firstLineIndent, out double hangingIndent, out double rightIndent)
        {
            Paragraph currentParagraph = this.GetCurrentParagraph();
            if (currentParagraph == null)
            {
                textFlowDirection = FlowDirection.LeftToRight;
                leftSeparator = null;
                rightSeparator = null;
                firstLineIndent = -1;
                hangingIndent = -1;
                rightIndent = -1;
                return;
            }

            textFlowDirection = currentParagraph.FlowDirection;

            if (this.IsCurrentPositionInsideTable())
            {
                TableCell activeCell = currentParagraph.Parent as TableCell;
                // The cell's own separator is its trailing edge and the one before it its leading
                // edge; when the paragraph and table directions differ, the two roles swap.
                if (textFlowDirection == activeCell.Row.Table.FlowDirection)
                {
                    rightSeparator = this.horizontalMapping.First(n => n.Value == activeCell).Key;
                    int i = this.horizontalSeparators.IndexOf(rightSeparator);
                    leftSeparator = this.horizontalSeparators[i - 1];
                }
                else
                {
                    leftSeparator = this.horizontalMapping.First(n => n.Value == activeCell).Key;
                    int i = this.horizontalSeparators.IndexOf(leftSeparator);
                    rightSeparator = this.horizontalSeparators[i - 1];
                }
            }
            else
            {
                // Outside tables the margin separators swap roles when the paragraph's direction
                // differs from the editor's.
                if (textFlowDirection == this.ActiveEditor.FlowDirection)
                {
                    leftSeparator = this.horizontalSeparators.FirstOrDefault(hs => hs.Type == SeparatorType.LeftMargin);
                    rightSeparator = this.horizontalSeparators.FirstOrDefault(hs => hs.Type == SeparatorType.RightMargin);
                }
                else
                {
                    leftSeparator = this.horizontalSeparators.FirstOrDefault(hs => hs.Type == SeparatorType.RightMargin);
                    rightSeparator = this.horizontalSeparators.FirstOrDefault(hs => hs.Type == SeparatorType.LeftMargin);
                }
            }

            // The first-line marker is absolute (left plus first-line indent), and the hanging
            // marker is the left indent. Left 36 and first-line -18 give 18 and 36.
            firstLineIndent = currentParagraph.LeftIndent + currentParagraph.FirstLineIndent;
            hangingIndent = currentParagraph.LeftIndent;
            rightIndent = currentParagraph.RightIndent;
        }

        public void SetSeparatorFirstLineIndent(double indent)
        {
            Paragraph currentParagraph = this.GetCurrentParagraph();
            if (currentParagraph == null)
            {
                return;
            }

            // Turns the absolute marker position back into an indent relative to the left indent.
            indent = indent - currentParagraph.LeftIndent;

            this.ActiveEditor.ChangeParagraphFirstLineIndent(indent);
        }

        public void SetSeparatorHangingIndent(double indent)
        {
            Paragraph currentParagraph = this.GetCurrentParagraph();
            if (currentParagraph == null)
            {
                return;
            }

            double firstLineOffset = currentParagraph.LeftIndent + currentParagraph.FirstLineIndent;

            using (UndoGroupScope scope = new UndoGroupScope(this.ActiveEditor.Document, Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_Commands_ParagraphHangingIndentCommand_Name")))
            {
                this.ActiveEditor.ChangeParagraphLeftIndent(indent);

                this.ActiveEditor.ChangeParagraphFirstLineIndent(firstLineOffset - indent);
            }
        }

        public void SetSeparatorRightIndent(double indent)
        {
            bool sendRulerNotification = false;
            // Negative right indents are clamped to 0, and separators are re-sent so the ruler can
            // redraw its marker at the clamped value.
            if (indent < 0)
            {
                indent = 0;
                sendRulerNotification = true;
            }

            this.ActiveEditor.ChangeParagraphRightIndent(indent);

            if (sendRulerNotification)
            {
                this.OnSeparatorsChanged();
            }
        }

        public void SetSeparatorFirstLineIndentAndHangingIndent(double firstLineIndent, double hangingIndent)
        {
            // Moves both markers together by changing only the left indent; the first-line indent
            // is relative to it, so the first line follows.
            this.ActiveEditor.ChangeParagraphLeftIndent(hangingIndent);
        }

        public void ChangeTabStopPosition(TabStopInfo tabStopInfo, double offset)
        {
            // Replaces the mapped tab stop with one at the new offset, keeping its leader. The
            // info must come from the latest GetTabStops enumeration, or the dictionary lookup
            // throws KeyNotFoundException.
            TabStop newTabStop = new TabStop(tabStopInfo.Type, offset, this.tabStopMapping[tabStopInfo].TabStopLeader);
            this.ActiveEditor.ReplaceTabStop(tabStopMapping[tabStopInfo], newTabStop);

        }

        public void AddTabStop(TabStopInfo tabStop)
        {
            // Tab stops added from the ruler have no leader.
            TabStop newTabStop = new TabStop(tabStop.Type, tabStop.Position, TabStopLeader.None);
            this.ActiveEditor.AddTabStop(newTabStop);
        }

        public void RemoveTabStop(TabStopInfo tabStop)
        {
            // Same lookup rule as ChangeTabStopPosition: the info must come from the latest
            // GetTabStops enumeration.
            this.ActiveEditor.RemoveTabStop(this.tabStopMapping[tabStop]);
        }

        #endregion

        #region Event Handlers
        private void RichTextBox_ActiveDocumentEditorChanged(object sender, ActiveDocumentEditorChangedEventArgs e)
        {
            // Re-targets the per-editor subscriptions to the newly active header, footer or main
            // editor, then schedules a refresh.
            this.InitializeActiveEditor(e.OldActiveEditor, e.NewActiveEditor);

            this.rulerUIDelayedExecution.Execute();
        }

        private void RichTextBox_Changed(object sender, EventArgs e)
        {
            this.rulerUIDelayedExecution.Execute();
        }

        private void AssociatedRichTextBox_LayoutUpdated(object sender, EventArgs e)
        {
            // Schedules a page/scale check on every layout pass. When the caret has moved to
            // another paragraph, it moves the tab-stop subscription and, if the table changed too,
            // the measure subscription. A refresh is scheduled only for a non-null paragraph, and
            // the table subscription is left as it was when the paragraph is null.
            this.sizeDelayedExecution.Execute();
            Paragraph currentParagraph = this.GetCurrentParagraph();
            if (currentParagraph != this.tmpCurrentParagraph)
            {
                this.DeattachCurrentParagraphEvents(this.tmpCurrentParagraph);

                this.AttachCurrentParagraphEvents(currentParagraph);

                if (currentParagraph != null)
                {
                    Table currentTable = null;
                    if (currentParagraph.Parent is TableCell)
                    {
                        currentTable = (currentParagraph.Parent as TableCell).Row.Table;
                    }

                    if (currentTable != this.tmpCurrentTable)
                    {
                        this.DetachCurrentTableEvents(this.tmpCurrentTable);
                        this.AttachCurrentTableEvents(currentTable);
                        this.tmpCurrentTable = currentTable;
                    }

                    this.rulerUIDelayedExecution.Execute();
                }

                this.tmpCurrentParagraph = currentParagraph;
            }
        }

        private void TabStops_Changed(object sender, EventArgs e)
        {
            this.rulerUIDelayedExecution.Execute();
        }

        private void Table_MeasureInvalidated(object sender, EventArgs e)
        {
            this.rulerUIDelayedExecution.Execute();
        }

        private void UpdatePageAndScaleFactor()
        {
            Rect newPage = this.GetPageSizeAndPosition();
            Size newScale = this.GetScaleFactor();

            // Comparing with the cached values keeps PageChanged from firing on layout passes that
            // change neither page nor zoom.
            if (newPage != this.tmpPage || newScale != this.tmpScale)
            {
                this.tmpPage = newPage;
                this.tmpScale = newScale;

                this.OnPageChanged();
            }
        }

        private void UpdateUI()
        {
            this.OnSeparatorsChanged();
        }

        #endregion
    }
}
