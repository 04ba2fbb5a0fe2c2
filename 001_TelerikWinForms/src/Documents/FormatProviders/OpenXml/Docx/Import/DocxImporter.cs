/*
 * Converts a DOCX package, read as a zip archive, into a RadDocument. The importer indexes the
 * archive's entries by full name, then hands each OpenXml part to its own part importer in a fixed
 * order. Before each part it reads that part's relationships, if there are any, and points one
 * shared XmlReader at the part's XML. Part importers call back into the public reader helpers
 * here, which all act on that current reader, and they leave styles, numbering lists, annotation
 * starts, fields and revisioned paragraphs in shared collections. Import then turns those
 * collections into document styles and lists, updates fields and wraps paragraph-mark revisions in
 * revision ranges.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Linq;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls.Zip;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.BibliographicReferences;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    /// <summary>
    /// Holds the state for one import run. Construction opens the archive and indexes its entries,
    /// and Import then reads the parts. The public reader helpers are only meaningful while a part
    /// is being read, because they use whichever XmlReader was created last.
    /// </summary>
    internal class DocxImporter
    {
        private StyleRepository styleRepository;
        /// <summary>
        /// Keyed by abstract numbering id. The numbering importer fills this through the reference
        /// it is given in the constructor, and ImportListStyles reads it after all parts are
        /// parsed.
        /// </summary>
        private Dictionary<int, AbstractNumberingList> abstractNumberingLists;
        private Dictionary<int, NumberingList> numberingLists;
        /// <summary>
        /// Maps a normalized part path, with forward slashes and no leading slash, to its archive
        /// entry. Lookups use the default case-sensitive string comparer, so a path must match the
        /// entry name's case exactly.
        /// </summary>
        private Dictionary<string, ZipArchiveEntry> nameToPackageEntry;
        /// <summary>
        /// Annotation starts waiting for their ends, keyed by id. Whatever is still here after all
        /// parts are read gets removed from the document by CleanUnpairedAnnotationRanges.
        /// </summary>
        private Dictionary<string, AnnotationRangeStart> annotationStartsById;

        private ZipArchive zipArchive;

        /// <summary>
        /// The reader for the part being read now. Each call to ReadXmlContentFromPackage or
        /// ReadCustomXmlContentFromPackage replaces it, so a part's Import must finish before
        /// another part is opened.
        /// </summary>
        private XmlReader currentContentReader;

        /// <summary>
        /// Relations of the most recently read part that had a relationships file. A part without
        /// one keeps the previous value, so GetRelationByID then resolves ids against that earlier
        /// part's relations.
        /// </summary>
        private PartRelationsImporter relationsImporter;
        private ContentTypesImporter contentTypeImporter;
        private PackageRelatioinsImporter packageRelationsImporter;
        private DocumentSettingsImporter documentSettingsImporter;
        private NumberingDefinitionsImporter numberingDefinitionsImporter;
        private ThemeImporter themeImporter;
        private StyleDefinitionsImporter styleDefinitionsImporter;
        private CommentsImporter commentsImporter;
        private NotesImporter footnotesImporter;
        private NotesImporter endnotesImporter;

        private MainDocumentImporter mainDocumentImporter;
        /// <summary>
        /// Created lazily by RegisterFieldToUpdate and stays null when no field was registered,
        /// which UpdateRegisteredFields uses to skip all its work.
        /// </summary>
        private List<FieldRangeStart> fieldsToUpdateAfterImport;

        /// <summary>
        /// Every collection is created before any part importer is built, because the importers
        /// receive this instance and the theme, style repository and numbering dictionaries as
        /// references and fill them while parsing. The main document importer has to exist before
        /// the settings importer, which is given it.
        /// </summary>
        public DocxImporter(Stream input)
        {
            this.ContentTypesCollection = new Dictionary<ContentTypes, LinkedList<string>>();
            this.FieldsStack = new FieldInfoStack();
            this.RevisionContext = new RevisionImportContext();
            this.HeadersFootersToRead = new List<Tuple<PartRelationship, HeaderFooterBase>>();
            this.annotationStartsById = new Dictionary<string, AnnotationRangeStart>();
            this.styleRepository = new StyleRepository();
            this.abstractNumberingLists = new Dictionary<int, AbstractNumberingList>();
            this.numberingLists = new Dictionary<int, NumberingList>();
            this.HangingBookmarkStarts = new List<BookmarkRangeStartInfo>();
            this.HangingBookmarkEnds = new List<AnnotationRangeEndInfo>();
            this.HangingPermissionRangeStarts = new List<PermissionRangeStartInfo>();
            this.HangingPermissionRangeEnds = new List<AnnotationRangeEndInfo>();
            this.Theme = new Theme();
            this.BibliographicSources = new NotifiableCollection<BibliographicSource>();

            // The input stream is read through this archive for the importer's whole lifetime,
            // because part streams are opened on demand during Import.
            this.zipArchive = new ZipArchive(input, ZipArchiveMode.Read, true, null);
            this.contentTypeImporter = new ContentTypesImporter(this);
            this.packageRelationsImporter = new PackageRelatioinsImporter(this);
            this.numberingDefinitionsImporter = new NumberingDefinitionsImporter(this, this.abstractNumberingLists, this.numberingLists);
            this.themeImporter = new ThemeImporter(this, this.Theme);
            this.styleDefinitionsImporter = new StyleDefinitionsImporter(this, this.styleRepository);
            this.commentsImporter = new CommentsImporter(this);
            this.footnotesImporter = NotesImporter.GetFootnotesImporter(this);
            this.endnotesImporter = NotesImporter.GetEndnotesImporter(this);
            this.mainDocumentImporter = new MainDocumentImporter(this);
            this.documentSettingsImporter = new DocumentSettingsImporter(this, this.mainDocumentImporter);

            // If several entries share a full name, the later one overwrites the earlier one in
            // the index.
            this.FillPackageEntries();
        }

        private void FillPackageEntries()
        {
            this.nameToPackageEntry = new Dictionary<string, ZipArchiveEntry>();

            foreach (var entry in zipArchive.Entries)
            {
                this.nameToPackageEntry[entry.FullName] = entry;
            }            
        }

        public MainDocumentImporter MainDocumentImporter
        {
            get
            {
                return this.mainDocumentImporter;
            }
        }

        public FieldInfoStack FieldsStack { get; private set; }

        /// <summary>
        /// Pairs of a header or footer relationship and the model object to fill. They are
        /// collected while earlier parts are read and consumed by ReadHeadersFooters once the main
        /// document has been read.
        /// </summary>
        public List<Tuple<PartRelationship, HeaderFooterBase>> HeadersFootersToRead { get; private set; }

        /// <summary>
        /// Bookmark and permission starts and ends that could not be placed when they were met,
        /// kept for the part importers that use them.
        /// </summary>
        public List<BookmarkRangeStartInfo> HangingBookmarkStarts { get; private set; }
        public List<AnnotationRangeEndInfo> HangingBookmarkEnds { get; private set; }
        public List<PermissionRangeStartInfo> HangingPermissionRangeStarts { get; private set; }
        public List<AnnotationRangeEndInfo> HangingPermissionRangeEnds { get; private set; }

        public StyleRepository StyleRepository
        {
            get
            {
                return this.styleRepository;
            }
        }

        public Dictionary<string, AnnotationRangeStart> AnnotationStartsById
        {
            get
            {
                return this.annotationStartsById;
            }
        }

        public Theme Theme { get; private set; }

        /// <summary>
        /// Part paths grouped by content type. It is filled when the content types part is read,
        /// which is why that part is read first in Import, before ReadCustomXmlItemProperties looks
        /// up the custom XML property paths here.
        /// </summary>
        public Dictionary<ContentTypes, LinkedList<string>> ContentTypesCollection { get; private set; }

        public NotifiableCollection<BibliographicSource> BibliographicSources
        {
            get;
            private set;
        }

        public RevisionImportContext RevisionContext
        {
            get;
            private set;
        }

        /// <summary>
        /// Builds and returns the imported document. The order of the steps matters: content types
        /// come first, list styles need the numbering parsed earlier, the document lists need the
        /// paragraph skips found while reading the main document, and headers and footers need the
        /// relationships queued while the main document was read.
        /// </summary>
        public RadDocument Import()
        {
            // Initialization mode lasts until EndInitialization at the end, so every structural
            // change below happens while the document is still being built.
            this.mainDocumentImporter.Document.BeginInitialization();

            this.ReadXmlContentAndRelationsFromPackage(this.contentTypeImporter);
            // Custom XML item properties are read from the paths that the content types step just
            // collected, and each one goes through ReadCustomXmlContentFromPackage, without
            // relationships.
            this.ReadCustomXmlItemProperties();
            this.ReadXmlContentAndRelationsFromPackage(this.packageRelationsImporter);
            this.ReadXmlContentAndRelationsFromPackage(this.numberingDefinitionsImporter);
            this.ReadXmlContentAndRelationsFromPackage(this.documentSettingsImporter);
            this.ReadXmlContentAndRelationsFromPackage(this.themeImporter);
            this.ReadXmlContentAndRelationsFromPackage(this.styleDefinitionsImporter);
            this.ReadXmlContentAndRelationsFromPackage(this.commentsImporter);
            this.ReadXmlContentAndRelationsFromPackage(this.footnotesImporter);
            this.ReadXmlContentAndRelationsFromPackage(this.endnotesImporter);
            this.ReadXmlContentAndRelationsFromPackage(this.mainDocumentImporter);
            // Headers and footers are separate parts, so they can only be read after the main
            // document and settings have queued them.
            this.ReadHeadersFooters();
            // Runs after every part that can close an annotation has been read, so only starts
            // that never met an end are still in the dictionary.
            this.CleanUnpairedAnnotationRanges();

            // The theme and bibliographic sources are collections that the part importers filled,
            // and the document takes them over as they are.
            this.mainDocumentImporter.Document.Theme = this.Theme;
            this.mainDocumentImporter.Document.BibliographicSources = this.BibliographicSources;

            // The try/finally makes sure EndStylesUpdate runs even if converting styles or lists
            // throws, so the document is not left in styles-update mode.
            this.mainDocumentImporter.Document.BeginStylesUpdate();
            try
            {
                this.ImportStylesInDocumentRepository();
                this.ImportListStyles();
                this.ImportDocumentLists();
            }
            finally
            {
                this.mainDocumentImporter.Document.EndStylesUpdate();
            }

            // Fields are updated before revisioned paragraphs are handled and while the document
            // is still in initialization.
            this.UpdateRegisteredFields();
            this.HandleRevisionedParagraphs();

            this.mainDocumentImporter.Document.EndInitialization();

            return this.mainDocumentImporter.Document;
        }

        /// <summary>
        /// Converts each parsed abstract numbering list into a list style and registers it with the
        /// list manager. RegisterListStyleIfNecessary decides whether it is actually added.
        /// </summary>
        private void ImportListStyles()
        {
            foreach (var abstractNumberingListKvp in this.abstractNumberingLists)
            {
                ListStyle listStyle = OpenXmlHelper.GetListStyleFromAbstractNumberingList(abstractNumberingListKvp.Value);
                this.MainDocumentImporter.Document.ListManager.RegisterListStyleIfNecessary(listStyle);
            }
        }

        /// <summary>
        /// Each concrete numbering list is looked up by its abstract numbering id, so
        /// ImportListStyles must have registered the styles first. The list keeps the numbering
        /// list id from the file.
        /// </summary>
        private void ImportDocumentLists()
        {
            foreach (var numberingListKvp in this.numberingLists)
            {
                ListStyle listStyle = this.MainDocumentImporter.Document.ListManager.GetListStyleById(numberingListKvp.Value.AbstractNumberingListID);
                DocumentList list = new DocumentList(listStyle, this.MainDocumentImporter.Document, numberingListKvp.Value.NumberingListID);

                // Number skips, keyed by paragraph number, were recorded while the main document
                // was read. Lists without an entry get no skips.
                if (this.MainDocumentImporter.ParagraphNumbersToSkipInList.ContainsKey(list.ID))
                {
                    foreach (var paragrapNumberKvp in this.MainDocumentImporter.ParagraphNumbersToSkipInList[list.ID])
                    {
                        list.AddNumberSkip(paragrapNumberKvp.Key, paragrapNumberKvp.Value);
                    }
                }
            }
        }

        /// <summary>
        /// Copies parsed styles into the document's style repository. If the file has document
        /// defaults, a built-in default style is overlaid with the paragraph defaults and then the
        /// character defaults, so a property set in both ends with the character defaults' value.
        /// </summary>
        private void ImportStylesInDocumentRepository()
        {
            // DocumentDefaultStyles can hold entries of other types. The default style is added
            // only when a paragraph or a character entry exists, which the check further down
            // enforces.
            if (this.StyleRepository.DocumentDefaultStyles.Count > 0)
            {
                // Starts from fixed DOCX defaults and marks the result as non-custom before the
                // file's defaults are applied on top.
                StyleDefinition defaultRadDocSettings = DocxImporter.GetStyleWithDefaultDocxValues(StyleType.Default);
                defaultRadDocSettings.IsCustom = false;

                Style paragraphDefaults = this.StyleRepository.DocumentDefaultStyles.GetValueOrNull(StyleType.Paragraph);
                if (paragraphDefaults != null)
                {
                    this.ImportStylePropertiesFromStyle(defaultRadDocSettings, paragraphDefaults);
                }

                Style characterDefaults = this.StyleRepository.DocumentDefaultStyles.GetValueOrNull(StyleType.Character);

                if (characterDefaults != null)
                {
                    this.ImportStylePropertiesFromStyle(defaultRadDocSettings, characterDefaults);
                }

                if (paragraphDefaults != null || characterDefaults != null)
                {
                    defaultRadDocSettings.Name = RadDocumentDefaultStyles.DefaultDocumentStyleName;
                    this.mainDocumentImporter.Document.StyleRepository.Add(defaultRadDocSettings);
                }
            }

            // Every style from the parsed repository becomes a new StyleDefinition. Name is the
            // style id, DisplayName is the human name, and BasedOn, Linked and Next refer to other
            // style ids.
            foreach (Style importedStyle in this.StyleRepository)
            {
                StyleDefinition styleDefinition = new StyleDefinition();

                this.ImportStyleDefinitionFromStyle(styleDefinition, importedStyle);
                // Adds conditional table formatting, which only applies to table styles.
                this.ImportConditionalTableStyles(styleDefinition, importedStyle);

                this.mainDocumentImporter.Document.StyleRepository.Add(styleDefinition);
            }
        }

        private void ImportStyleDefinitionFromStyle(StyleDefinition styleDefinition, Style style)
        {
            styleDefinition.Type = style.StyleType;
            styleDefinition.Name = style.StyleID;
            styleDefinition.DisplayName = style.Name;
            styleDefinition.IsCustom = style.IsCustom;
            styleDefinition.IsDefault = style.IsDefault;
            styleDefinition.IsPrimary = style.IsPrimary;
            styleDefinition.UIPriority = style.UIPriority;

            // Only values that are present are copied, so a missing BasedOn, Linked or Next leaves
            // whatever the new StyleDefinition already had.
            if (style.BasedOn != null)
            {
                styleDefinition.BasedOnName = style.BasedOn;
            }

            if (style.Linked != null)
            {
                styleDefinition.LinkedStyleName = style.Linked;
            }

            if (style.Next != null)
            {
                styleDefinition.NextStyleName = style.Next;
            }

            this.ImportStylePropertiesFromStyle(styleDefinition, style);
        }

        /// <summary>
        /// Applies every property group a style can carry (paragraph, span, table, cell and row)
        /// onto the target definition. It is called for both whole styles and document defaults.
        /// </summary>
        private void ImportStylePropertiesFromStyle(StyleDefinition styleDefinition, Style style)
        {
            style.ApplyParagraphProperties(styleDefinition.ParagraphProperties);
            style.ApplySpanProperties(styleDefinition.SpanProperties);
            style.ApplyTableProperties(styleDefinition.TableProperties);
            style.ApplyTableCellProperties(styleDefinition.TableCellProperties);
            style.ApplyTableRowProperties(styleDefinition.TableRowProperties);
        }

        private void ImportConditionalTableStyles(StyleDefinition definition, Style style)
        {
            // Non-table styles, and table styles with no conditional parts, are left untouched.
            if (style.StyleType != StyleType.Table || style.ConditionalTableStyleCollection.Count == 0)
            {
                return;
            }

            foreach (var conditionalTableStyle in style.ConditionalTableStyleCollection)
            {
                // Each conditional part, such as a first-row format, becomes its own table-typed
                // definition, stored on the parent under its conditional type.
                StyleDefinition conditionalTableStyleDefinition = new StyleDefinition(StyleType.Table);
                this.ImportStylePropertiesFromStyle(conditionalTableStyleDefinition, conditionalTableStyle);

                definition.ConditionalTableStylesCollection.Add(conditionalTableStyle.ConditionalTableStyleType, conditionalTableStyleDefinition);
            }
        }

        /// <summary>
        /// For each queued relationship, reads that header or footer part through the normal
        /// relations-then-content path. The parsed body is put on the model object, and for headers
        /// the watermark settings are copied as well.
        /// </summary>
        private void ReadHeadersFooters()
        {
            foreach (Tuple<PartRelationship, HeaderFooterBase> kvp in this.HeadersFootersToRead)
            {
                HeaderFooterImporter importer = new HeaderFooterImporter(this, kvp.Item1);
                this.ReadXmlContentAndRelationsFromPackage(importer);

                kvp.Item2.Body = importer.Body;
                Header header = kvp.Item2 as Header;
                if (header != null)
                {
                    header.WatermarkSettings = importer.WatermarkSettings;
                }
            }
        }

        /// <summary>
        /// Removes from the document every annotation start still listed here. Nothing is removed
        /// from the dictionary itself.
        /// </summary>
        private void CleanUnpairedAnnotationRanges()
        {
            foreach (var kvp in this.AnnotationStartsById)
            {
                kvp.Value.Remove();
            }
        }

        /// <summary>
        /// Example: "\\word//media\\image1.png" becomes "/word//media/image1.png" after the first
        /// replace, "/word/media/image1.png" after the second, and "word/media/image1.png" once the
        /// leading slash is removed, which matches how FillPackageEntries keys the entries.
        /// </summary>
        private static string NormalizePartName(string partName)
        {
            partName = partName.Replace("\\", "/");
            partName = partName.Replace("//", "/");

            partName = partName.StartsWith("/") ? partName.Substring(1) : partName;

            return partName;
        }

        /// <summary>
        /// Returns null when no entry matches the normalized name. Otherwise the entry is copied
        /// fully into memory, the entry stream is disposed, and the caller owns the memory stream,
        /// which is rewound so reading starts at the beginning.
        /// </summary>
        private Stream OpenStreamToPart(string packageName)
        {
            packageName = DocxImporter.NormalizePartName(packageName);

            ZipArchiveEntry partEntry;
            if (this.nameToPackageEntry.TryGetValue(packageName, out partEntry))
            {
                MemoryStream result = new MemoryStream();
                Stream entryStream = partEntry.Open();
                using (entryStream)
                {
                    entryStream.CopyTo(result);
                }

                result.Position = 0;

                return result;
            }

            return null;
        }

        private bool ContainsPart(string packageName)
        {
            packageName = DocxImporter.NormalizePartName(packageName);
            return this.nameToPackageEntry.ContainsKey(packageName);
        }

        /// <summary>
        /// Reads a part's relationships file, if the archive has one, before the part itself, so
        /// relation ids met in the part's XML resolve against it. The PartRelationsImporter derives
        /// the relationships path from the given importer.
        /// </summary>
        internal void ReadXmlContentAndRelationsFromPackage(DocxPartImporterBase importer)
        {
            PartRelationsImporter relationImporter = new PartRelationsImporter(this, importer);

            // The shared relationsImporter is only replaced when a relationships part exists, so
            // relations already loaded stay in effect for parts without one.
            if (this.ContainsPart(relationImporter.PartPath))
            {
                this.relationsImporter = relationImporter;
                this.ReadXmlContentFromPackage(this.relationsImporter);
            }

            // The content is read even when the part has no relationships, and skipped quietly
            // when the part itself is absent.
            this.ReadXmlContentFromPackage(importer);
        }

        /// <summary>
        /// A missing part is not an error: the method returns without calling the importer.
        /// Otherwise it replaces the shared reader with one that skips comments and whitespace-only
        /// nodes, then lets the importer pull nodes through the helper methods below.
        /// </summary>
        private void ReadXmlContentFromPackage(DocxPartImporterBase importer)
        {
            Stream partStream = this.OpenStreamToPart(importer.PartPath);

            if (partStream == null)
            {
                return;
            }

            XmlReaderSettings settings = new XmlReaderSettings();
            settings.IgnoreComments = true;
            settings.IgnoreWhitespace = true;
            this.currentContentReader = XmlReader.Create(partStream, settings);
            importer.Import();

            partStream.Close();
        }

        /// <summary>
        /// The same as ReadXmlContentFromPackage, but for custom XML item properties, which are
        /// located by path rather than by a part path and have no relationships read for them.
        /// </summary>
        internal void ReadCustomXmlContentFromPackage(CustomXmlItemPropertiesImporter importer)
        {
            Stream partStream = this.OpenStreamToPart(importer.Path);

            if (partStream == null)
            {
                return;
            }

            XmlReaderSettings settings = new XmlReaderSettings();
            settings.IgnoreComments = true;
            settings.IgnoreWhitespace = true;
            this.currentContentReader = XmlReader.Create(partStream, settings);
            importer.Import();

            partStream.Close();
        }

        /// <summary>
        /// Updates every field registered during parsing. Updates, structure changes and caret
        /// position validation are suspended around the loop so each field update does not trigger
        /// its own relayout or caret check, and the caret is reset once the update ends.
        /// </summary>
        private void UpdateRegisteredFields()
        {
            if (this.fieldsToUpdateAfterImport != null)
            {
                RadDocument document = this.MainDocumentImporter.Document;
                document.BeginUpdate();

                document.BeginStructureChange();
                document.CaretPosition.SuspendPositionValidation();

                // Reverse changes the list in place, so the stored order is not preserved after
                // this call.
                this.fieldsToUpdateAfterImport.Reverse(); //this is used to update fields in descending document order - update document backwards. If we dont update in this order, all bets are off.

                foreach (var fieldStart in this.fieldsToUpdateAfterImport)
                {
                    // Fields whose start is no longer attached to a document are skipped. The
                    // update runs on the field's own root document, which can differ from the main
                    // document, for example in a header or note.
                    RadDocument rootDocument = fieldStart.GetRootDocument();
                    if (rootDocument != null)
                    {
                        rootDocument.UpdateFieldPublicSubstitute(fieldStart);
                    }
                }

                document.CaretPosition.ResumePositionValidation();
                document.EndStructureChange(false);
                document.EndUpdate();
                document.CaretPosition.Reset();
            }
        }

        /// <summary>
        /// Turns paragraph-mark revisions into revision ranges that cover the gap between a
        /// paragraph's end and the next paragraph's start. It first tries to join the existing
        /// ranges on both sides of the gap. If that fails, it inserts a new range and then tries to
        /// merge that range with its neighbours on each side.
        /// </summary>
        void HandleRevisionedParagraphs()
        {
            // Returns early when no paragraphs were recorded, so the document update brackets
            // below are never opened for nothing.
            if (this.RevisionContext.RevisionedParagraphs == null
                || !this.RevisionContext.RevisionedParagraphs.Any())
            {
                return;
            }

            RadDocument document = this.MainDocumentImporter.Document;
            document.BeginUpdate();
            document.BeginStructureChange();
            document.CaretPosition.SuspendPositionValidation();

            foreach (RevisionedParagraphInfo revisionedParagraphInfo in this.RevisionContext.RevisionedParagraphs)
            {
                RadDocument rootDocument = revisionedParagraphInfo.Paragraph.GetRootDocument();
                if (rootDocument == null)
                {
                    continue;
                }

                Paragraph paragraph = revisionedParagraphInfo.Paragraph;
                // Non-paragraph siblings, such as tables, are skipped while looking for the next
                // paragraph. A paragraph with no later paragraph among its siblings gets no range
                // at all.
                DocumentElement nextDocumentElement = paragraph.NextSibling;
                while (nextDocumentElement != null && !(nextDocumentElement is Paragraph))
                {
                    nextDocumentElement = nextDocumentElement.NextSibling;
                }

                if (nextDocumentElement is Paragraph)
                {
                    Paragraph nextParagraph = (Paragraph)nextDocumentElement;

                    DocumentPosition startPosition = new DocumentPosition(rootDocument);
                    startPosition.MoveToEndOfDocumentElement(paragraph);

                    DocumentPosition endPosition = new DocumentPosition(rootDocument);
                    endPosition.MoveToStartOfDocumentElement(nextParagraph);

                    // If a range of the same kind and a compatible revision ends just before the
                    // gap and another starts just after it, the two are merged over the paragraph
                    // mark and no new range is needed.
                    bool rangesMerged = this.TryMergeRangesAroundParagraph(startPosition, endPosition, revisionedParagraphInfo.ParagraphRevisionInfo, rootDocument);

                    if (!rangesMerged)
                    {
                        // A revision that is neither a deletion nor an insertion throws, which
                        // ends the whole import with InvalidOperationException.
                        RevisionRangeStart fakeRevisionRange;
                        if (revisionedParagraphInfo.ParagraphRevisionInfo.IsDeleted)
                        {
                            fakeRevisionRange = rootDocument.InsertDeleteRevisionRange(startPosition, endPosition, revisionedParagraphInfo.ParagraphRevisionInfo.RevisionInfo);
                        }
                        else if (revisionedParagraphInfo.ParagraphRevisionInfo.IsInserted)
                        {
                            fakeRevisionRange = rootDocument.InsertInsertRevisionRange(startPosition, endPosition, revisionedParagraphInfo.ParagraphRevisionInfo.RevisionInfo);
                        }
                        else
                        {
                            throw new InvalidOperationException("Unknown revision type");
                        }

                        // After insertion the new range is checked for merging at its start,
                        // against a range ending just before it, and at the position right after
                        // its end, against a range starting there.
                        DocumentPosition mergePosition = new DocumentPosition(rootDocument);
                        mergePosition.MoveToStartOfDocumentElement(fakeRevisionRange);
                        TryMergeRangesOnPosition(mergePosition, rootDocument);

                        mergePosition.MoveToStartOfDocumentElement(fakeRevisionRange.End);
                        mergePosition.MoveToNext();
                        TryMergeRangesOnPosition(mergePosition, rootDocument);
                    }
                }
            }

            document.CaretPosition.ResumePositionValidation();
            document.EndStructureChange(false);
            document.EndUpdate();
        }

        /// <summary>
        /// Returns true only after merging the range that ends at startPos with the range that
        /// starts at endPos. Both must exist and be of the same type, their revision infos must
        /// merge, the start's kind must match the paragraph revision (insert or delete), and the
        /// paragraph's revision info must merge with the start's. Any failed check returns false
        /// and changes nothing.
        /// </summary>
        private bool TryMergeRangesAroundParagraph(DocumentPosition startPos, DocumentPosition endPos, DocumentElementRevisionInfo documentElementRevisionInfo, RadDocument document)
        {
            // The range end has to be the inline just before the paragraph end, and the range
            // start the inline at the next paragraph's start. Inlines further away are not
            // considered.
            RevisionRangeEnd revisionRangeEnd = startPos.GetPreviousInline() as RevisionRangeEnd;
            RevisionRangeStart revisionRangeStart = endPos.GetCurrentInline() as RevisionRangeStart;

            if (revisionRangeEnd == null || revisionRangeStart == null
                || revisionRangeEnd.Start == null || revisionRangeEnd.Start.GetType() != revisionRangeStart.GetType()
                || !RevisionInfo.ShouldMerge(revisionRangeEnd.RevisionInfo, revisionRangeStart.RevisionInfo))
            {
                return false;
            }

            // Example: a deleted paragraph mark between two insert ranges returns false here, even
            // if the two insert ranges could merge with each other.
            if (documentElementRevisionInfo.IsInserted && revisionRangeStart is InsertRangeStart == false)
            {
                return false;
            }

            if (documentElementRevisionInfo.IsDeleted && revisionRangeStart is DeleteRangeStart == false)
            {
                return false;
            }

            if (!RevisionInfo.ShouldMerge(revisionRangeStart.RevisionInfo, documentElementRevisionInfo.RevisionInfo))
            {
                return false;
            }

            document.MergeRevisionRanges(revisionRangeEnd, revisionRangeStart);

            return true;
        }

        /// <summary>
        /// Merges a range end directly before the position with a range start directly at it.
        /// Unlike TryMergeRangesAroundParagraph, both must share one parent, so ranges in different
        /// paragraphs are never merged here, and nothing reports whether a merge happened.
        /// </summary>
        private void TryMergeRangesOnPosition(DocumentPosition mergePosition, RadDocument document)
        {
            RevisionRangeEnd revisionRangeEnd = mergePosition.GetPreviousInline() as RevisionRangeEnd;
            RevisionRangeStart revisionRangeStart = mergePosition.GetCurrentInline() as RevisionRangeStart;

            if (revisionRangeEnd != null && revisionRangeStart != null
                && revisionRangeStart.Parent == revisionRangeEnd.Parent
                && revisionRangeEnd.Start != null && revisionRangeEnd.Start.GetType() == revisionRangeStart.GetType()
                && RevisionInfo.ShouldMerge(revisionRangeEnd.RevisionInfo, revisionRangeStart.RevisionInfo))
            {
                document.MergeRevisionRanges(revisionRangeEnd, revisionRangeStart);
            }
        }

        /// <summary>
        /// Reads only when the content types part listed custom XML properties. Each listed path is
        /// imported separately, in the order it was collected.
        /// </summary>
        private void ReadCustomXmlItemProperties()
        {
            if (this.ContentTypesCollection.ContainsKey(ContentTypes.CustomXmlProperties))
            {
                foreach (string path in this.ContentTypesCollection[ContentTypes.CustomXmlProperties])
                {
                    CustomXmlItemPropertiesImporter customXmlItemPropertiesImporter = new CustomXmlItemPropertiesImporter(this, path);
                    this.ReadCustomXmlContentFromPackage(customXmlItemPropertiesImporter);
                }
            }
        }

        /// <summary>
        /// Advances the current reader by one node, which at the start of a part is the XML
        /// declaration.
        /// </summary>
        public void ReadXmlDeclaration()
        {
            this.currentContentReader.Read();
        }

        public void EnsureStartElementWithName(string elementName)
        {
        }

        public void EnsureEndElementWithName(string elementName)
        {
        }

        /// <summary>
        /// Returns false once the current part's reader has no more nodes.
        /// </summary>
        public bool Read()
        {
            return this.currentContentReader.Read();
        }

        public bool IsEmptyElement()
        {
            return this.currentContentReader.IsEmptyElement;
        }

        public bool IsNodeOfType(XmlNodeType type)
        {
            return this.currentContentReader.NodeType == type;
        }

        public bool IsElementWithName(string name)
        {
            return this.currentContentReader.Name == name;
        }

        /// <summary>
        /// Checks both the node type and the qualified name, prefix included. For example, "w:p"
        /// matches an opening w:p element but not its end tag, and not a text node.
        /// </summary>
        public bool IsStartElementWithName(string name)
        {
            if (IsNodeOfType(XmlNodeType.Element))
            {
                return this.currentContentReader.Name == name;
            }

            return false;
        }

        public bool IsEndElementWithName(string name)
        {
            if (IsNodeOfType(XmlNodeType.EndElement))
            {
                return this.currentContentReader.Name == name;
            }

            return false;
        }

        /// <summary>
        /// An attribute that is present but empty counts as missing.
        /// </summary>
        public bool HasAttribute(string attribute)
        {
            return !string.IsNullOrEmpty(this.GetStringAttribute(attribute));
        }

        /// <summary>
        /// Only a missing attribute gives null. An empty value is passed to the FontFamily
        /// constructor as it is.
        /// </summary>
        public Telerik.WinControls.RichTextEditor.UI.FontFamily GetFontFamilyAttribute(string attribute)
        {
            string fontFamilyName = this.GetStringAttribute(attribute);
            if (fontFamilyName == null)
            {
                return null;
            }

            return new Telerik.WinControls.RichTextEditor.UI.FontFamily(fontFamilyName);
        }

        public string GetStringAttribute(string attribute)
        {
            return this.currentContentReader.GetAttribute(attribute);
        }

        /// <summary>
        /// The integer attribute is divided by 60000. For example, "5400000" gives 90.0, and a
        /// missing attribute gives 0 because GetIntAttribute returns 0 for it.
        /// </summary>
        public double GetDegreesAttribute(string attribute)
        {
            return (double)(this.GetIntAttribute(attribute) / 60000.0);
        }

        /// <summary>
        /// Convert.ToInt32 turns a null string into 0, so a missing attribute reads as 0, while a
        /// non-numeric value throws FormatException. Parsing uses the invariant culture in all
        /// these helpers.
        /// </summary>
        public int GetIntAttribute(string attribute)
        {
            return Convert.ToInt32(this.GetStringAttribute(attribute), System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// A missing or empty attribute gives defaultValue. Any other value must parse as an
        /// integer or Convert throws.
        /// </summary>
        public int GetIntAttribute(string attribute, int defaultValue)
        {
            string attributeValue = this.GetStringAttribute(attribute);
            if (string.IsNullOrEmpty(attributeValue))
            {
                return defaultValue;
            }

            return Convert.ToInt32(attributeValue, System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Empty or missing values fall back to defaultValue, and all other text is interpreted by
        /// OpenXmlHelper.ConvertStringToBool.
        /// </summary>
        public bool GetBoolAttribute(string attribute, bool defaultValue)
        {
            string attributeValue = this.GetStringAttribute(attribute);
            if (string.IsNullOrEmpty(attributeValue))
            {
                return defaultValue;
            }

            return OpenXmlHelper.ConvertStringToBool(attributeValue);
        }

        public double GetDoubleAttribute(string attribute, double defaultValue = 0)
        {
            string attributeValue = this.GetStringAttribute(attribute);
            if (string.IsNullOrEmpty(attributeValue))
            {
                return defaultValue;
            }

            return Convert.ToDouble(attributeValue, System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Like the integer overload without a default, a missing attribute converts to 0 instead
        /// of throwing.
        /// </summary>
        public float GetFloatAttribute(string attribute)
        {
            string attributeValue = this.GetStringAttribute(attribute);
            return Convert.ToSingle(attributeValue, System.Globalization.CultureInfo.InvariantCulture);
        }

        public float GetFloatAttribute(string attribute, float defaultValue)
        {
            string attributeValue = this.GetStringAttribute(attribute);
            if (string.IsNullOrEmpty(attributeValue))
            {
                return defaultValue;
            }

            return Convert.ToSingle(attributeValue, System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Reads a length in twips and converts it with Unit.TwipToDipF. A missing attribute reads
        /// as 0 before conversion.
        /// </summary>
        public float GetTwipToDipFAttribute(string attribute)
        {
            return Unit.TwipToDipF(this.GetFloatAttribute(attribute));
        }

        /// <summary>
        /// The default value is returned as it is, cast to float and not converted from twips, so
        /// callers must pass it already in DIPs.
        /// </summary>
        public float GetTwipToDipFAttribute(string attribute, double defaultValue)
        {
            string attributeValue = this.GetStringAttribute(attribute);
            if (string.IsNullOrEmpty(attributeValue))
            {
                return (float)defaultValue;
            }

            return Unit.TwipToDipF(Convert.ToDouble(attributeValue, System.Globalization.CultureInfo.InvariantCulture));
        }

        public double GetTwipToDipAttribute(string attribute, double defaultValue)
        {
            string attributeValue = this.GetStringAttribute(attribute);
            if (string.IsNullOrEmpty(attributeValue))
            {
                return defaultValue;
            }

            return Unit.TwipToDip(Convert.ToDouble(attributeValue, System.Globalization.CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Many WordprocessingML properties keep their value in a w:val attribute, and the *Value
        /// helpers below all read it.
        /// </summary>
        public string GetStringValue()
        {
            return this.GetStringAttribute("w:val");
        }

        public int GetIntValue()
        {
            return Convert.ToInt32(this.GetStringValue(), System.Globalization.CultureInfo.InvariantCulture);
        }

        public float GetFloatValue()
        {
            return Convert.ToSingle(this.GetStringValue(), System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// The w:val here is read as a point size and halved after conversion. For example, "24"
        /// gives half of Unit.PointToDip(24).
        /// </summary>
        public float GetSzValue()
        {
            float floatValue = this.GetFloatValue();

            return (float)(Unit.PointToDip(floatValue) / 2);
        }

        public bool GetBoolValue(bool defaultValue)
        {
            var strValue = GetStringValue();

            if (string.IsNullOrEmpty(strValue))
            {
                return defaultValue;
            }

            return OpenXmlHelper.ConvertStringToBool(strValue);
        }

        /// <summary>
        /// Returns defaultValue when ConvertStringToColor yields no color. The optional autoColor
        /// is passed through for that helper to use.
        /// </summary>
        public Telerik.WinControls.RichTextEditor.UI.Color GetColorValue(Telerik.WinControls.RichTextEditor.UI.Color defaultValue, Telerik.WinControls.RichTextEditor.UI.Color? autoColor = null)
        {
            var value = this.GetStringValue();

            Telerik.WinControls.RichTextEditor.UI.Color? color = OpenXmlHelper.ConvertStringToColor(value, autoColor);

            if (!color.HasValue)
                return defaultValue;

            return color.GetValueOrDefault();
        }
        /// <summary>
        /// Returns null when ConvertStringToColor produces no color, leaving the fallback to the
        /// caller.
        /// </summary>
        public Telerik.WinControls.RichTextEditor.UI.Color? GetColorValue()
        {
            var value = this.GetStringValue(); 

            return OpenXmlHelper.ConvertStringToColor(value, null);
        }
        /// <summary>
        /// The same as the parameterless version, except that the given color is passed as the auto
        /// color.
        /// </summary>
        public Telerik.WinControls.RichTextEditor.UI.Color? GetColorOrAutoValue(Telerik.WinControls.RichTextEditor.UI.Color autoColor)
        {
            var value = this.GetStringValue();
            return OpenXmlHelper.ConvertStringToColor(value, autoColor);
        }

        /// <summary>
        /// ReadElementContentAsString consumes the element, so afterwards the reader sits past its
        /// end tag, and callers must not read again to skip it.
        /// </summary>
        public string GetStringContent()
        {
            return this.currentContentReader.ReadElementContentAsString();
        }

        /// <summary>
        /// Parses element text as an integer with the invariant culture. An empty element gives an
        /// empty string, which Int32.Parse rejects with FormatException.
        /// </summary>
        public int GetIntContent()
        {
            return Int32.Parse(this.currentContentReader.ReadElementContentAsString(), System.Globalization.CultureInfo.InvariantCulture);
        }

        public Telerik.WinForms.Documents.Model.Comment GetCommentByID(string commentId)
        {
            return this.commentsImporter.GetCommentByID(commentId);
        }

        public Note GetFootnoteById(string noteId)
        {
            return this.footnotesImporter.GetNoteByID(noteId);
        }

        public Note GetEndnoteById(string noteId)
        {
            return this.endnotesImporter.GetNoteByID(noteId);
        }

        /// <summary>
        /// Looks the relation up among the relations loaded last. It tries the target as a package
        /// path, then relative to the "word/" folder. If neither exists, the target is treated as a
        /// URI on the image instead of loading bytes. For example, a target of "media/image1.png"
        /// is found as "word/media/image1.png".
        /// </summary>
        public void InitIImageDocumentElementFromRelationID(IImageDocumentElement image, string imageRelationID)
        {
            var imageRelation = this.relationsImporter.GetRelationByID(imageRelationID);

            var imageStream = this.OpenStreamToPart(imageRelation.Target);

            if (imageStream == null)
            {
                // The second lookup is skipped when the first one found the part.
                imageStream = this.OpenStreamToPart("word/" + imageRelation.Target);
            }

            using (imageStream)
            {
                if (imageStream != null)
                {
                    string extension = this.GetImageExtensionFromRelationID(imageRelationID);
                    ImageDocumentElementHelper.InitInternal(image, imageStream.GetBytes(), image.Size, extension, true);
                }
                else
                {
                    // Reached when no package part matches. If the target parses as a relative or
                    // absolute URI it becomes the image source, otherwise the image is left
                    // unchanged.
                    Uri uri;
                    if (Uri.TryCreate(imageRelation.Target, UriKind.RelativeOrAbsolute, out uri))
                    {
                        image.UriSource = uri;
                    }
                }
            }
        }

        /// <summary>
        /// The extension comes from the relation target. For example, "media/image1.png" gives
        /// ".png", and a target without an extension gives an empty string.
        /// </summary>
        public string GetImageExtensionFromRelationID(string imageRelationID)
        {
            var imageRelation = this.relationsImporter.GetRelationByID(imageRelationID);
            return Path.GetExtension(imageRelation.Target);
        }

        /// <summary>
        /// A missing or empty relation id maps to "about:blank" instead of a relation lookup.
        /// </summary>
        public string GetHyperlinkTargetFromRelationID(string hyperlinkRelationID)
        {
            if (string.IsNullOrEmpty(hyperlinkRelationID))
            {
                return "about:blank";
            }

            var hyperlinkTargetRelation = this.relationsImporter.GetRelationByID(hyperlinkRelationID);
            return hyperlinkTargetRelation.Target;
        }

        public Span CreateDefaultSpan()
        {
            Span span = new Span();
            return span;
        }

        public Paragraph CreateDefaultParagraph()
        {
            Paragraph paragraph = new Paragraph();
            return paragraph;
        }

        public PartRelationship GetRelationByID(string relationID)
        {
            return this.relationsImporter.GetRelationByID(relationID);
        }

        /// <summary>
        /// Builds a style definition of the given type, filled with fixed values: no paragraph
        /// spacing or indents, single line spacing, left alignment, black left-to-right text, zero
        /// table and cell padding and spacing, and zero-width inherited black borders.
        /// </summary>
        public static StyleDefinition GetStyleWithDefaultDocxValues(StyleType styleType)
        {
            StyleDefinition defaultsStyle = new StyleDefinition(styleType);

            const float defaultLeftIndent = 0.0f;
            const float defaultRightIndent = 0.0f;
            const RadTextAlignment defaultValue = RadTextAlignment.Left;

            defaultsStyle.ParagraphProperties.SpacingAfter = 0.0;
            defaultsStyle.ParagraphProperties.SpacingBefore = 0.0;
            defaultsStyle.ParagraphProperties.LineSpacing = 1.0;
            defaultsStyle.ParagraphProperties.FirstLineIndent = 0.0;
            defaultsStyle.ParagraphProperties.LeftIndent = defaultLeftIndent;
            defaultsStyle.ParagraphProperties.RightIndent = defaultRightIndent;
            defaultsStyle.ParagraphProperties.TextAlignment = defaultValue;

            defaultsStyle.SpanProperties.FontSize = 13.333;
            defaultsStyle.SpanProperties.ForeColor = Telerik.WinControls.RichTextEditor.UI.Colors.Black;
            defaultsStyle.SpanProperties.FlowDirection = Telerik.WinControls.RichTextEditor.UI.FlowDirection.LeftToRight;

            defaultsStyle.TableProperties.CellPadding = new Padding(0);
            defaultsStyle.TableProperties.CellSpacing = 0;
            defaultsStyle.TableProperties.Borders = new TableBorders(new Border(0, BorderStyle.Inherit, Telerik.WinControls.RichTextEditor.UI.Colors.Black));

            defaultsStyle.TableCellProperties.Padding = new Padding(0);
            defaultsStyle.TableCellProperties.TextAlignment = defaultValue;
            defaultsStyle.TableCellProperties.Borders = new Telerik.WinForms.Documents.Model.TableCellBorders(new Border(0, BorderStyle.Inherit, Telerik.WinControls.RichTextEditor.UI.Colors.Black));

            return defaultsStyle;
        }

        /// <summary>
        /// An empty paragraph found while a field is open is kept only when the innermost field is
        /// not in its instruction part. Non-empty paragraphs, and any paragraph with no open field,
        /// are always added.
        /// </summary>
        public bool ShouldAddParagraphToDocument(Paragraph paragraph)
        {
            if (paragraph.IsEmpty && this.FieldsStack.Count > 0)
            {
                return !this.FieldsStack.Peek().IsInInstruction;
            }

            return true;
        }

        /// <summary>
        /// Fields are collected in the order they are registered and updated only after all parts
        /// are imported, in UpdateRegisteredFields.
        /// </summary>
        public void RegisterFieldToUpdate(FieldRangeStart fieldStart)
        {
            if (this.fieldsToUpdateAfterImport == null)
            {
                this.fieldsToUpdateAfterImport = new List<FieldRangeStart>();
            }

            this.fieldsToUpdateAfterImport.Add(fieldStart);
        }
    }
}
