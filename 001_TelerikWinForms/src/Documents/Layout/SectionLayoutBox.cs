/*
 * Lays out one page-sized piece of a document section. It measures the section's blocks from top
 * to bottom, moves the blocks that do not fit into a following sibling box, and arranges the
 * remaining blocks inside the page margins. MeasureOverride repeats MeasureOverrideInternal until
 * the shared measure context reports completion, because floating blocks can force another pass
 * with a fixed child count. After that, the last box of a section places the endnotes. The running
 * position currentY is reset on each pass and collects margins, child heights and endnote heights.
 * Header, footer and height lookups all go through PageNumber, which turns the box's index and the
 * section's break settings into a displayed page number.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model;
using ContentAlignment = System.Drawing.ContentAlignment;
using FlowDirection = Telerik.WinControls.RichTextEditor.UI.FlowDirection;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Notes;

namespace Telerik.WinForms.Documents.Layout
{
    public class SectionLayoutBox : LayoutBox, IBlockContainerLayoutBox
    {
        /// <summary>
        /// Fraction of the section's page height used as the height limit when headers and footers
        /// are measured on the section's first box.
        /// </summary>
        internal static readonly float HeaderFooterMaxHeightRatio = 0.43478262f;
        /// <summary>
        /// Vertical gap placed before the first endnote of a box; it is also added to the position
        /// where endnotes start.
        /// </summary>
        internal static readonly float NotesOffset = 10f;

        /// <summary>
        /// True only while the first child of a measure pass is being measured. It lets
        /// CanGrowVerticallyOverride return null instead of false for an oversized first child, so
        /// that child stays in this box.
        /// </summary>
        private bool isFirstChildMeasure = false;
        /// <summary>
        /// Per-pass state shared with layoutHelper: available and page sizes, block positions,
        /// registered notes, floating-block data and the completion flag.
        /// </summary>
        private readonly SectionLayoutBoxMeasureContext measureContext;
        private readonly BlockContainerLayoutHelper layoutHelper;

        public Section AssociatedSection
        {
            get
            {
                return (Section)this.AssociatedDocumentElement;
            }
        }

        internal override bool ClipChildren
        {
            get
            {
                return true;
            }
        }

        public int PageNumber
        {
            get
            {
                // Raw index of this box among its siblings; it is returned unchanged when there is
                // no associated section.
                int flow = this.ChildIndex;

                Section section = this.AssociatedSection;
                if (section != null)
                {
                    // The offset maps the section's first box to its real page number, and
                    // ChildIndex is then added to it. Example: FirstPageNumber 5, first box index
                    // 3, this box index 4 gives an offset of 2 and page 6.
                    int headerFooterPageNumberOffset = 0;

                    if (section.FirstPageNumber == null)
                    {
                        // The sibling before the section's first box belongs to the preceding
                        // section. Example: that box is on page 7 and the first box index is 3, so
                        // the offset is 5 and index 3 becomes page 8.
                        SectionLayoutBox previousSectionLayoutBox = DocumentStructureCollection.GetPreviousSibling(section.FirstLayoutBox) as SectionLayoutBox;
                        if (previousSectionLayoutBox != null)
                        {
                            headerFooterPageNumberOffset = previousSectionLayoutBox.PageNumber - section.FirstLayoutBox.ChildIndex + 1;
                        }
                        else
                        {
                            // With no preceding box, numbering is one-based: index 0 becomes page
                            // 1.
                            headerFooterPageNumberOffset = 1;
                        }
                    }
                    else
                    {
                        headerFooterPageNumberOffset = section.FirstPageNumber.Value - section.FirstLayoutBox.ChildIndex;
                    }

                    flow = this.ChildIndex + headerFooterPageNumberOffset;

                    // An even- or odd-page section break bumps the number up by one when its
                    // parity is wrong. Example: page 5 after an EvenPage break becomes 6.
                    if (section.PreviousSectionBreakType == SectionBreakType.EvenPage)
                    {
                        flow += flow % 2 != 0 ? 1 : 0;
                    }
                    else if (section.PreviousSectionBreakType == SectionBreakType.OddPage)
                    {
                        flow += flow % 2 != 0 ? 0 : 1;
                    }
                }

                return flow;
            }
        }
        
        /// <summary>
        /// Set on a box that CreateNewFragment(null) makes for endnotes that did not fit. Such a
        /// box gets no placeholder paragraph and accepts its first endnote even when that endnote
        /// is too tall.
        /// </summary>
        private bool ShouldBeEmpty { get; set; }

        public SectionLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection, bool shouldFragmentize)
            : base(associatedDocumentElement, collection, shouldFragmentize)
        {
            this.Alignment = ContentAlignment.TopLeft;
            TreeLevel = 1;

            // The context is created and cleared before the helper because the helper receives it
            // in its constructor.
            this.measureContext = new SectionLayoutBoxMeasureContext(this);
            this.measureContext.Clear();
            this.layoutHelper = new BlockContainerLayoutHelper(this, this.measureContext);
        }

        public SectionLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection)
            : this(associatedDocumentElement, collection, false)
        {
        }
        
        /// <summary>
        /// The copy is created with fragmentizing enabled and tied to the same section and
        /// collection.
        /// </summary>
        public override LayoutElement CreateLayoutElement()
        {
            return new SectionLayoutBox(this.AssociatedDocumentElement, this.DocumentCollection, true);
        }

        public override bool HasVisualRepresentation
        {
            get
            {
                return true;
            }
        }

        protected override bool CanCreateLayoutBoxesFromContent
        {
            get
            {
                return true;
            }
        }

        public override bool IsTopContainer
        {
            get
            {
                return true;
            }
        }

        public HeaderFooterType GetHeaderFooterType()
        {
            return this.AssociatedSection.GetHeaderFooterTypeByPageNumber(this.PageNumber);
        }

        public Header GetHeader()
        {
            return this.AssociatedSection.GetHeaderByPageNumber(this.PageNumber);
        }

        public void SetHeader(Header header)
        {
            this.AssociatedSection.SetHeaderByPageNumber(this.PageNumber, header);
        }

        public Footer GetFooter()
        {
            return this.AssociatedSection.GetFooterByPageNumber(this.PageNumber);
        }

        public void SetFooter(Footer footer)
        {
            this.AssociatedSection.SetFooterByPageNumber(this.PageNumber, footer);
        }

        public float GetHeaderHeight()
        {
            return this.AssociatedSection.GetHeaderHeight(this.PageNumber);
        }

        public float GetFooterHeight()
        {
            return this.AssociatedSection.GetFooterHeight(this.PageNumber);
        }

        /// <summary>
        /// Horizontal margins come from the page. The top margin is the header's own offset. The
        /// bottom margin is what is left of the page's top margin below the header, clamped at 0
        /// and rounded. Example: top margin 96 and header height 60 give a bottom margin of 36.
        /// </summary>
        public Padding GetHeaderContentMargins()
        {
            Section section = this.AssociatedSection;

            Padding contentPageMargin = new Padding();
            contentPageMargin.Left = section.ActualPageMargin.Left;
            contentPageMargin.Right = section.ActualPageMargin.Right;
            contentPageMargin.Top = section.HeaderTopMargin;
            contentPageMargin.Bottom = (int)Math.Round(Math.Max(0, section.ActualPageMargin.Top - this.GetHeaderHeight()));

            return contentPageMargin;
        }

        /// <summary>
        /// Mirrors GetHeaderContentMargins. Example: bottom page margin 96 and footer height 70
        /// give a top margin of 26.
        /// </summary>
        public Padding GetFooterContentMargins()
        {
            Section section = this.AssociatedSection;

            Padding contentPageMargin = new Padding();
            contentPageMargin.Left = section.ActualPageMargin.Left;
            contentPageMargin.Right = section.ActualPageMargin.Right;
            contentPageMargin.Bottom = section.FooterBottomMargin;
            contentPageMargin.Top = (int)Math.Round(Math.Max(0, section.ActualPageMargin.Bottom - this.GetFooterHeight()));

            return contentPageMargin;
        }

        /// <summary>
        /// Without a root document, while pagination is suspended, or outside paged mode, content
        /// can always grow. Otherwise the requested height plus the box's current growth and the
        /// registered footnotes' height is compared with the page height. null means the first
        /// child overflows the page: the caller keeps that child but sends the following blocks to
        /// a new box. Example: page 1056 and a total of 1100 gives null on the first child and
        /// false on a later one.
        /// </summary>
        protected override bool? CanGrowVerticallyOverride(float desiredHeight)
        {
            RadDocument document = this.GetRootDocument();

            if (document == null)
            {
                return true;
            }

            if (document.IsPaginationSuspended)
            {
                return true;
            }

            if (document.LayoutMode != DocumentLayoutMode.Paged)
            {
                return true;
            }

            desiredHeight += this.GetBoxDesiredGrow();
            desiredHeight += this.measureContext.GetFootnotestHeight();

            if (this.isFirstChildMeasure && desiredHeight > this.AssociatedSection.ActualPageSize.Height)
            {
                return null;
            }

            return desiredHeight <= this.AssociatedSection.ActualPageSize.Height;
        }

        /// <summary>
        /// In paged mode the result is the larger of the top page margin and the header height.
        /// Outside header/footer edit mode, a missing or empty header body uses the margin alone,
        /// clamped at 0. Flow mode returns the margin unchanged.
        /// </summary>
        internal float CalculateFinalTopPageMargin()
        {
            var pageMargins = this.GetPageMarginForLayoutMode();
            var document = this.GetRootDocument();

            if (document.LayoutMode != DocumentLayoutMode.Paged)
            {
                return pageMargins.Top;
            }

            Header header = this.GetHeader();

            if (!document.IsInHeaderFooterEditMode)
            {
                if (header == null || header.Body == null || header.Body.IsEmpty)
                {
                    return Math.Max(0, pageMargins.Top);
                }
            }

            float heightHeader = this.GetHeaderHeight();
            return Math.Max(pageMargins.Top, heightHeader);
        }

        /// <summary>
        /// Same rules as the top margin, applied to the bottom margin and the footer.
        /// </summary>
        internal float CalculateFinalBottomPageMargin()
        {
            var pageMargins = this.GetPageMarginForLayoutMode();
            var document = this.GetRootDocument();

            if (document.LayoutMode != DocumentLayoutMode.Paged)
            {
                return pageMargins.Bottom;
            }

            Footer footer = this.GetFooter();

            if (!document.IsInHeaderFooterEditMode)
            {
                if (footer == null || footer.Body == null || footer.Body.IsEmpty)
                {
                    return Math.Max(0, pageMargins.Bottom);
                }
            }

            float heightFooter = this.GetFooterHeight();
            return Math.Max(pageMargins.Bottom, heightFooter);
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            this.measureContext.Clear();
            this.measureContext.AvailableSize = availableSize;
            this.measureContext.ContainerSize = this.AssociatedSection.ActualPageSize;

            // This box stays on the enumeration stack for the whole measure, including endnote
            // placement, and is popped just before returning.
            this.DocumentCollection.EnumerationStack.Push(this);

            SizeF size;
            do
            {
                // Note infos are cleared before each pass, so footnotes registered by an abandoned
                // pass do not add to the height checked by CanGrowVerticallyOverride.
                this.measureContext.ClearNoteInfos();
                size = this.MeasureOverrideInternal(availableSize);
            } while (!this.measureContext.MeasureCompleted);

            RadDocument document = this.GetRootDocument();
            if (document.LayoutMode == DocumentLayoutMode.Paged)
            {
                // Once the measure has settled, paged mode checks that every floating block was
                // included.
                if (this.measureContext.HasFloatingBlocks)
                {
                    this.layoutHelper.CheckAllFloatingBlocksAreIncluded(availableSize);
                }
            }

            // Only the last box of a section places endnotes, starting from currentY as the final
            // pass left it.
            if (this.IsLastBox)
            {
                Section section = this.AssociatedSection;
                RadDocument doc = section.GetRootDocument();
                IEnumerable<EndnoteRangeStart> noteStarts = this.GetEndnotesForSection(doc, section);
                bool firstElement = true;
                foreach (EndnoteRangeStart noteStart in noteStarts)
                {
                    if (noteStart.Note != null)
                    {
                        // The notes offset is added only before the first endnote actually placed.
                        this.currentY += firstElement ? SectionLayoutBox.NotesOffset : 0;
                        noteStart.Note.Body.Measure(this.measureContext.PageFaceSize);
                        float height = noteStart.Note.Body.DesiredSize.Height;
                        bool? endnoteCanGrow = this.CanGrowVertically(height);
                        // An endnote is placed when it fits. It is also placed when this is an
                        // endnote-only box with no endnotes yet, so at least one endnote lands
                        // there even if it is too tall.
                        if ((endnoteCanGrow.HasValue && endnoteCanGrow.Value) || (this.ShouldBeEmpty && !this.GetEndnotes().Any()))
                        {
                            this.measureContext.RegisterEndnote(noteStart);
                            this.currentY += height;
                            // In flow mode the returned height grows by each endnote. In paged
                            // mode the size stays the fixed page size.
                            if (doc.LayoutMode != DocumentLayoutMode.Paged)
                            {
                                size.Height += height + (firstElement ? SectionLayoutBox.NotesOffset : 0);
                            }
                        }
                        else
                        {
                            // create empty section if no enough space for endnotes
                            this.CreateNewFragment(null);
                            // The box just created is the next sibling. Marking it keeps it free
                            // of a placeholder paragraph, and the break stops endnote placement in
                            // this box.
                            var newSectionBox = (SectionLayoutBox)DocumentStructureCollection.GetNextSibling(this);
                            newSectionBox.ShouldBeEmpty = true;
                            break;
                        }

                        firstElement = false;
                    }
                }
            }

            this.DocumentCollection.EnumerationStack.Pop();

            return size;
        }

        /// <summary>
        /// Paged mode with SectionEnd takes the section's own endnotes. Paged mode with
        /// DocumentEnd, and flow mode, take all of the document's endnotes, but only for the last
        /// section. Endnotes already registered by other boxes of the same section are removed, so
        /// only endnotes not yet placed remain. Otherwise the result is empty.
        /// </summary>
        private IEnumerable<EndnoteRangeStart> GetEndnotesForSection(RadDocument doc, Section section)
        {
            List<EndnoteRangeStart> resultEndnotes = null;

            if (doc.LayoutMode == DocumentLayoutMode.Paged)
            {
                if (doc.EndnotesPosition == EndnotesPosition.SectionEnd)
                {
                    resultEndnotes = section.EnumerateChildrenOfType<EndnoteRangeStart>().ToList();
                }
                else if (doc.EndnotesPosition == EndnotesPosition.DocumentEnd && doc.Sections.Last == section)
                {
                    resultEndnotes = doc.EnumerateChildrenOfType<EndnoteRangeStart>().ToList();
                }
            }
            else
            {
                if (doc.Sections.Last == section)
                {
                    resultEndnotes = doc.EnumerateChildrenOfType<EndnoteRangeStart>().ToList();
                }
            }

            if (resultEndnotes != null && resultEndnotes.Any())
            {
                IEnumerable<SectionLayoutBox> sectionBoxes = section.GetAssociatedLayoutBoxes().Cast<SectionLayoutBox>();
                foreach (SectionLayoutBox sectionBox in sectionBoxes)
                {
                    if (sectionBox != this)
                    {
                        IEnumerable<EndnoteRangeStart> endnotesRendered = sectionBox.GetEndnotes();
                        foreach (var noteStart in endnotesRendered)
                        {
                            resultEndnotes.Remove(noteStart);
                        }
                    }
                }

                return resultEndnotes;
            }
            else
            {
                return Enumerable.Empty<EndnoteRangeStart>();
            }
        }

        /// <summary>
        /// Runs one measure pass. It returns SizeF.Empty when there is no root document, or when
        /// floating-block processing asks for the pass to be abandoned.
        /// </summary>
        private SizeF MeasureOverrideInternal(SizeF availableSize)
        {
            RadDocument document = this.GetRootDocument();
            if (document == null)
            {
                return SizeF.Empty;
            }

            SizeF sectionSize;
            if (document.LayoutMode == DocumentLayoutMode.Paged)
            {
                sectionSize = this.AssociatedSection.ActualPageSize;
            }
            else
            {
                sectionSize = availableSize;
            }

            // Both values are reset on each pass, so a repeated pass starts from the top of the
            // page.
            this.isFirstChildMeasure = true;
            this.currentY = 0;

            SizeF pageSize = this.GetPageFaceSize(sectionSize);
            this.measureContext.PageFaceSize = pageSize;

            // Headers and footers are measured once per section, on its first box. The height is
            // capped at a fraction of the page height, minus the header top or footer bottom
            // margin.
            if (this.IsFirstBox && document.LayoutMode == DocumentLayoutMode.Paged)
            {
                SizeF headerFooterSize = new Telerik.WinControls.RichTextEditor.UI.Size(pageSize.Width, sectionSize.Height * HeaderFooterMaxHeightRatio).ToSizeF();
                this.AssociatedSection.Headers.Measure(new SizeF(headerFooterSize.Width, headerFooterSize.Height - this.AssociatedSection.HeaderTopMargin));
                this.AssociatedSection.Footers.Measure(new SizeF(headerFooterSize.Width, headerFooterSize.Height - this.AssociatedSection.FooterBottomMargin));
            }

            float topMargin = this.CalculateFinalTopPageMargin();
            float bottomMargin = this.CalculateFinalBottomPageMargin();
            // currentY starts at both margins combined, so growth checks compare total page usage
            // with the page height. Block Y positions subtract the bottom margin. Example: margins
            // 96 and 96 start currentY at 192, and the first block is placed at 96.
            this.currentY = topMargin + bottomMargin;

            DocumentLayoutBox documentBox = this.Parent as DocumentLayoutBox;
            float maxWidth = 0.0f;
            int childIndex = 0;

            if (this.CanCreateLayoutBoxesFromContent)
            {
                var margins = this.GetPageMarginForLayoutMode();
                if (!this.ShouldBeEmpty)
                {
                    // A box that is not an endnote-only box always gets a paragraph. One is added
                    // to the section's blocks when there are no children, or when the section's
                    // last box ends with a block that is not a paragraph.
                    if (!this.ChildLayoutBoxes.HasChildren || (this.IsLastBox && !(this.ChildLayoutBoxes.Last is ParagraphLayoutBox)))
                    {
                        var paragraph = new Paragraph();

                        this.AssociatedSection.Blocks.Add(paragraph);
                    }
                }

                foreach (LayoutBox child in this.ChildLayoutBoxes)
                {
                    // Once the child count is fixed, the block at LastBlockWithFloatingBoxesIndex
                    // and all later blocks go to a new box.
                    if (this.measureContext.IsChildrenCountFixed && childIndex >= this.measureContext.LastBlockWithFloatingBoxesIndex)
                    {
                        this.CreateNewFragment(child);
                        break;
                    }

                    Block block = (Block)child.AssociatedDocumentElement;
                    // Children are renumbered on every pass, starting at 0.
                    child.ChildIndex = childIndex++;

                    child.SetParent(this);
                    float maxChildWidth = pageSize.Width;
                    maxChildWidth -= block.LeftMargin + block.RightMargin;

                    if (child.IsMeasureValid)
                    {
                        this.layoutHelper.ProcessChildWithValidMeasure(child, true);
                    }

                    // The position is recorded before measuring, relative to the top of the page
                    // face, so the floating-block helper can use it.
                    this.measureContext.BlocksPositions[child] = new PointF(block.LeftMargin + margins.Left, this.currentY - bottomMargin);

                    // The pass is abandoned with an empty size. Nothing in this method sets
                    // MeasureCompleted on this path.
                    if (this.layoutHelper.ProcessChildFloatingBlocks(child))
                    {
                        return SizeF.Empty;
                    }

                    // Available width is the page face width less the block's own margins. Height
                    // is unbounded; fit is decided afterwards by CanGrowVertically.
                    child.Measure(new SizeF(maxChildWidth, RadDocument.MAX_DOCUMENT_SIZE.Height));

                    LayoutBox next = DocumentStructureCollection.GetNextSibling(child);
                    ParagraphLayoutBox paragraphBox = child as ParagraphLayoutBox;
                    bool? childCanGrow = this.CanGrowVertically(child.DesiredSize.Height);
                    // A child that does not fit moves to a new box together with the following
                    // blocks; a first child that overflows the page, or a paragraph ending with a
                    // page break, sends only the following blocks to a new box.
                    if (childCanGrow == false)
                    {
                        // The child that does not fit and every block after it start the next box.
                        this.CreateNewFragment(child);
                        break;
                    }

                    // When the child is kept but ends the page (null) or ends with a page break,
                    // only the following blocks move. If there is no next block, the loop simply
                    // ends.
                    if (childCanGrow != true || (paragraphBox != null && paragraphBox.EndsWithPageBreakAndEnter))
                    {
                        if (next != null)
                        {
                            this.CreateNewFragment(next);
                            break;
                        }
                    }

                    float childWidth = child.DesiredSize.Width;
                    childWidth += block.LeftMargin + block.RightMargin;
                    maxWidth = Math.Max(maxWidth, childWidth);

                    // currentY advances only for children accepted into this box.
                    this.isFirstChildMeasure = false;
                    this.currentY += child.DesiredSize.Height;
                }

                // In flow mode this becomes the returned height; paged mode replaces it with the
                // page size below.
                sectionSize.Height = this.currentY;
            }

            // Paged mode always returns the full page size. Flow mode uses the widest block plus
            // the horizontal padding.
            var selectedDocument = documentBox.OwnerDocument;
            if (selectedDocument.LayoutMode == DocumentLayoutMode.Paged)
            {
                sectionSize = this.AssociatedSection.ActualPageSize;
            }
            else
            {
                var pageMargins = this.GetPageMarginForLayoutMode();
                sectionSize.Width = maxWidth + pageMargins.Horizontal;
            }

            // Endnotes start below the last accepted block, measured from the top of the page
            // face, plus the notes offset.
            this.measureContext.EndNotesStartY = this.currentY - bottomMargin
                + SectionLayoutBox.NotesOffset;

            // if all floating boxes are included
            if (this.measureContext.IsChildrenCountFixed)
            {
                this.measureContext.MeasureCompleted = true;
            }

            // if floating boxes are ommitted
            else if (this.measureContext.HasFloatingBlocks && this.ChildLayoutBoxes.Count <= this.measureContext.LastBlockWithFloatingBoxesIndex)
            {
                // The child count is fixed and the last boxes' floating positions are dropped. The
                // next box of the same section is merged back and affected children are
                // invalidated. MeasureCompleted is not set here, so MeasureOverride runs another
                // pass.
                this.measureContext.IsChildrenCountFixed = true;
                this.measureContext.LastBoxes.ForEach(box => this.measureContext.FloatingBoxesPositions.Remove(box));

                SectionLayoutBox section = DocumentStructureCollection.GetNextAssociatedLayoutBox(this, this.AssociatedSection) as SectionLayoutBox;
                if (section != null)
                {
                    this.DocumentCollection.MergeTwoLayoutBoxes(this, section);
                }

                this.layoutHelper.InvalidateAffectedChildren(this.measureContext.LastBoxes);
            }

            // default
            else
            {
                this.measureContext.MeasureCompleted = true;
            }

            return sectionSize;
        }

        /// <summary>
        /// Subtracts the margins and clamps each side to at least 1. Example: an 816x1056 page with
        /// 96 on every side gives 624x864.
        /// </summary>
        internal SizeF GetPageFaceSize(SizeF pageSize)
        {
            var margins = this.GetPageMarginForLayoutMode();
            pageSize.Width = pageSize.Width - margins.Horizontal;
            pageSize.Height = pageSize.Height - margins.Vertical;

            pageSize.Width = Math.Max(1, pageSize.Width);
            pageSize.Height = Math.Max(1, pageSize.Height);

            return pageSize;
        }

        /// <summary>
        /// Adds one ParagraphLayoutBox per block of the section, in block order, to the given list.
        /// </summary>
        protected void CreateLayoutBoxesFromContent(LayoutElementCollection fragmentList)
        {
            foreach (Paragraph element in ((Section)this.AssociatedDocumentElement).Blocks)
            {
                ParagraphLayoutBox paragraphLayoutBox = new ParagraphLayoutBox(element, this.DocumentCollection);
                fragmentList.Add(paragraphLayoutBox);
            }
        }

        /// <summary>
        /// Non-table boxes take the whole arrange width at offset 0. Tables use their last measured
        /// width, and the leftover space is split by alignment, with Left and Right swapped for
        /// right-to-left tables. Example: width 600 and table 400 leave 200, so Center gives 100,
        /// Right (LTR) gives 200 and Left (RTL) gives 200.
        /// </summary>
        internal static float GetBlockHorizontalPosition(
            LayoutBox layoutBox, float arrangeWidth, out float blockWidth)
        {
            float horizontalPos = 0;

            blockWidth = arrangeWidth;
            TableLayoutBox tableBox = layoutBox as TableLayoutBox;
            if (tableBox != null)
            {
                Table block = tableBox.AssociatedTable;
                blockWidth = tableBox.LastMeasuredSize.Width;

                RadHorizontalAlignment alignment = tableBox.AssociatedTable.HorizontalAlignment;
                float remainingSpace = Math.Max(0, arrangeWidth - blockWidth);
                switch (alignment)
                {
                    case RadHorizontalAlignment.Left:
                        horizontalPos = (block.FlowDirection == FlowDirection.LeftToRight) ? 0 : remainingSpace;
                        break;
                    case RadHorizontalAlignment.Center:
                        horizontalPos = remainingSpace / 2;
                        break;
                    case RadHorizontalAlignment.Right:
                        horizontalPos = (block.FlowDirection == FlowDirection.LeftToRight) ? remainingSpace : 0;
                        break;
                    default:
                        break;
                }
            }
       
            return horizontalPos;
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            // for fixed document size
            SizeF finalSectionSize = finalSize;

            DocumentLayoutBox documentBox = this.Parent as DocumentLayoutBox;
            // Paged mode always arranges to the section's page size, whatever size was passed in.
            if (documentBox.OwnerDocument.LayoutMode == DocumentLayoutMode.Paged)
            {
                finalSectionSize = this.AssociatedSection.ActualPageSize;
            }

            // With no children, the measured size is returned as it is.
            if (!this.ChildLayoutBoxes.HasChildren)
            {
                return this.DesiredSize;
            }

            var margins = this.GetPageMarginForLayoutMode();
            float leftPosition = margins.Left;
            // Children are stacked downward from the final top margin, which includes the header
            // height, matching what measure reserved.
            float topPosition = this.CalculateFinalTopPageMargin();

            foreach (LayoutBox child in this.ChildLayoutBoxes)
            {
                Block block = (Block)child.AssociatedDocumentElement;

                float leftMargin = leftPosition;
                leftMargin += block.LeftMargin;

                // The width for each block excludes both page margins and the block's own margins.
                float maxWidth = finalSectionSize.Width;
                maxWidth -= margins.Left + margins.Right;
                maxWidth -= block.LeftMargin + block.RightMargin;

                float blockWidth;
                leftMargin += SectionLayoutBox.GetBlockHorizontalPosition(child, maxWidth, out blockWidth);

                child.Arrange(new RectangleF(leftMargin, topPosition, blockWidth, child.DesiredSize.Height));
                topPosition += child.DesiredSize.Height;
            }

            // In flow mode the height is at least the bottom of the last arranged child.
            if (documentBox.OwnerDocument.LayoutMode != DocumentLayoutMode.Paged)
            {
                finalSectionSize.Height = Math.Max(finalSize.Height, topPosition);
            }

            return finalSectionSize;
        }

        /// <summary>
        /// Paged mode, or having no root document, uses the section's actual margins. Flow mode
        /// uses the document's flow padding.
        /// </summary>
        internal Padding GetPageMarginForLayoutMode()
        {
            var document = this.GetRootDocument();
            if (document == null || document.LayoutMode == DocumentLayoutMode.Paged)
            {
                return this.AssociatedSection.ActualPageMargin;
            }
            else
            {
                return document != null ? document.FlowModePadding : DocumentDefaultSettings.FLOW_MODE_PAGE_MARGIN;
            }
        }

        #region IBlockContainerLayoutBox Members

        /// <summary>
        /// The explicit interface members forward to layoutHelper or measureContext, so the helper
        /// can reach this box's state and measure pass.
        /// </summary>
        IEnumerable<FloatingBlockLayoutBox> IBlockContainerLayoutBox.GetFloatingBlocks()
        {
            return this.layoutHelper.GetFloatingBlocks();
        }

        RectangleF IBlockContainerLayoutBox.GetFloatingBoxLayoutRect(FloatingBlockLayoutBox floatingBox, ParagraphLayoutBox paragraphBox)
        {
            return this.layoutHelper.GetFloatingBoxLayoutRect(floatingBox, paragraphBox);
        }

        /// <summary>
        /// Lets the helper run a single measure pass directly, without the repeat loop or endnote
        /// placement.
        /// </summary>
        SizeF IBlockContainerLayoutBox.CallMeasureOverrideInternal(SizeF availableSize)
        {
            return this.MeasureOverrideInternal(availableSize);
        }

        IEnumerable<FloatingBlockLayoutBox> IBlockContainerLayoutBox.GetFloatingBlocksAffectingLayout(LayoutBox containerBox)
        {
            return this.layoutHelper.GetFloatingBlocksAffectingLayout(containerBox);
        }

        bool IBlockContainerLayoutBox.IsFragmentationSuspended()
        {
            return this.measureContext.IsFragmentationSuspended;
        }

        bool? IBlockContainerLayoutBox.CanGrowVertically(float desiredHeight)
        {
            return this.CanGrowVertically(desiredHeight);
        }

        #endregion

        internal IEnumerable<EndnoteRangeStart> GetEndnotes()
        {
            return this.measureContext.GetEndnotes();
        }

        internal NoteLayoutInfo GetEndnoteLayoutInfo(EndnoteRangeStart noteStart)
        {
            return this.measureContext.GetEndnoteLayoutInfo(noteStart);
        }

        internal IEnumerable<FootnoteRangeStart> GetFootnotes()
        {
            return this.measureContext.GetFootnotes();
        }

        internal NoteLayoutInfo GetFootnoteLayoutInfo(FootnoteRangeStart noteStart)
        {
            return this.measureContext.GetFootnoteLayoutInfo(noteStart);
        }

        /// <summary>
        /// The note body is measured before registration so its height is known when footnote
        /// height is added in growth checks. Paged mode uses the page width less margins.
        /// Registration happens whenever a root document exists, even if the note is null.
        /// </summary>
        internal void RegisterFootnoteBox(NoteStartMarkerLayoutBox noteBox)
        {
            RadDocument document = GetRootDocument();

            if (document != null)
            {
                Note note = noteBox.AssociatedNote.Note;
                if (note != null)
                {
                    SizeF availableSize = this.measureContext.AvailableSize;
                    if (document.LayoutMode == DocumentLayoutMode.Paged)
                    {
                        Padding pageMargins = this.AssociatedSection.ActualPageMargin;
                        availableSize.Width = this.AssociatedSection.ActualPageSize.Width - pageMargins.Horizontal;
                    }
                    note.Body.Measure(availableSize);
                }
                this.measureContext.RegisterFootnote(noteBox.AssociatedNote);
            }
        }

        internal void UnregisterFootnoteBox(NoteStartMarkerLayoutBox noteBox)
        {
            this.measureContext.UnregisterFootnote(noteBox.AssociatedNote);
        }

        /// <summary>
        /// This is a counter, so nested suspensions need an equal number of matching
        /// ResumeFootnoteRegistration calls.
        /// </summary>
        internal void SuspendFootnoteRegistration()
        {
            this.measureContext.FootnoteRegistrationSuspendedCount++;
        }

        internal void ResumeFootnoteRegistration()
        {
            this.measureContext.FootnoteRegistrationSuspendedCount--;
        }
    }
}
