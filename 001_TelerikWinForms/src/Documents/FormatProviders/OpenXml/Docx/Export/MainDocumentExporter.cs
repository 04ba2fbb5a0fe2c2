/*
 * Writes the main document part of a DOCX package. Export first registers fixed relationships to
 * the styles, numbering, comments, settings, theme, footnotes, endnotes and custom XML parts. It
 * then walks every block of every section inside document/body, sending paragraphs to a
 * ParagraphExporter and tables to a TableExporter. Before each block the
 * shouldExportSectionProperties field is recomputed and copied into the paragraph exporter, so a
 * non-last section's break travels with its last paragraph. The last section's properties are
 * written once after all blocks, and every opened element is closed in a finally block.
 */
using System;
using System.Linq;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    /// <summary>
    /// DOCX exporter for the main document part
    /// </summary>
    internal class MainDocumentExporter : DocxPartExporterBase
    {
        /// <summary>
        /// Tree whose sections Export walks. When NotesExporter creates this class, it is the
        /// note's body, and only ExportBlock is called on it.
        /// </summary>
        private readonly RadDocument document;
        private readonly TableExporter tableExporter;
        private readonly ParagraphExporter paragraphExporter;
        /// <summary>
        /// True only while the last block of a section that is not the document's last section is
        /// being exported. ExportParagraph copies it into the paragraph exporter.
        /// </summary>
        private bool shouldExportSectionProperties;
        /// <summary>
        /// Gets path of the exporter document part.
        /// Cannot be null or empty string.
        /// All Office Open XML physical parts are identified by a part name. 
        /// This is a URI that locates a part within the package.
        /// </summary>
        public override string PartPath
        {
            get
            {
                return "word\\document.xml";
            }
        }

        /// <summary>
        /// Watermark handed to the next paragraph that is not inside a table cell, then cleared by
        /// ExportParagraph, so only one such paragraph receives it.
        /// </summary>
        public DocumentWatermarkSettings WatermarkSettings
        {
            get;
            set;
        }

        public ExportContext Context
        {
            get
            {
                return this.Writer.Context;
            }
        }

        public MainDocumentExporter(DocxExporter writer, RadDocument document)
            : base(writer)
        {
            // Both helper exporters write through the same DocxExporter as this class, so their
            // output lands inside the elements opened here.
            this.document = document;
            this.tableExporter = new TableExporter(this.Writer);
            this.paragraphExporter = new ParagraphExporter(this.Writer);
        }

        public override void Export()
        {
            // These relationship IDs are fixed strings. Header and footer relationships are
            // registered later, during section export, with IDs from OpenXmlHelper.GetRelationID.
            this.Writer.RegisterPartRelationship("rStyle", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/styles", "styles.xml");
            this.Writer.RegisterPartRelationship("rNumbering", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/numbering", "numbering.xml");
            this.Writer.RegisterPartRelationship("rComments", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/comments", "comments.xml");
            this.Writer.RegisterPartRelationship("rSettings", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/settings", "settings.xml");
            this.Writer.RegisterPartRelationship("rTheme", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/theme", "theme/theme1.xml");
            this.Writer.RegisterPartRelationship("rFootnotes", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/footnotes", "footnotes.xml");
            this.Writer.RegisterPartRelationship("rEndnotes", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/endnotes", "endnotes.xml");
            this.Writer.RegisterPartRelationship("rId1", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/customXml", "../customXml/item1.xml");

            this.Writer.WriteWmlStartElement("document");
            try
            {
                this.Writer.WriteWmlStartElement("body");
                try
                {
                    foreach (var section in this.document.Sections)
                    {
                        // Compared by Equals against the collection's Last, so the flag is set for
                        // the section that matches the final one.
                        bool isLastSection = this.document.Sections.Last.Equals(section);
                        foreach (var block in section.Blocks)
                        {
                            bool isLastBlock = section.Blocks.Last.Equals(block);
                            // Example: section A has three blocks and B has two. A's third block
                            // gets true, while A's first two and all of B's get false, because B's
                            // properties are written at body level below instead.
                            this.shouldExportSectionProperties = isLastSection && isLastBlock ? false : isLastBlock;
                            this.ExportBlock(block);
                        }
                    }

                    // The last section's sectPr is written as a direct child of body, after every
                    // block, rather than inside a paragraph.
                    this.ExportSectionProperties(document.Sections.Last);
                }
                finally
                {
                    // Runs even if block export throws, so body and document stay balanced in the
                    // writer's nesting.
                    this.Writer.WriteEndElement(); //body
                }
            }
            finally
            {
                this.Writer.WriteEndElement(); //document
            }
        }

        /// <summary>
        /// Public so other exporters can write blocks through this instance. A block that is
        /// neither a Paragraph nor a Table produces no output.
        /// </summary>
        public void ExportBlock(Block block)
        {
            if (block is Paragraph)
            {
                this.ExportParagraph((Paragraph)block);
                return;
            }
            if (block is Table)
            {
                this.ExportTable((Table)block);
            }
        }

        private void ExportTable(Table table)
        {
            this.tableExporter.Export(this, table);
        }

        /// <summary>
        /// Child order inside sectPr is: header/footer references and titlePg, then type, page
        /// size, margins and note settings, then pgNumType, then any sectPrChange.
        /// </summary>
        public void ExportSectionProperties(Section section)
        {
            this.Writer.WriteWmlStartElement("sectPr");
            try
            {
                // The section's Properties are cast to SectionProperties, which supplies every
                // value written below.
                SectionProperties sectionStyle = (SectionProperties)section.Properties;
                // Besides writing references, this registers a relationship and queues a separate
                // part for each header or footer that is not linked to the previous section.
                this.ExportSectionHeadersFooters(section);

                this.ExportCommonSectionProperties(sectionStyle);
                // Page numbering is written only when FirstPageNumber has a value of zero or more.
                // For example, 0 writes start="0", while -1 or no value writes nothing.
                if (section.FirstPageNumber != null && 0 <= section.FirstPageNumber && section.FirstPageNumber != null)
                {
                    this.Writer.WriteWmlStartElement("pgNumType");
                    this.Writer.WriteWmlAttribute("start", (int)section.FirstPageNumber);
                    this.Writer.WriteEndElement();
                }

                // With tracked changes, the pre-change properties are nested after the current
                // ones so the revision can be reverted.
                if (sectionStyle.HasRevisions)
                {
                    this.ExportOriginalSectionProperties(
                        (SectionProperties)sectionStyle.OriginalProperties,
                        sectionStyle.RevisionInfo);
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes sectPrChange with author and date info from WriteRevisionInfo, wrapping a nested
        /// sectPr of the original values.
        /// </summary>
        private void ExportOriginalSectionProperties(SectionProperties sectionProperties, RevisionInfo revisionInfo)
        {
            this.Writer.WriteWmlStartElement("sectPrChange");
            try
            {
                OpenXmlHelper.WriteRevisionInfo(revisionInfo, this.Writer);

                this.Writer.WriteWmlStartElement("sectPr");
                try
                {
                    // The original sectPr holds only the common properties, without header/footer
                    // references or page numbering.
                    this.ExportCommonSectionProperties(sectionProperties);
                }
                finally
                {
                    this.Writer.WriteEndElement();
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes type, pgSz, pgMar, footnotePr and endnotePr in this fixed order. The current and
        /// original section property blocks both use it.
        /// </summary>
        private void ExportCommonSectionProperties(SectionProperties sectionProperties)
        {
            this.ExportSectionType(sectionProperties);
            this.ExportSectionPageSize(sectionProperties);
            this.ExportSectionPageMargins(sectionProperties);
            this.ExportSectionFootnotesProperties(sectionProperties);
            this.ExportSectionEndnotesProperties(sectionProperties);
        }

        private void ExportSectionFootnotesProperties(SectionProperties sectionProperties)
        {
            // The element is emitted if any one of the three note settings differs from its
            // default source. For example, only a changed numbering format yields a footnotePr
            // holding just numFmt.
            bool shouldExportFootnotesProperties =
                this.ShouldExportSectionNoteProperty(Section.FootnotesFirstNumberProperty, sectionProperties) ||
                this.ShouldExportSectionNoteProperty(Section.FootnotesNumberingFormatProperty, sectionProperties) ||
                this.ShouldExportSectionNoteProperty(Section.FootnotesNumberingRestartTypeProperty, sectionProperties);
            if (!shouldExportFootnotesProperties)
            {
                return;
            }

            this.Writer.WriteWmlStartElement("footnotePr");
            try
            {
                // Each child is re-checked on its own, so settings left at their default source
                // are omitted from inside footnotePr.
                if (this.ShouldExportSectionNoteProperty(Section.FootnotesFirstNumberProperty, sectionProperties))
                {
                    this.Writer.WriteWmlValue("numStart", sectionProperties.FootnotesFirstNumber);
                }

                if (this.ShouldExportSectionNoteProperty(Section.FootnotesNumberingFormatProperty, sectionProperties))
                {
                    this.Writer.WriteWmlValue(
                        "numFmt",
                        OpenXmlHelper.GetListNumberingFormat(sectionProperties.FootnotesNumberingFormat));
                }

                if (this.ShouldExportSectionNoteProperty(
                    Section.FootnotesNumberingRestartTypeProperty, sectionProperties))
                {
                    this.Writer.WriteWmlValue(
                        "numRestart",
                        OpenXmlHelper.ConvertNumberingRestartTypeToString(
                        sectionProperties.FootnotesNumberingRestartType));
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportSectionEndnotesProperties(SectionProperties sectionProperties)
        {
            // Same rule as the footnote version: endnotePr is written only when at least one
            // endnote setting is not at its default source.
            bool shouldExportFootnotesProperties =
                this.ShouldExportSectionNoteProperty(Section.EndnotesFirstNumberProperty, sectionProperties) ||
                this.ShouldExportSectionNoteProperty(Section.EndnotesNumberingFormatProperty, sectionProperties) ||
                this.ShouldExportSectionNoteProperty(Section.EndnotesNumberingRestartTypeProperty, sectionProperties);
            if (!shouldExportFootnotesProperties)
            {
                return;
            }

            this.Writer.WriteWmlStartElement("endnotePr");
            try
            {
                if (this.ShouldExportSectionNoteProperty(Section.EndnotesFirstNumberProperty, sectionProperties))
                {
                    this.Writer.WriteWmlValue("numStart", sectionProperties.EndnotesFirstNumber);
                }

                if (this.ShouldExportSectionNoteProperty(Section.EndnotesNumberingFormatProperty, sectionProperties))
                {
                    this.Writer.WriteWmlValue(
                        "numFmt",
                        OpenXmlHelper.GetListNumberingFormat(sectionProperties.EndnotesNumberingFormat));
                }

                if (this.ShouldExportSectionNoteProperty(Section.EndnotesNumberingRestartTypeProperty, sectionProperties))
                {
                    this.Writer.WriteWmlValue(
                        "numRestart",
                        OpenXmlHelper.ConvertNumberingRestartTypeToString(
                        sectionProperties.EndnotesNumberingRestartType));
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Returns true when the property's value comes from anywhere other than the default, such
        /// as a local or style value.
        /// </summary>
        private bool ShouldExportSectionNoteProperty(
            IStylePropertyDefinition property,
            SectionProperties sectionProperties)
        {
            return sectionProperties.GetStyleProperty(property).ValueSource != RadValueSource.Default;
        }

        /// <summary>
        /// Gets a fresh header or footer ID from the writer and builds an exporter for that part.
        /// It then registers a relationship from this part to "&lt;id&gt;.xml", queues the exporter
        /// for later writing, and writes the headerReference or footerReference pointing at that
        /// relationship.
        /// </summary>
        private void ExportHeaderFooterReference(HeaderFooterBase headerFooter, string type)
        {
            bool isHeader = headerFooter is Header;
            // Headers and footers draw IDs from separate writer counters, so each call consumes
            // the next ID of its kind.
            string headerFooterID = isHeader ? this.Writer.GetNextHeaderID() : this.Writer.GetNextFooterID();

            var headerFooterExporter = new HeaderFooterExporter(this.Writer, headerFooterID, headerFooter);
            // Only headers carry a watermark into their part; footers get null.
            headerFooterExporter.WatermarkSettings = isHeader ? ((Header)headerFooter).WatermarkSettings : null;

            string headerFooterRelationID = OpenXmlHelper.GetRelationID(headerFooterID);
            string headerFooterRelationshiptype = "http://schemas.openxmlformats.org/officeDocument/2006/relationships/" + (isHeader ? "header" : "footer");
            this.Writer.RegisterPartRelationship(headerFooterRelationID, headerFooterRelationshiptype, headerFooterExporter.HeaderFooterID + ".xml");

            // The header or footer content is not written here; the writer exports the queued part
            // later.
            this.Writer.AddHeaderFooterToExport(headerFooterExporter);

            if (isHeader)
            {
                this.Writer.WriteWmlStartElement("headerReference");
                this.Writer.WriteAttributeString("r", "id", "http://schemas.openxmlformats.org/officeDocument/2006/relationships", headerFooterRelationID);
                this.Writer.WriteWmlAttribute("type", type);
                this.Writer.WriteEndElement();
            }
            else
            {
                this.Writer.WriteWmlStartElement("footerReference");
                this.Writer.WriteAttributeString("r", "id", "http://schemas.openxmlformats.org/officeDocument/2006/relationships", headerFooterRelationID);
                this.Writer.WriteWmlAttribute("type", type);
                this.Writer.WriteEndElement();
            }
        }

        private void ExportSectionHeadersFooters(Section section)
        {
            // A header or footer linked to the previous section gets no reference, so it continues
            // to use the earlier section's one. References are written in first, default, even
            // order, header before footer in each pair.
            if (!section.Headers.First.IsLinkedToPrevious)
            {
                this.ExportHeaderFooterReference(section.Headers.First, "first");
            }

            if (!section.Footers.First.IsLinkedToPrevious)
            {
                this.ExportHeaderFooterReference(section.Footers.First, "first");
            }

            if (!section.Headers.Default.IsLinkedToPrevious)
            {
                this.ExportHeaderFooterReference(section.Headers.Default, "default");
            }

            if (!section.Footers.Default.IsLinkedToPrevious)
            {
                this.ExportHeaderFooterReference(section.Footers.Default, "default");
            }

            if (!section.Headers.Even.IsLinkedToPrevious)
            {
                this.ExportHeaderFooterReference(section.Headers.Even, "even");
            }

            if (!section.Footers.Even.IsLinkedToPrevious)
            {
                this.ExportHeaderFooterReference(section.Footers.Even, "even");
            }

            // titlePg is an empty element whose presence marks the section as having a separate
            // first-page header and footer.
            if (section.HasDifferentFirstPageHeaderFooter)
            {
                this.Writer.WriteWmlStartElement("titlePg");
                this.Writer.WriteEndElement();
            }
        }

        private void ExportSectionType(SectionProperties sectionProperties)
        {
            this.Writer.WriteWmlStartElement("type");
            try
            {
                // Any break type other than EvenPage or OddPage is written as "nextPage".
                string typeValue = "nextPage";
                switch (sectionProperties.PreviousSectionBreakType)
                {
                    case SectionBreakType.EvenPage:
                        typeValue = "evenPage";
                        break;
                    case SectionBreakType.OddPage:
                        typeValue = "oddPage";
                        break;
                }
                this.Writer.WriteWmlAttribute("val", typeValue);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportSectionPageSize(SectionProperties sectionProperties)
        {
            this.Writer.WriteWmlStartElement("pgSz");
            try
            {
                // ActualPageSize is in device-independent units (1/96 inch), converted below to
                // twips (1/1440 inch). For example, a width of 816 becomes 12240.
                SizeF measurments = sectionProperties.ActualPageSize;
                this.Writer.WriteWmlAttribute("w", (double)Unit.DipToTwipF(measurments.Width));
                this.Writer.WriteWmlAttribute("h", (double)Unit.DipToTwipF(measurments.Height));
                // Only Rotate90 adds orient="landscape". Width and height are written as they are,
                // without swapping.
                if (sectionProperties.PageOrientation == PageOrientation.Rotate90)
                {
                    this.Writer.WriteWmlAttribute("orient", "landscape");
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportSectionPageMargins(SectionProperties sectionProperties)
        {
            this.Writer.WriteWmlStartElement("pgMar");
            try
            {
                this.Writer.WriteWmlAttribute("bottom", (double)Unit.DipToTwipF(sectionProperties.ActualPageMargin.Bottom));
                this.Writer.WriteWmlAttribute("top", (double)Unit.DipToTwipF(sectionProperties.ActualPageMargin.Top));
                this.Writer.WriteWmlAttribute("right", (double)Unit.DipToTwipF(sectionProperties.ActualPageMargin.Right));
                this.Writer.WriteWmlAttribute("left", (double)Unit.DipToTwipF(sectionProperties.ActualPageMargin.Left));
                // The header and footer distances are written only when they differ from 48; a
                // value of exactly 48 leaves the attribute out.
                if (sectionProperties.HeaderTopMargin != 48)
                {
                    this.Writer.WriteWmlAttribute("header", (double)Unit.DipToTwipF(sectionProperties.HeaderTopMargin));
                }
                if (sectionProperties.FooterBottomMargin != 48)
                {
                    this.Writer.WriteWmlAttribute("footer", (double)Unit.DipToTwipF(sectionProperties.FooterBottomMargin));
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportParagraph(Paragraph paragraph)
        {
            // The section-break flag set by Export for the current block is passed on for this
            // paragraph.
            this.paragraphExporter.ShouldExportSectionProperties = this.shouldExportSectionProperties;
            // Paragraphs inside table cells leave the paragraph exporter's watermark as it stands.
            // The first other paragraph takes the pending watermark, and clearing it here means
            // later paragraphs receive null.
            if (!(paragraph.Parent is TableCell))
            {
                this.paragraphExporter.WatermarkSettings = this.WatermarkSettings;
                this.WatermarkSettings = null;
            }
            
            // For a list paragraph whose list is found, ExportVanishParagraph runs once per number
            // given by GetNumberSkip before the paragraph itself. For example, a skip of 2 gives
            // two such calls, then the normal export.
            if (paragraph.IsInList)
            {
                DocumentList list = this.document.ListManager.GetDocumentListById(paragraph.ListId);
                if (list != null)
                {
                    int numberSkip = list.GetNumberSkip(paragraph);
                    for (int i = 0; i < numberSkip; i++)
                    {
                        this.paragraphExporter.ExportVanishParagraph(paragraph);
                    }
                }
            }

            // Always runs, whether or not the paragraph is in a list or its list was found.
            this.paragraphExporter.Export(paragraph);
        }
    }
}
