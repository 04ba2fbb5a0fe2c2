/*
 * Holds the helpers the docx importer uses while reading a package. A case-insensitive table maps
 * content-type strings to the part kinds the importer handles. Small holder classes keep track of
 * permission ranges, open move ranges and paragraphs with tracked paragraph marks during the read.
 * PartRelationsImporter works out where another part's relationships live and reads them into an
 * id-keyed table that callers query. The package-level reader reuses the same loop for the package
 * relationships part.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Revisions;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    /// <summary>The part content types of a package the importer tells apart.</summary>
    internal enum ContentTypes
    {
        MainDocument,
        Styles,
        Numbering,
        Settings,
        Theme,
        Comments,
        Footnotes,
        Endnotes,
        Header,
        Footer,
        FontTable,
        WebSettings,
        CustomXmlProperties,
        CoreProperties,
        ExtendedProperties,
    }

    internal static class ContentTypesHelper
    {
        /// <summary>
        /// Matching ignores case. Three main-document content types (document, macro-enabled and
        /// template) all map to MainDocument.
        /// </summary>
        private static readonly Dictionary<string, ContentTypes> ByName = new Dictionary<string, ContentTypes>(StringComparer.OrdinalIgnoreCase)
        {
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml", ContentTypes.MainDocument },
            { "application/vnd.ms-word.document.macroEnabled.main+xml", ContentTypes.MainDocument },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.template.main+xml", ContentTypes.MainDocument },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.styles+xml", ContentTypes.Styles },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.numbering+xml", ContentTypes.Numbering },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.settings+xml", ContentTypes.Settings },
            { "application/vnd.openxmlformats-officedocument.theme+xml", ContentTypes.Theme },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.comments+xml", ContentTypes.Comments },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.footnotes+xml", ContentTypes.Footnotes },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.endnotes+xml", ContentTypes.Endnotes },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.header+xml", ContentTypes.Header },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.footer+xml", ContentTypes.Footer },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.fontTable+xml", ContentTypes.FontTable },
            { "application/vnd.openxmlformats-officedocument.wordprocessingml.webSettings+xml", ContentTypes.WebSettings },
            { "application/vnd.openxmlformats-officedocument.customXmlProperties+xml", ContentTypes.CustomXmlProperties },
            { "application/vnd.openxmlformats-package.core-properties+xml", ContentTypes.CoreProperties },
            { "application/vnd.openxmlformats-officedocument.extended-properties+xml", ContentTypes.ExtendedProperties },
        };

        /// <summary>The kind of a content type string; null for kinds the importer does not use.</summary>
        public static ContentTypes? GetEnum(string contentType)
        {
            ContentTypes result;
            // The string is trimmed before lookup. A null or unknown content type returns null
            // instead of throwing.
            return contentType != null && ByName.TryGetValue(contentType.Trim(), out result) ? result : (ContentTypes?)null;
        }
    }

    /// <summary>A permission range start read from the body before its range is built.</summary>
    public class PermissionRangeStartInfo
    {
        public string AnnotationID { get; set; }

        public PermissionRangeInfo PermissionInfo { get; set; }
    }

    internal enum MoveType
    {
        MoveFrom,
        MoveTo,
    }

    /// <summary>An open w:moveFrom / w:moveTo range: its id and the revision its paragraphs get.</summary>
    internal class MoveRangeInfo
    {
        public MoveRangeInfo(MoveType moveType)
        {
            this.MoveType = moveType;
        }

        public MoveType MoveType { get; private set; }

        public string AnnotationID { get; set; }

        public DocumentElementRevisionInfo ElementRevisionInfo { get; set; }
    }

    /// <summary>A paragraph whose mark was inserted or deleted (tracked), with that revision.</summary>
    internal class RevisionedParagraphInfo
    {
        public RevisionedParagraphInfo(Paragraph paragraph, DocumentElementRevisionInfo paragraphRevisionInfo)
        {
            this.Paragraph = paragraph;
            this.ParagraphRevisionInfo = paragraphRevisionInfo;
        }

        public Paragraph Paragraph { get; private set; }

        public DocumentElementRevisionInfo ParagraphRevisionInfo { get; private set; }
    }

    /// <summary>
    /// Tracked-change state while a package is read: the open insert/delete ranges, the open
    /// move range and the paragraphs whose marks carry a revision.
    /// </summary>
    internal class RevisionImportContext
    {
        public RevisionImportContext()
        {
            // A stack, so the most recently opened revision range start is the one on top.
            this.RevisionStack = new Stack<RevisionRangeStart>();
            this.RevisionedParagraphs = new List<RevisionedParagraphInfo>();
        }

        public Stack<RevisionRangeStart> RevisionStack { get; private set; }

        /// <summary>
        /// A single slot, so only one move range is tracked at a time.
        /// </summary>
        public MoveRangeInfo CurrentMoveRange { get; set; }

        public List<RevisionedParagraphInfo> RevisionedParagraphs { get; private set; }

        /// <summary>
        /// Appends without checking for duplicates, so a paragraph registered twice appears twice.
        /// </summary>
        public void RegisterRevisionedParagraph(Paragraph paragraph, DocumentElementRevisionInfo revisionInfo)
        {
            this.RevisionedParagraphs.Add(new RevisionedParagraphInfo(paragraph, revisionInfo));
        }
    }

    /// <summary>
    /// The relationships part of another part (folder/_rels/name.rels): relation id to type
    /// and target, used to resolve images, hyperlinks, headers and footers.
    /// </summary>
    internal class PartRelationsImporter : DocxPartImporterBase
    {
        private readonly DocxPartImporterBase part;
        private readonly Dictionary<string, PartRelationship> relations = new Dictionary<string, PartRelationship>();

        public PartRelationsImporter(DocxImporter reader, DocxPartImporterBase part)
            : base(reader)
        {
            this.part = part;
        }

        public override string PartPath
        {
            // Worked out from the owning part's path each time the property is read.
            get { return GetRelationsPath(this.part.PartPath); }
        }

        internal static string GetRelationsPath(string partPath)
        {
            // Example: "word\document.xml" becomes folder "word/" and name "document.xml", giving
            // "word/_rels/document.xml.rels". A path with no slash, such as "a.xml", gives
            // "_rels/a.xml.rels", and a null path gives "_rels/.rels".
            string normalized = (partPath ?? string.Empty).Replace('\\', '/').TrimStart('/');
            int slash = normalized.LastIndexOf('/');
            string folder = slash >= 0 ? normalized.Substring(0, slash + 1) : string.Empty;
            string name = slash >= 0 ? normalized.Substring(slash + 1) : normalized;
            return folder + "_rels/" + name + ".rels";
        }

        public override void Import()
        {
            ReadRelationships(this.Reader, this.relations);
        }

        internal static void ReadRelationships(DocxImporter reader, Dictionary<string, PartRelationship> relations)
        {
            // Reads through to the end of the part, skipping everything that is not a Relationship
            // element with an Id.
            while (reader.Read())
            {
                if (!reader.IsElementWithName("Relationship") || !reader.HasAttribute("Id"))
                {
                    continue;
                }

                string id = reader.GetStringAttribute("Id");
                // A missing Type or Target becomes an empty string, not null.
                string type = reader.HasAttribute("Type") ? reader.GetStringAttribute("Type") : string.Empty;
                string target = reader.HasAttribute("Target") ? reader.GetStringAttribute("Target") : string.Empty;
                // Uses the indexer, so when an id appears twice, the later entry replaces the
                // earlier one.
                relations[id] = new PartRelationship(id, type, target);
            }
        }

        /// <summary>The relationship with the id; throws when the part has none with that id.</summary>
        public PartRelationship GetRelationByID(string relationID)
        {
            PartRelationship relation;
            // A null id or an id with no entry throws InvalidDataException; null is never
            // returned.
            if (relationID == null || !this.relations.TryGetValue(relationID, out relation))
            {
                throw new InvalidDataException("The package has no relationship with id '" + relationID + "'.");
            }

            return relation;
        }
    }

    /// <summary>The package relationships (_rels/.rels): where the main document and the package properties are.</summary>
    internal class PackageRelatioinsImporter : DocxPartImporterBase
    {
        private readonly Dictionary<string, PartRelationship> relations = new Dictionary<string, PartRelationship>();

        public PackageRelatioinsImporter(DocxImporter reader)
            : base(reader)
        {
        }

        public override string PartPath
        {
            // The fixed location of the package relationships, written with backslashes like the
            // other part paths.
            get { return "_rels\\.rels"; }
        }

        public IEnumerable<PartRelationship> Relations
        {
            get { return this.relations.Values; }
        }

        public override void Import()
        {
            // Reuses the same Relationship reading loop that per-part relationship files use.
            PartRelationsImporter.ReadRelationships(this.Reader, this.relations);
        }
    }
}
