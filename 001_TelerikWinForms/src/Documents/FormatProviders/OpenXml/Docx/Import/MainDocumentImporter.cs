/*
 * Reads the main document part into a paged RadDocument and splits the body into sections.
 * Paragraphs and tables collect in blocksBuffer. When a w:sectPr closes a section, its properties
 * are read into currentSection, the buffered blocks move into that section, the section joins the
 * document and a fresh section begins. Blocks left after the body closes go into the last section.
 * BuildDocumentFromBlocks is a flat path, used for header, footer and note parts, that reads every
 * block into a single section and applies no section breaks.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    internal class MainDocumentImporter : DocxPartImporterBase
    {
        /// <summary>
        /// Section whose properties BuildSection fills in. It enters Document.Sections only when
        /// SaveOldAndCreateNewSection adds it.
        /// </summary>
        private Section currentSection;

        /// <summary>
        /// Blocks read since the last section break. They join the section whose w:sectPr ends
        /// them, or the last section if no further w:sectPr follows.
        /// </summary>
        private List<Model.Block> blocksBuffer;
        /// <summary>
        /// Keyed by paragraph ListId. For each non-vanished body paragraph it holds how many
        /// vanished paragraphs came directly before it, whether or not the paragraph itself was
        /// added to the document.
        /// </summary>
        private readonly Dictionary<int, Dictionary<Paragraph, int>> paragraphNumbersToSkipInDocumentList;
        
        public Dictionary<int, Dictionary<Paragraph, int>> ParagraphNumbersToSkipInList 
        { 
            get 
            { 
                return this.paragraphNumbersToSkipInDocumentList; 
            }  
        }

        /// <summary>
        /// Returns the live buffer, not a copy, so changes made through it affect which blocks are
        /// moved into sections.
        /// </summary>
        public List<Model.Block> BlockBuffer 
        { 
            get 
            { 
                return this.blocksBuffer; 
            } 
        }

        /// <summary>
        /// Starts with one empty pending section that is not yet in Document.Sections. It joins the
        /// document only at the first section break.
        /// </summary>
        public MainDocumentImporter(DocxImporter reader)
            : base(reader)
        {
            this.Document = new RadDocument();
            this.Document.LayoutMode = DocumentLayoutMode.Paged;
            this.currentSection = new Section();
            this.blocksBuffer = new List<Model.Block>();
            this.paragraphNumbersToSkipInDocumentList = new Dictionary<int, Dictionary<Paragraph, int>>();
        }

        public override string PartPath
        {
            get
            {
                return "word\\document.xml";
            }
        }        

        public RadDocument Document { get; private set; }

        /// <summary>
        /// BuildSection sets this for a non-empty w:sectPr, and SaveOldAndCreateNewSection clears
        /// it. BuildBody checks it after every paragraph and closes the section when it is set.
        /// </summary>
        public bool CreateNewSection { get; set; }      

        /// <summary>
        /// Passed to the paragraph importers in BuildDocumentFromBlocks and to every TableImporter.
        /// BuildBody's paragraph importers do not receive it. It stays null unless a caller sets
        /// it.
        /// </summary>
        public DocumentWatermarkSettings WatermarkSettings { get; set; }

        /// <summary>
        /// Reads past the XML declaration onto the root element, which BuildDocument then requires
        /// to be w:document.
        /// </summary>
        public override void Import()
        {
            this.Reader.ReadXmlDeclaration();
            this.Reader.Read();

            this.BuildDocument();
        }

        /// <summary>
        /// Steps through the nodes under w:document and hands w:body to BuildBody. Any other node
        /// is passed over one read at a time.
        /// </summary>
        private void BuildDocument()
        {
            this.Reader.EnsureStartElementWithName("w:document");
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:document"))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:body"))
                {
                    this.BuildBody();
                }
            }
        }

        private void BuildBody()
        {
            // Counts vanished paragraphs since the last visible one. For example, with visible A,
            // hidden, hidden, visible B, A is recorded with 0, the count climbs to 2, B is
            // recorded with 2 and the count resets to 0.
            int consecutiveEmptyVanishedParagraphCount = 0;

            this.Reader.EnsureStartElementWithName("w:body");
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:body"))
                {
                    break;
                }

                if (this.Reader.IsElementWithName("w:p"))
                {
                    ParagraphImporter paragraphImporter = new ParagraphImporter(this.Reader, this.Document);
                    // Lets a w:sectPr inside this paragraph be imported along with it.
                    paragraphImporter.ShouldImportSectionProperties = true;
                    Paragraph paragraph = paragraphImporter.Import(null);

                    bool isVanished = false;
                    // The paragraph counts as visible unless its style yields true for Vanish.
                    paragraphImporter.Style.TryGetPropertyValue(StylePropertyKeys.Vanish, out isVanished);

                    // A vanished paragraph is only counted. It is never buffered and gets no entry
                    // in the skip dictionary.
                    if (isVanished)
                    {
                        consecutiveEmptyVanishedParagraphCount++;
                    }
                    else
                    {
                        this.AddParagraphNumbersToSkipInList(paragraph, consecutiveEmptyVanishedParagraphCount);
                        consecutiveEmptyVanishedParagraphCount = 0;

                        // The reader decides whether the paragraph is kept. The skip count above
                        // was already recorded either way.
                        if (this.Reader.ShouldAddParagraphToDocument(paragraph))
                        {
                            this.blocksBuffer.Add(paragraph);
                        }
                    }

                    // Checked for vanished and visible paragraphs alike, after the paragraph has
                    // been fully imported.
                    if (this.CreateNewSection)
                    {
                        this.SaveOldAndCreateNewSection();
                    }
                }
                else if (this.Reader.IsElementWithName("w:bookmarkStart"))
                {
                    // Range markers that sit directly in the body are not attached to any block
                    // here. They are queued on the reader's hanging lists instead.
                    this.Reader.HangingBookmarkStarts.Add(ParagraphImporter.ReadBookmarkRangeStart(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:bookmarkEnd"))
                {
                    this.Reader.HangingBookmarkEnds.Add(ParagraphImporter.ReadBookmarkRangeEnd(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:permStart"))
                {
                    this.Reader.HangingPermissionRangeStarts.Add(ParagraphImporter.ReadPermissionRangeStart(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:permEnd"))
                {
                    this.Reader.HangingPermissionRangeEnds.Add(ParagraphImporter.ReadPermissionRangeEnd(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:tbl"))
                {
                    // A body-level table goes to the buffer with no parent style and has no effect
                    // on the vanished count.
                    var table = this.BuildTable(null);
                    this.blocksBuffer.Add(table);
                }
                else if (this.Reader.IsElementWithName("w:sectPr"))
                {
                    // A body-level w:sectPr describes the section that its preceding blocks belong
                    // to. Its properties are read first, and then the buffered blocks are moved in
                    // and the section is saved. The save happens even when the element is empty.
                    this.BuildSection();
                    this.SaveOldAndCreateNewSection();
                }
            }

            // Covers blocks after the last section break, and bodies with no w:sectPr at all.
            this.FixMissingSection();
        }

        /// <summary>
        /// Replaces Document with a fresh one holding a single section and reads blocks straight
        /// into it until endElementName closes. There are no section breaks, vanish counts or skip
        /// entries on this path, and only bookmark markers are queued. If the input runs out before
        /// the end tag, the document keeps whatever was read.
        /// </summary>
        public void BuildDocumentFromBlocks(string endElementName)
        {
            this.Document = new RadDocument();
            var section = new Section();
            this.Document.Sections.Add(section);

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName(endElementName))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:p"))
                {
                    ParagraphImporter paragraphImporter = new ParagraphImporter(this.Reader, this.Document);
                    paragraphImporter.WatermarkSettings = this.WatermarkSettings;
                    Paragraph paragraph = paragraphImporter.Import(null);

                    if (this.Reader.ShouldAddParagraphToDocument(paragraph))
                    {
                        section.Blocks.Add(paragraph);
                    }
                }
                else if (this.Reader.IsElementWithName("w:bookmarkStart"))
                {
                    this.Reader.HangingBookmarkStarts.Add(ParagraphImporter.ReadBookmarkRangeStart(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:bookmarkEnd"))
                {
                    this.Reader.HangingBookmarkEnds.Add(ParagraphImporter.ReadBookmarkRangeEnd(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:tbl"))
                {
                    var table = this.BuildTable(null);
                    section.Blocks.Add(table);
                }
            }
        }

        private void AddParagraphNumbersToSkipInList(Paragraph paragraph, int numberToSkip)
        {
            // When no inner dictionary exists yet for this ListId, one is created before the add.
            // Adding the same paragraph twice under one ListId throws, because Dictionary.Add
            // rejects duplicate keys.
            Dictionary<Paragraph, int> dictionary = this.paragraphNumbersToSkipInDocumentList.GetValueOrNull(paragraph.ListId);

            if (dictionary == null)
            {
                this.paragraphNumbersToSkipInDocumentList.Add(paragraph.ListId, new Dictionary<Paragraph, int>());
            }

            this.paragraphNumbersToSkipInDocumentList[paragraph.ListId].Add(paragraph, numberToSkip);
        }

        /// <summary>
        /// parentStyle is null at both call sites.
        /// </summary>
        private Table BuildTable(Parsing.Style parentStyle)
        {
            TableImporter tableImporter = new TableImporter(this.Reader, this.Document);
            tableImporter.WatermarkSettings = this.WatermarkSettings;
            return tableImporter.Import(parentStyle);
        }

        /// <summary>
        /// Reads a w:sectPr into currentSection, filling its properties in place. Each header or
        /// footer reference creates an empty Header or Footer, queues it with its relationship on
        /// the reader's HeadersFootersToRead list and places it by type. At the end, the
        /// IsLinkedToPrevious flags are set for every slot.
        /// </summary>
        public void BuildSection()
        {
            // Each flag becomes true when this w:sectPr has its own reference of that kind. A true
            // flag makes the matching slot's IsLinkedToPrevious false.
            bool isFirstHeaderLinkedToPrevious = false;
            bool isFirstFooterLinkedToPrevious = false;
            bool isDefaultHeaderLinkedToPrevious = false;
            bool isDefaultFooterLinkedToPrevious = false;
            bool isEvenHeaderLinkedToPrevious = false;
            bool isEvenFooterLinkedToPrevious = false;

            this.Reader.EnsureStartElementWithName("w:sectPr");
            // A self-closing w:sectPr has nothing to read and does not set CreateNewSection, so
            // the current section keeps its properties unchanged.
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            this.CreateNewSection = true;
            SectionProperties sectionProperties = (SectionProperties)this.currentSection.Properties;
            
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:sectPr"))
                {
                    break;
                }

                if (this.Reader.IsStartElementWithName("w:type"))
                {
                    this.ReadSectionType(sectionProperties);
                }
                else if (this.Reader.IsStartElementWithName("w:pgSz"))
                {
                    this.ReadSectionPageSize(sectionProperties);
                }
                else if (this.Reader.IsStartElementWithName("w:pgMar"))
                {
                    this.ReadSectionPageMargins(sectionProperties);
                }
                else if (this.Reader.IsStartElementWithName("w:pgNumType"))
                {
                    this.ReadSectionPageNumType(this.currentSection);
                }
                else if (this.Reader.IsStartElementWithName("w:headerReference"))
                {
                    var relationId = this.Reader.GetStringAttribute("r:id");
                    var referenceType = this.Reader.GetStringAttribute("w:type");
                    PartRelationship relation = this.Reader.GetRelationByID(relationId);
                    Header header = new Header();
                    // The header's content is not read here. Only the pair of relationship and
                    // header is queued on the reader.
                    this.Reader.HeadersFootersToRead.Add(new Tuple<PartRelationship, HeaderFooterBase>(relation, header));

                    // A type other than default, first or even leaves the header unplaced,
                    // although it was already queued.
                    switch (referenceType)
                    {
                        case "default":
                            this.currentSection.Headers.Default = header;
                            isDefaultHeaderLinkedToPrevious = true;
                            break;
                        case "first":
                            this.currentSection.Headers.First = header;
                            isFirstHeaderLinkedToPrevious = true;
                            break;
                        case "even":
                            this.currentSection.Headers.Even = header;
                            isEvenHeaderLinkedToPrevious = true;
                            break;
                        default:
                            break;
                    }
                }
                else if (this.Reader.IsElementWithName("w:footerReference"))
                {
                    var relationId = this.Reader.GetStringAttribute("r:id");
                    var referenceType = this.Reader.GetStringAttribute("w:type");
                    PartRelationship relation = this.Reader.GetRelationByID(relationId);
                    Footer footer = new Footer();
                    // Queued in the same way as headers. A type other than default, first or even
                    // is queued but not placed.
                    this.Reader.HeadersFootersToRead.Add(new Tuple<PartRelationship, HeaderFooterBase>(relation, footer));

                    switch (referenceType)
                    {
                        case "default":
                            this.currentSection.Footers.Default = footer;
                            isDefaultFooterLinkedToPrevious = true;
                            break;
                        case "first":
                            this.currentSection.Footers.First = footer;
                            isFirstFooterLinkedToPrevious = true;
                            break;
                        case "even":
                            this.currentSection.Footers.Even = footer;
                            isEvenFooterLinkedToPrevious = true;
                            break;
                        default:
                            break;
                    }
                }
                else if (this.Reader.IsElementWithName("w:titlePg"))
                {
                    // The flag is set by the element's presence alone; no w:val attribute is
                    // checked.
                    this.currentSection.HasDifferentFirstPageHeaderFooter = true;
                }
                else if (this.Reader.IsStartElementWithName("w:footnotePr"))
                {
                    this.ReadSectionFootnoteProperties(sectionProperties);
                }
                else if (this.Reader.IsStartElementWithName("w:endnotePr"))
                {
                    this.ReadSectionEndnoteProperties(sectionProperties);
                }
                else if (this.Reader.IsStartElementWithName("w:sectPrChange"))
                {
                    // A tracked change to the section's properties is read into
                    // OriginalProperties, not into the live properties.
                    this.ImportOriginalSectionProperties(this.currentSection);
                }
            }

            // Sections.Count is the number of sections already saved. While the first section is
            // read the count is 0, so none of its IsLinkedToPrevious flags is touched.
            if (this.Document.Sections.Count > 0)
            {
                // A Default slot without its own reference links to the previous section. First
                // and Even link only if the section also uses a distinct first page, or the
                // document uses even and odd headers; otherwise they are unlinked. For example,
                // with a distinct first page and only a default header reference, Default gets
                // false and First gets true.
                if (!isDefaultHeaderLinkedToPrevious)
                {
                    this.currentSection.Headers.Default.IsLinkedToPrevious = true;
                }
                else
                {
                    this.currentSection.Headers.Default.IsLinkedToPrevious = false;
                }

                if (!isFirstHeaderLinkedToPrevious && this.currentSection.HasDifferentFirstPageHeaderFooter)
                {
                    this.currentSection.Headers.First.IsLinkedToPrevious = true;
                }
                else
                {
                    this.currentSection.Headers.First.IsLinkedToPrevious = false;
                }

                // Uses the document-wide even/odd flag as it stands at the moment this w:sectPr is
                // parsed.
                if (!isEvenHeaderLinkedToPrevious && this.Document.HasDifferentEvenAndOddHeadersFooters)
                {
                    this.currentSection.Headers.Even.IsLinkedToPrevious = true;
                }
                else
                {
                    this.currentSection.Headers.Even.IsLinkedToPrevious = false;
                }

                // The footer slots follow the same rules as the header slots above, using the
                // footer flags.
                if (!isDefaultFooterLinkedToPrevious)
                {
                    this.currentSection.Footers.Default.IsLinkedToPrevious = true;
                }
                else
                {
                    this.currentSection.Footers.Default.IsLinkedToPrevious = false;
                }

                if (!isFirstFooterLinkedToPrevious && this.currentSection.HasDifferentFirstPageHeaderFooter)
                {
                    this.currentSection.Footers.First.IsLinkedToPrevious = true;
                }
                else
                {
                    this.currentSection.Footers.First.IsLinkedToPrevious = false;
                }

                if (!isEvenFooterLinkedToPrevious && this.Document.HasDifferentEvenAndOddHeadersFooters)
                {
                    this.currentSection.Footers.Even.IsLinkedToPrevious = true;
                }
                else
                {
                    this.currentSection.Footers.Even.IsLinkedToPrevious = false;
                }
            }
        }

        /// <summary>
        /// Reads the revision info on w:sectPrChange, then reads the nested w:sectPr into a new
        /// SectionProperties stored as OriginalProperties. Only type, page size, margins, and
        /// footnote and endnote settings are read there; w:pgNumType is passed over.
        /// </summary>
        private void ImportOriginalSectionProperties(Section section)
        {
            this.Reader.EnsureStartElementWithName("w:sectPrChange");

            RevisionInfo revisionInfo = OpenXmlHelper.ReadRevisionInfo(this.Reader);

            // Expects the nested w:sectPr to be the very next node after the w:sectPrChange start
            // tag.
            this.Reader.Read();
            this.Reader.EnsureStartElementWithName("w:sectPr");

            section.RevisionInfo = revisionInfo;
            SectionProperties sectionProperties = new SectionProperties();
            section.OriginalProperties = sectionProperties;

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:sectPr"))
                {
                    break;
                }

                if (this.Reader.IsElementWithName("w:type"))
                {
                    this.ReadSectionType(sectionProperties);
                }
                else if (this.Reader.IsElementWithName("w:pgSz"))
                {
                    this.ReadSectionPageSize(sectionProperties);
                }
                else if (this.Reader.IsElementWithName("w:pgMar"))
                {
                    this.ReadSectionPageMargins(sectionProperties);
                }
                else if (this.Reader.IsElementWithName("w:pgNumType"))
                {
                }
                else if (this.Reader.IsStartElementWithName("w:footnotePr"))
                {
                    this.ReadSectionFootnoteProperties(sectionProperties);
                }
                else if (this.Reader.IsStartElementWithName("w:endnotePr"))
                {
                    this.ReadSectionEndnoteProperties(sectionProperties);
                }
            }

            // Compares against the live properties as they stand at this point, so a live property
            // read later in BuildSection's loop does not take part. When the two match, the change
            // record is dropped by clearing the revision info.
            if (section.Properties.HasSameLocalValues(sectionProperties))
            {
                section.ClearRevisionInfo();
            }
        }

        /// <summary>
        /// Moves the buffered blocks into currentSection, appends it to the document and starts a
        /// new empty section. A section is appended even when nothing was buffered, so two w:sectPr
        /// in a row produce an empty section.
        /// </summary>
        private void SaveOldAndCreateNewSection()
        {
            if (this.currentSection != null)
            {
                this.currentSection.Blocks.AddRange(this.blocksBuffer);
                this.blocksBuffer.Clear();
                this.Document.Sections.Add(this.currentSection);
            }

            this.currentSection = new Section();
            this.CreateNewSection = false;
        }

        /// <summary>
        /// Appends leftover blocks to the last saved section, creating one if none exists. With an
        /// empty buffer nothing changes, so a body with no blocks and no w:sectPr leaves the
        /// document with no sections.
        /// </summary>
        private void FixMissingSection()
        {
            if (this.blocksBuffer.Count > 0)
            {
                if (this.Document.Sections.Count == 0)
                {
                    this.Document.Sections.Add(new Section());
                }

                this.Document.Sections.Last.Blocks.AddRange(this.blocksBuffer);
                this.blocksBuffer.Clear();
            }
        }

        /// <summary>
        /// Maps w:val of oddPage and evenPage to break types. Any other value, or a missing
        /// attribute, leaves PreviousSectionBreakType unchanged.
        /// </summary>
        private void ReadSectionType(SectionProperties sectionProperties)
        {
            this.Reader.EnsureStartElementWithName("w:type");

            if (this.Reader.HasAttribute("w:val"))
            {
                string value = this.Reader.GetStringValue();
                switch (value)
                {
                    case "oddPage":
                        sectionProperties.PreviousSectionBreakType = SectionBreakType.OddPage;
                        break;
                    case "evenPage":
                        sectionProperties.PreviousSectionBreakType = SectionBreakType.EvenPage;
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Reads width and height with GetTwipToDipFAttribute. For orient="landscape", where the
        /// stored w is greater than h, the swap below stores a PageSize whose width is the smaller
        /// of the two.
        /// </summary>
        private void ReadSectionPageSize(SectionProperties sectionProperties)
        {
            this.Reader.EnsureStartElementWithName("w:pgSz");

            float w = 0;
            float h = 0;

            w = this.Reader.GetTwipToDipFAttribute("w:w");
            h = this.Reader.GetTwipToDipFAttribute("w:h");

            string orientValue;
            if (this.Reader.HasAttribute("w:orient"))
            {
                orientValue = this.Reader.GetStringAttribute("w:orient");
                if (orientValue == "landscape")
                {
                    sectionProperties.PageOrientation = PageOrientation.Rotate90;
                }
            }

            // Tests PageOrientation, not orientValue, so properties that were already Rotate90 are
            // also swapped even without an orient attribute.
            if (sectionProperties.PageOrientation == PageOrientation.Rotate90)
            {
                sectionProperties.PageSize = new Telerik.WinControls.RichTextEditor.UI.Size(h, w);
            }
            else
            {
                sectionProperties.PageSize = new Telerik.WinControls.RichTextEditor.UI.Size(w, h);
            }

        }

        /// <summary>
        /// Each missing page margin falls back to the matching field of a new Padding. Each missing
        /// header or footer distance falls back to 48. Every converted value is truncated to int.
        /// </summary>
        private void ReadSectionPageMargins(SectionProperties sectionProperties)
        {
            this.Reader.EnsureStartElementWithName("w:pgMar");

            Padding margins = new Padding();
            margins.Top = (int)this.Reader.GetTwipToDipFAttribute("w:top", margins.Top);
            margins.Bottom = (int)this.Reader.GetTwipToDipFAttribute("w:bottom", margins.Bottom);
            margins.Left = (int)this.Reader.GetTwipToDipFAttribute("w:left", margins.Left);
            margins.Right = (int)this.Reader.GetTwipToDipFAttribute("w:right", margins.Right);

            sectionProperties.HeaderTopMargin = (int)this.Reader.GetTwipToDipFAttribute("w:header", 48);
            sectionProperties.FooterBottomMargin = (int)this.Reader.GetTwipToDipFAttribute("w:footer", 48);

            sectionProperties.ActualPageMargin = margins;
        }

        /// <summary>
        /// Only w:start is read. Without it, FirstPageNumber is left unchanged.
        /// </summary>
        private void ReadSectionPageNumType(Section sectionProperties)
        {
            this.Reader.EnsureStartElementWithName("w:pgNumType");
            
            if (this.Reader.HasAttribute("w:start"))
            {
                var pageNumber = this.Reader.GetIntAttribute("w:start");
                sectionProperties.FirstPageNumber = pageNumber;
            }
        }

        /// <summary>
        /// Reads the numFmt, numStart and numRestart children into the footnote settings until
        /// w:footnotePr closes. Any other child is passed over.
        /// </summary>
        private void ReadSectionFootnoteProperties(SectionProperties sectionProperties)
        {
            this.Reader.EnsureStartElementWithName("w:footnotePr");
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:footnotePr"))
                {
                    break;
                }

                if (this.Reader.IsElementWithName("w:numFmt"))
                {
                    string numFmt = this.Reader.GetStringValue();
                    sectionProperties.FootnotesNumberingFormat =
                        OpenXmlHelper.GetListNumberingFormatFromString(numFmt);
                }
                else if (this.Reader.IsElementWithName("w:numStart"))
                {
                    sectionProperties.FootnotesFirstNumber = this.Reader.GetIntValue();
                }
                else if (this.Reader.IsElementWithName("w:numRestart"))
                {
                    string numRestart = this.Reader.GetStringValue();
                    sectionProperties.FootnotesNumberingRestartType = OpenXmlHelper.ConvertStringToNumberingRestartType(numRestart);
                }
            }
        }

        /// <summary>
        /// Same steps as the footnote reader, writing to the endnote settings instead.
        /// </summary>
        private void ReadSectionEndnoteProperties(SectionProperties sectionProperties)
        {
            this.Reader.EnsureStartElementWithName("w:endnotePr");
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:endnotePr"))
                {
                    break;
                }

                if (this.Reader.IsElementWithName("w:numFmt"))
                {
                    string numFmt = this.Reader.GetStringValue();
                    sectionProperties.EndnotesNumberingFormat =
                        OpenXmlHelper.GetListNumberingFormatFromString(numFmt);
                }
                else if (this.Reader.IsElementWithName("w:numStart"))
                {
                    sectionProperties.EndnotesFirstNumber = this.Reader.GetIntValue();
                }
                else if (this.Reader.IsElementWithName("w:numRestart"))
                {
                    string numRestart = this.Reader.GetStringValue();
                    sectionProperties.EndnotesNumberingRestartType = OpenXmlHelper.ConvertStringToNumberingRestartType(numRestart);
                }
            }
        }
    }
}
