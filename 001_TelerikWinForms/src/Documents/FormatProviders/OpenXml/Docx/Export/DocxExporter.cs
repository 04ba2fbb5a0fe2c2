using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;
using Telerik.WinControls.Zip;
using Telerik.WinForms.Documents.FormatProviders.Utils;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Themes;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    class DocxExporter
    {
        /// <summary>
        /// Holds the document returned by PrepareDocumentWithFieldsForExport, which may differ from
        /// the one passed to the constructor; every part exporter receives this one.
        /// </summary>
        RadDocument document;

        ZipArchive archive;
        /// <summary>
        /// Set for the duration of one part's Export; every Write* method goes through it, so those
        /// methods are only meaningful while AddXmlContentToPackage is running an exporter.
        /// </summary>
        XmlWriter currentContentWriter;
        /// <summary>
        /// A set, so registering the same extension twice keeps a single entry; seeded with "xml"
        /// and "rels" and exposed through GetUsedExtensions.
        /// </summary>
        HashSet<string> usedExtensions;
        /// <summary>
        /// Non-null only inside AddXmlContentWithRelationsToPackage; RegisterPartRelationship
        /// writes into it, so relationships can only be registered while such a part is being
        /// exported.
        /// </summary>
        PartRelationsExporter currentRelationsExporter;

        /// <summary>
        /// Counters for GetNextImageID, GetNextHeaderID, GetNextFooterID and GetImageUniqueID; each
        /// hands out its current value and then increments, starting from 0.
        /// </summary>
        int imageLastID;
        int headerLastID;
        int footerLastID;
        int imageUniqueLastID;

        /// <summary>
        /// Filled through AddHeaderFooterToExport and read by the loop in Export, so an exporter
        /// must be added before that loop reaches its end to be written.
        /// </summary>
        List<HeaderFooterExporter> headersFootersToExport;
        List<NoteRangeStartBase> footnotesToExport;
        List<NoteRangeStartBase> endnotesToExport;
        /// <summary>
        /// Shared write time for all zip entries, truncated to the hour in the constructor.
        /// </summary>
        DateTime zipPackageCreationDateTime;

        public RadDocument Document
        {
            get { return this.document; }
        }

        public MainDocumentExporter MainDocumentExporter
        {
            get;
            private set;
        }

        public Random RandomGenerator
        {
            get;
            set;
        }

        public ExportContext Context
        {
            get;
            private set;
        }

        public DocxExportSettings Settings
        {
            get;
            private set;
        }

        public DocxExporter(RadDocument doc, Stream output, DocxExportSettings settings)
        {
            this.RandomGenerator = new Random();
            this.Context = new ExportContext();
            this.Settings = settings;
            this.document = FormatProviderUtils.PrepareDocumentWithFieldsForExport(doc, this.Settings.FieldResultMode);
            this.archive = new ZipArchive(output, ZipArchiveMode.Create, true, null);
            DateTime now = DateTime.Now;
            // Minutes and seconds are dropped, e.g. 14:37:52 becomes 14:00:00, and this one value
            // is stamped on every entry by AddPartToPackage.
            this.zipPackageCreationDateTime = new DateTime(now.Year, now.Month, now.Day, now.Hour, 0, 0);
            this.usedExtensions = new HashSet<string>();
            // Registered up front because the package always contains XML parts and relationship
            // parts.
            this.RegisterExtensionUsage("xml");
            this.RegisterExtensionUsage("rels");
            this.headersFootersToExport = new List<HeaderFooterExporter>();
            this.footnotesToExport = new List<NoteRangeStartBase>();
            this.endnotesToExport = new List<NoteRangeStartBase>();
            this.imageLastID = 0;
            this.headerLastID = 0;
            this.footerLastID = 0;
        }

        /// <summary>
        /// Order matters. The content types exporter is created first so the header/footer loop can
        /// add overrides to it, but it is written last, once every override has been added. Headers
        /// and footers run after the main document and other parts, and numbering definitions run
        /// after all of those. Disposing the archive at the end finalizes the zip.
        /// </summary>
        public void Export()
        {
            ContentTypesExporter contentTypesExporter = new ContentTypesExporter(this);
            this.MainDocumentExporter = new MainDocumentExporter(this, this.document);
            this.AddXmlContentWithRelationsToPackage(this.MainDocumentExporter);
            this.AddXmlContentWithRelationsToPackage(new CommentsExporter(this, this.document));
            this.AddXmlContentToPackage(new StyleDefinitionsExporter(this, this.document));
            this.AddXmlContentToPackage(new BibliographicSourcesExporter(this, this.document));
            this.AddXmlContentToPackage(new BibliographyPartRelationsExporter(this));
            this.AddXmlContentToPackage(new BibliographyItemPropsExporter(this));
            this.AddXmlContentToPackage(new DocumentSettingsExporter(this, this.document));
            this.AddXmlContentToPackage(new PackageRelationsExporter(this));
            this.AddXmlContentToPackage(new DocumentThemeExporter(this, this.document));
            // The lists are handed over by reference, so notes registered through
            // AddFootnoteToExport/AddEndnoteToExport before these exporters run are included.
            this.AddXmlContentToPackage(NotesExporter.GetFootnotesImporter(this, this.footnotesToExport));
            this.AddXmlContentToPackage(NotesExporter.GetEndnotesImporter(this, this.endnotesToExport));

            foreach (var headerFooter in this.headersFootersToExport)
            {
                if (headerFooter.HeaderFooter is Header)
                {
                    // Part names in the content types part are absolute, hence the leading slash:
                    // PartPath "word/x.xml" becomes "/word/x.xml".
                    contentTypesExporter.AddOverride("/" + headerFooter.PartPath, "application/vnd.openxmlformats-officedocument.wordprocessingml.header+xml");
                }
                else
                {
                    contentTypesExporter.AddOverride("/" + headerFooter.PartPath, "application/vnd.openxmlformats-officedocument.wordprocessingml.footer+xml");
                }

                // Each header or footer gets its own relations exporter, so relationships
                // registered while exporting it go to that part's own .rels part.
                this.AddXmlContentWithRelationsToPackage(headerFooter);
            }

            this.AddXmlContentToPackage(new NumberingDefinitionsExporter(this));
            this.AddXmlContentToPackage(contentTypesExporter);
            this.archive.Dispose();
        }

        /// <summary>
        /// The relations exporter must exist before exporter.Export runs so that
        /// RegisterPartRelationship calls made during it have a target. The relations part is
        /// written only if something was registered. The field is cleared afterwards, and a nested
        /// call would replace the outer part's relations exporter.
        /// </summary>
        void AddXmlContentWithRelationsToPackage(DocxPartExporterBase exporter)
        {
            this.currentRelationsExporter = new PartRelationsExporter(this, exporter);
            this.AddXmlContentToPackage(exporter);

            if (this.currentRelationsExporter.HasRelations)
            {
                this.AddXmlContentToPackage(this.currentRelationsExporter);
            }

            this.currentRelationsExporter = null;
        }

        /// <summary>
        /// Copies partStream from its current position to its end into a new entry at partPath; the
        /// caller keeps ownership of partStream.
        /// </summary>
        public void AddPartToPackage(Stream partStream, string partPath)
        {
            using (ZipArchiveEntry entry = this.archive.CreateEntry(partPath))
            {
                // The time is set before the entry is opened: a zip entry being created cannot be
                // changed once its data stream is open.
                entry.LastWriteTime = this.zipPackageCreationDateTime;
                using (Stream zipEntryStream = entry.Open())
                {
                    partStream.CopyTo(zipEntryStream);
                }
            }
        }

        /// <summary>
        /// Exports one part without relationship handling. The XmlWriter is flushed before the
        /// buffer is read so all written bytes reach contentStream. GetBuffer can return an array
        /// longer than the data, so the entry stream is limited to contentStream.Length; wrapping
        /// the buffer this way avoids a copy. The part is added to the zip while the writers are
        /// still open, then they are disposed.
        /// </summary>
        private void AddXmlContentToPackage(DocxPartExporterBase exporter)
        {
            using (MemoryStream contentStream = new MemoryStream())
            {
                using (StreamWriter writer = new StreamWriter(contentStream))
                {
                    using (XmlWriter xmlWriter = XmlWriter.Create(writer))
                    {
                        this.currentContentWriter = xmlWriter;
                        exporter.Export();
                        xmlWriter.Flush();
                        Stream entryStream = new MemoryStream(contentStream.GetBuffer(), 0, (int)contentStream.Length);

                        this.AddPartToPackage(entryStream, exporter.PartPath);
                    }
                }
            }
        }

        public void AddHeaderFooterToExport(HeaderFooterExporter exporter)
        {
            this.headersFootersToExport.Add(exporter);
        }

        /// <summary>
        /// Returns the 1-based position of the note just added: the first footnote gets 1, the
        /// second 2. Adding the same note twice gives it two numbers.
        /// </summary>
        public int AddFootnoteToExport(NoteRangeStartBase footnoteStart)
        {
            this.footnotesToExport.Add(footnoteStart);
            return this.footnotesToExport.Count;
        }

        public int AddEndnoteToExport(NoteRangeStartBase endnoteStart)
        {
            this.endnotesToExport.Add(endnoteStart);
            return this.endnotesToExport.Count;
        }

        /// <summary>
        /// Post-increment: the first call formats 0, the next 1, and so on; header and footer IDs
        /// work the same way with their own counters.
        /// </summary>
        public string GetNextImageID()
        {
            int lastID = this.imageLastID++;
            return OpenXmlHelper.GetImageID(lastID);
        }

        public string GetNextHeaderID()
        {
            int lastID = this.headerLastID++;
            return OpenXmlHelper.GetHeaderID(lastID);
        }

        public string GetNextFooterID()
        {
            int lastID = this.footerLastID++;
            return OpenXmlHelper.GetFooterID(lastID);
        }

        /// <summary>
        /// Returns 0, 1, 2, ... on successive calls, independent of the counter behind
        /// GetNextImageID.
        /// </summary>
        public int GetImageUniqueID()
        {
            int lastID = this.imageUniqueLastID;
            this.imageUniqueLastID++;

            return lastID;
        }

        /// <summary>
        /// Despite the parameter name, callers pass a file extension such as "xml"; duplicates are
        /// ignored by the set.
        /// </summary>
        public void RegisterExtensionUsage(string contentType)
        {
            this.usedExtensions.Add(contentType);
        }

        public IEnumerable<string> GetUsedExtensions()
        {
            return this.usedExtensions;
        }

        /// <summary>
        /// Requires a part exported through AddXmlContentWithRelationsToPackage to be in progress,
        /// since currentRelationsExporter is null otherwise.
        /// </summary>
        public void RegisterPartRelationship(string id, string type, string target)
        {
            this.currentRelationsExporter.AddRelation(new PartRelationship(id, type, target));
        }

        #region Write methods
        /// <summary>
        /// Each of these binds a fixed prefix to its namespace; XmlWriter emits the xmlns
        /// declaration where the prefix is first used in scope.
        /// </summary>
        public void WriteWmlStartElement(string tagName)
        {
            this.currentContentWriter.WriteStartElement("w", tagName, "http://schemas.openxmlformats.org/wordprocessingml/2006/main");
        }

        public void WriteDmlMainStartElement(string tagName)
        {
            this.currentContentWriter.WriteStartElement("a", tagName, "http://schemas.openxmlformats.org/drawingml/2006/main");
        }

        public void WriteDmlPictureStartElement(string tagName)
        {
            this.currentContentWriter.WriteStartElement("pic", tagName, "http://schemas.openxmlformats.org/drawingml/2006/picture");
        }

        public void WriteWdmlStartElement(string tagName)
        {
            this.currentContentWriter.WriteStartElement("wp", tagName, "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing");
        }

        public void WriteODBibliographyStartElement(string tagName)
        {
            this.currentContentWriter.WriteStartElement("b", tagName, "http://schemas.openxmlformats.org/officeDocument/2006/bibliography");
        }

        public void WriteDSCustomXmlStartElement(string tagName)
        {
            this.currentContentWriter.WriteStartElement("ds", tagName, "http://schemas.openxmlformats.org/officeDocument/2006/customXml");
        }

        public void WriteEndElement()
        {
            this.currentContentWriter.WriteEndElement();
        }

        public void WriteString(string content)
        {
            this.currentContentWriter.WriteString(content);
        }

        /// <summary>
        /// No namespace is passed, so the prefix must already be declared by an enclosing element
        /// for XmlWriter to resolve it.
        /// </summary>
        public void WriteAttribute(string prefix, string localName, string value)
        {
            this.currentContentWriter.WriteAttributeString(prefix, localName, null, value);
        }

        public void WriteWmlAttribute(string property, string value)
        {
            this.currentContentWriter.WriteAttributeString("w", property, "http://schemas.openxmlformats.org/wordprocessingml/2006/main", value);
        }

        public void WriteDSCustomXmlAttribute(string property, string value)
        {
            this.currentContentWriter.WriteAttributeString("ds", property, "http://schemas.openxmlformats.org/officeDocument/2006/customXml", value);
        }

        public void WriteWmlAttribute(string property, bool value)
        {
            this.WriteWmlAttribute(property, OpenXmlHelper.ConvertBoolToString(value));
        }

        public void WriteWmlAttribute(string property, int value)
        {
            this.WriteWmlAttribute(property, value.ToString());
        }
        /// <summary>
        /// Invariant culture keeps the decimal point fixed, e.g. 1.5 is written "1.5" whatever the
        /// current culture is.
        /// </summary>
        public void WriteWmlAttribute(string property, double value)
        {
            this.WriteWmlAttribute(property, value.ToString(CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Writes an empty element carrying only a w:val attribute; the finally keeps the start/end
        /// pair balanced if writing the attribute throws.
        /// </summary>
        public void WriteWmlValue(string tagName, string value)
        {
            this.WriteWmlStartElement(tagName);
            try
            {
                this.WriteWmlAttribute("val", value);
            }
            finally
            {
                this.WriteEndElement();
            }
        }

        /// <summary>
        /// Formatted with the invariant culture for the same reason as the double overload of
        /// WriteWmlAttribute.
        /// </summary>
        public void WriteWmlValue(string tagName, float value)
        {
            this.WriteWmlValue(tagName, value.ToString(CultureInfo.InvariantCulture));
        }

        public void WriteWmlValue(string tagName, bool value)
        {
            this.WriteWmlValue(tagName, OpenXmlHelper.ConvertBoolToString(value));
        }

        /// <summary>
        /// Writes one unprefixed Default entry mapping an extension to a content type, with no
        /// namespace of its own.
        /// </summary>
        public void WriteWmlContentTypeDefault(string extension, string contentType)
        {
            this.currentContentWriter.WriteStartElement("Default");

            try
            {
                this.currentContentWriter.WriteAttributeString("Extension", extension);
                this.currentContentWriter.WriteAttributeString("ContentType", contentType);
            }
            finally
            {
                this.currentContentWriter.WriteEndElement();
            }
        }

        public void WriteWmlContentTypeOverride(string partName, string contentType)
        {
            this.currentContentWriter.WriteStartElement("Override");

            try
            {
                this.currentContentWriter.WriteAttributeString("PartName", partName);
                this.currentContentWriter.WriteAttributeString("ContentType", contentType);
            }
            finally
            {
                this.currentContentWriter.WriteEndElement();
            }
        }

        /// <summary>
        /// Only hyperlink relationships get TargetMode="External"; every other type is written
        /// without it, so its Target is read as a location inside the package.
        /// </summary>
        public void WriteWmlPartRelationship(PartRelationship relation)
        {
            this.currentContentWriter.WriteStartElement("Relationship");

            try
            {
                this.currentContentWriter.WriteAttributeString("Id", relation.ID);
                this.currentContentWriter.WriteAttributeString("Type", relation.Type);
                this.currentContentWriter.WriteAttributeString("Target", relation.Target);
                if (relation.Type == "http://schemas.openxmlformats.org/officeDocument/2006/relationships/hyperlink")
                {
                    this.currentContentWriter.WriteAttributeString("TargetMode", "External");
                }
            }
            finally
            {
                this.currentContentWriter.WriteEndElement();
            }
        }

        public void WriteStartElement(string prefix, string localName, string ns)
        {
            this.currentContentWriter.WriteStartElement(prefix, localName, ns);
        }

        public void WriteAttributeString(string localName, string value)
        {
            this.currentContentWriter.WriteAttributeString(localName, value);
        }

        public void WriteAttributeString(string prefix, string localName, string ns, string value)
        {
            this.currentContentWriter.WriteAttributeString(prefix, localName, ns, value);
        }

        public void WriteStartElement(string localName, string ns)
        {
            this.currentContentWriter.WriteStartElement(localName, ns);
        }

        public void WriteStartElement(string localName)
        {
            this.currentContentWriter.WriteStartElement(localName);
        }

        /// <summary>
        /// Nests an srgbClr inside the named element, e.g. colorName "accent1" yields an a:accent1
        /// element wrapping a:srgbClr with a val attribute; the two WriteEndElement calls close
        /// them innermost first.
        /// </summary>
        public void WriteThemeColorElement(string colorName, Telerik.WinControls.RichTextEditor.UI.Color color)
        {
            this.WriteDmlMainStartElement(colorName);
            this.WriteDmlMainStartElement("srgbClr");
            this.currentContentWriter.WriteAttributeString("val", OpenXmlHelper.ConvertColorToString(color));
            this.currentContentWriter.WriteEndElement();//srgbClr
            this.currentContentWriter.WriteEndElement();//colorName
        }

        /// <summary>
        /// Writes data unescaped, so it must already be well-formed XML for the current position.
        /// </summary>
        public void WriteRow(string data)
        {
            this.currentContentWriter.WriteRaw(data);
        }
        #endregion
    }

    /// <summary>
    /// Per-part export state: a stack with one revision-range slot per nesting level, a stack of
    /// nested fields, the note being exported and a running revision ID counter.
    /// </summary>
    class ExportContext
    {
        class RevisionRangeContext
        {
            public RevisionRangeStart CurrentRevisionStart
            {
                get;
                set;
            }
        }

        /// <summary>
        /// Revision IDs start here; Reset does not touch RevisionIDCounter, so IDs keep rising
        /// across parts instead of restarting.
        /// </summary>
        static readonly int REVISIONS_START_ID = 1000000;

        Stack<RevisionRangeContext> reivisionRangesContextStack;

        public int RevisionIDCounter
        {
            get;
            set;
        }

        public Stack<FieldExportInfo> NestedFields
        {
            get;
            private set;
        }

        /// <summary>
        /// Peek throws if the stack is empty; Init always leaves one base level, so only an
        /// unmatched RemoveNestingLevel can empty it.
        /// </summary>
        RevisionRangeContext CurrentRevisionRangeContext
        {
            get 
            {
                return this.reivisionRangesContextStack.Peek();
            }
        }

        public bool IsInRevisionRange
        {
            get
            {
                // True when the innermost nesting level has an open revision range; outer levels
                // are not consulted.
                return this.CurrentRevisionRange != null;
            }
        }

        public RevisionRangeStart CurrentRevisionRange
        {
            get
            {
                return this.CurrentRevisionRangeContext.CurrentRevisionStart;
            }
        }

        /// <summary>
        /// True only when the innermost level's open range is a DeleteRangeStart; false with no
        /// open range.
        /// </summary>
        public bool IsInDeleteRange
        {
            get
            {
                if (this.CurrentRevisionRangeContext.CurrentRevisionStart != null)
                {
                    return this.CurrentRevisionRangeContext.CurrentRevisionStart is DeleteRangeStart;
                }

                return false;
            }
        }

        public NoteRangeStartBase ParentNote
        {
            get;
            set;
        }

        public ExportContext()
        {
            this.RevisionIDCounter = ExportContext.REVISIONS_START_ID;
            this.NestedFields = new Stack<FieldExportInfo>();
            this.reivisionRangesContextStack = new Stack<RevisionRangeContext>();
            this.Init();
        }

        /// <summary>
        /// Clears nested fields and revision levels back to a single empty level and drops
        /// ParentNote; HeaderFooterExporter calls it before exporting each header or footer body.
        /// </summary>
        public void Reset()
        {
            this.Init();
            this.ParentNote = null;
        }

        private void Init()
        {
            this.NestedFields.Clear();
            this.reivisionRangesContextStack.Clear();
            this.reivisionRangesContextStack.Push(new RevisionRangeContext());
        }

        /// <summary>
        /// Each AddNestingLevel must be matched by a RemoveNestingLevel; a new level starts with no
        /// open revision range, and removing it restores the outer level's range untouched.
        /// </summary>
        public void AddNestingLevel()
        {
            this.reivisionRangesContextStack.Push(new RevisionRangeContext());
        }

        public void RemoveNestingLevel()
        {
            this.reivisionRangesContextStack.Pop();
        }

        /// <summary>
        /// A level holds one range at a time; entering another replaces the previous start.
        /// </summary>
        public void EnterRevisionRange(RevisionRangeStart rangeStart)
        {
            this.CurrentRevisionRangeContext.CurrentRevisionStart = rangeStart;
        }

        /// <summary>
        /// Clears the current level's range, so a range entered in a nested level ends only on that
        /// level.
        /// </summary>
        public void ExitRevisionRange(RevisionRangeEnd rangeEnd)
        {
            this.CurrentRevisionRangeContext.CurrentRevisionStart = null;    
        }
    }

    /// <summary>
    /// Writes one header or footer part at word/&lt;id&gt;.xml, exporting its body through a
    /// separate MainDocumentExporter.
    /// </summary>
    class HeaderFooterExporter : DocxPartExporterBase
    {
        public HeaderFooterBase HeaderFooter
        {
            get;
            private set;
        }

        public DocumentWatermarkSettings WatermarkSettings
        {
            get;
            set;
        }

        public string HeaderFooterID
        {
            get;
            private set;
        }

        public override string PartPath
        {
            get
            {
                return "word/" + this.HeaderFooterID + ".xml";
            }
        }

        public HeaderFooterExporter(DocxExporter writer, string headerFooterID, HeaderFooterBase headerFooter)
            : base(writer)
        {
            this.HeaderFooterID = headerFooterID;
            this.HeaderFooter = headerFooter;
        }

        /// <summary>
        /// A Header is wrapped in w:hdr and a Footer in w:ftr; any other HeaderFooterBase writes no
        /// element, and the part is still added to the package.
        /// </summary>
        public override void Export()
        {
            if (this.HeaderFooter is Header)
            {
                this.Writer.WriteWmlStartElement("hdr");
                try
                {
                    this.ExportInternal();
                }
                finally
                {
                    this.Writer.WriteEndElement();
                }
            }
            else if (this.HeaderFooter is Footer)
            {
                this.Writer.WriteWmlStartElement("ftr");
                try
                {
                    this.ExportInternal();
                }
                finally
                {
                    this.Writer.WriteEndElement();
                }
            }
        } 
        
        /// <summary>
        /// The shared context is reset first because the header or footer body is exported on its
        /// own, with no fields or revision ranges carried over from earlier parts. Blocks of every
        /// section are exported in order. The trailing empty paragraph is added only when this part
        /// has watermark settings and the exporter still holds settings after all blocks are
        /// written.
        /// </summary>
        private void ExportInternal()
        {
            this.Writer.Context.Reset();

            MainDocumentExporter exporter = new MainDocumentExporter(this.Writer, this.HeaderFooter.Body);
            exporter.WatermarkSettings = this.WatermarkSettings;
            foreach (Section section in this.HeaderFooter.Body.Sections)
            {
                foreach (Block block in section.Blocks)
                {
                    exporter.ExportBlock(block); 
                }
            }

            if (this.WatermarkSettings != null && exporter.WatermarkSettings != null)
            {
                exporter.ExportBlock(new Paragraph());
            }
        }
    }
}
