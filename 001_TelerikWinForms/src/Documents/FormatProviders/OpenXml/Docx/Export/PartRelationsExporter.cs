using System.Collections.Generic;
using System.IO;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    /// <summary>
    /// Represents an instance capable of exporting the relationships of a Docx part.
    /// </summary>
    class PartRelationsExporter : DocxPartExporterBase
    {
        #region Fields
        DocxPartExporterBase part;
        #endregion

        #region Properties
        List<PartRelationship> relations = new List<PartRelationship>();

        /// <summary>
        /// Gets the Docx part path.
        /// </summary>
        /// <value>The Docx part path.</value>
        public override string PartPath
        {
            get
            {
                string partName = Path.GetFileName(this.part.PartPath.Replace('\\', '/'));
                // The relations part sits in word\_rels and takes the owning part's file name plus
                // ".rels", so "word\document.xml" gives "word\_rels\document.xml.rels"; only the
                // file name is kept, never the owner's folder.
                return @"word\_rels\" + partName + ".rels";
            }
        }
        /// <summary>
        /// Gets if the part has any relations.
        /// </summary>
        /// <value>The Has relations.</value>
        public bool HasRelations
        {
            get
            {
                // Lets callers skip writing an empty relations part when nothing was added through
                // AddRelation.
                return this.relations.Count > 0;
            }
        }
        #endregion

        #region Initialization
        /// <summary>
        /// Initializes a new instance of the <see cref="PartRelationsExporter"/> class.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="part">The part whose relations will be exported.</param>
        public PartRelationsExporter(DocxExporter writer, DocxPartExporterBase part)
            : base(writer)
        {
            this.part = part;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Exports the relations of the part.
        /// </summary>
        public override void Export()
        {
            // The root element is always written, even with no relations, so calling Export on an
            // empty list still yields a valid empty Relationships element.
            this.Writer.WriteStartElement("Relationships", "http://schemas.openxmlformats.org/package/2006/relationships");
            try
            {
                foreach(PartRelationship relation in this.relations)
                {
                    this.Writer.WriteWmlPartRelationship(relation);
                }
            }
            finally
            {
                // Closing in finally keeps the writer's element nesting balanced if writing a
                // relation throws.
                this.Writer.WriteEndElement();
            }
        }

        public void AddRelation(PartRelationship relation)
        {
            // Relations are written in the order they are added; duplicates are not filtered here.
            this.relations.Add(relation);
        }
        #endregion
    }
}
