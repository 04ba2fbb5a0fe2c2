/*
 * Writes the three custom XML parts that carry a document's bibliography: the sources list, the
 * relationships part that points the sources item at its properties part, and the properties part
 * that names the bibliography schema. Each exporter writes through the shared DocxExporter, and
 * most start elements are closed in a finally block, so an exception thrown while writing children
 * still closes its element. Empty or null values write no element at all, so fields a source does
 * not use leave nothing in the XML. Author-type fields are semicolon-separated name lists, which
 * are split into one Person element per name.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.BibliographicReferences;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    /// <summary>
    /// customXml/item1.xml: the document's bibliographic sources (b:Sources with the selected
    /// style), written the way BibliographicSourcesImporter reads them. Name lists ("Last, First
    /// Middle; Last2, First2") become b:NameList persons.
    /// </summary>
    internal class BibliographicSourcesExporter : DocxPartExporterBase
    {
        private readonly RadDocument document;

        public BibliographicSourcesExporter(DocxExporter writer, RadDocument document)
            : base(writer)
        {
            this.document = document;
        }

        public override string PartPath
        {
            get { return "customXml\\item1.xml"; }
        }

        public override void Export()
        {
            // The root element. The finally block below closes it even when writing a source
            // throws.
            this.Writer.WriteODBibliographyStartElement("Sources");
            try
            {
                BibliographicReferenceStyleBase style = this.document.SelectedBibliographicStyle;
                if (style != null)
                {
                    // The style attributes go on the root while its start tag is still open,
                    // before any Source child is written. With no selected style, the root has no
                    // attributes.
                    this.Writer.WriteAttribute(null, "SelectedStyle", style.Key);
                    this.Writer.WriteAttribute(null, "StyleName", style.Name);
                }

                // One Source element per bibliographic source, in the order the document lists
                // them.
                foreach (BibliographicSource source in this.document.BibliographicSources)
                {
                    this.ExportSource(source);
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportSource(BibliographicSource source)
        {
            this.Writer.WriteODBibliographyStartElement("Source");
            try
            {
                // The tag and source type lead each Source. The contributors follow, then the
                // plain fields, each of which is skipped when empty.
                this.WriteValue("Tag", source.TagName);
                // The source type is written as the name of its enum value.
                this.WriteValue("SourceType", source.SourceType.ToString());
                this.ExportContributors(source);
                this.WriteValue("Title", source.Title);
                this.WriteValue("Year", source.Year);
                this.WriteValue("City", source.City);
                this.WriteValue("StateProvince", source.StateProvince);
                this.WriteValue("CountryRegion", source.CountryRegion);
                this.WriteValue("Publisher", source.Publisher);
                this.WriteValue("Volume", source.Volume);
                // Several element names differ from the property they take their value from:
                // NumberVolumes from NumberOfVolumes, ConferenceName from
                // ConferencePublicationName, ThesisType from ReportType and InternetSiteTitle from
                // NameOfWebSite.
                this.WriteValue("NumberVolumes", source.NumberOfVolumes);
                this.WriteValue("ShortTitle", source.ShortTitle);
                this.WriteValue("StandardNumber", source.StandardNumber);
                this.WriteValue("Pages", source.Pages);
                this.WriteValue("Edition", source.Edition);
                this.WriteValue("Comments", source.Comments);
                this.WriteValue("Medium", source.Medium);
                this.WriteValue("YearAccessed", source.YearAccessed);
                this.WriteValue("MonthAccessed", source.MonthAccessed);
                this.WriteValue("DayAccessed", source.DayAccessed);
                this.WriteValue("URL", source.URL);
                this.WriteValue("DOI", source.DOI);
                this.WriteValue("BookTitle", source.BookTitle);
                this.WriteValue("ChapterNumber", source.ChapterNumber);
                this.WriteValue("JournalName", source.JournalName);
                this.WriteValue("Month", source.Month);
                this.WriteValue("Day", source.Day);
                this.WriteValue("Issue", source.Issue);
                this.WriteValue("PeriodicalTitle", source.PeriodicalTitle);
                this.WriteValue("ConferenceName", source.ConferencePublicationName);
                this.WriteValue("Department", source.Department);
                this.WriteValue("Institution", source.Institution);
                this.WriteValue("ThesisType", source.ReportType);
                this.WriteValue("InternetSiteTitle", source.NameOfWebSite);
                this.WriteValue("ProductionCompany", source.ProductionCompany);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportContributors(BibliographicSource source)
        {
            // The five contributor roles, in the order their elements are written. The key is the
            // element name and the value is the raw name list.
            List<KeyValuePair<string, string>> roles = new List<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>("Author", source.Author),
                new KeyValuePair<string, string>("Editor", source.Editor),
                new KeyValuePair<string, string>("Translator", source.Translator),
                new KeyValuePair<string, string>("BookAuthor", source.BookAuthor),
                new KeyValuePair<string, string>("ProducerName", source.ProducerName),
            };
            // When every role is null or empty, no Author wrapper is written at all.
            if (roles.TrueForAll(r => string.IsNullOrEmpty(r.Value)))
            {
                return;
            }

            // A single Author wrapper holds every non-empty role. Each role becomes a role element
            // with a NameList inside it.
            this.Writer.WriteODBibliographyStartElement("Author");
            try
            {
                foreach (KeyValuePair<string, string> role in roles)
                {
                    if (string.IsNullOrEmpty(role.Value))
                    {
                        continue;
                    }

                    this.Writer.WriteODBibliographyStartElement(role.Key);
                    this.Writer.WriteODBibliographyStartElement("NameList");
                    // Names are separated by ';', and empty entries are dropped. For example,
                    // "Smith, John; Doe" gives two persons: "Smith, John" and "Doe". An entry of
                    // only spaces survives the split and is trimmed to an empty name, which gives
                    // a Person with no child values.
                    foreach (string person in role.Value.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        this.ExportPerson(person.Trim());
                    }

                    // Closes the NameList first, then the role element, which is the reverse of
                    // the order they were opened in.
                    this.Writer.WriteEndElement();
                    this.Writer.WriteEndElement();
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        /// <summary>"Last, First Middle" (or just "Last") as a b:Person.</summary>
        private void ExportPerson(string name)
        {
            // Without a comma, the whole string is the last name, and first and middle stay null,
            // so only Last is written.
            string last = name;
            string first = null;
            string middle = null;
            int comma = name.IndexOf(',');
            if (comma >= 0)
            {
                last = name.Substring(0, comma).Trim();
                // The given names are split on spaces into at most two pieces, so every word after
                // the first stays in the middle name. For example, "Smith, John Paul Jr" gives
                // last "Smith", first "John" and middle "Paul Jr".
                string[] given = name.Substring(comma + 1).Trim().Split(new[] { ' ' }, 2, StringSplitOptions.RemoveEmptyEntries);
                first = given.Length > 0 ? given[0] : null;
                middle = given.Length > 1 ? given[1] : null;
            }

            this.Writer.WriteODBibliographyStartElement("Person");
            this.WriteValue("Last", last);
            this.WriteValue("First", first);
            this.WriteValue("Middle", middle);
            this.Writer.WriteEndElement();
        }

        /// <summary>
        /// Writes one text element. A null or empty value writes nothing, which keeps unused fields
        /// out of the XML.
        /// </summary>
        private void WriteValue(string tagName, string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return;
            }

            this.Writer.WriteODBibliographyStartElement(tagName);
            this.Writer.WriteString(value);
            this.Writer.WriteEndElement();
        }
    }

    /// <summary>customXml/_rels/item1.xml.rels: links the sources part to its properties part.</summary>
    internal class BibliographyPartRelationsExporter : DocxPartExporterBase
    {
        public BibliographyPartRelationsExporter(DocxExporter writer)
            : base(writer)
        {
        }

        public override string PartPath
        {
            get { return "customXml\\_rels\\item1.xml.rels"; }
        }

        public override void Export()
        {
            // The standard package relationships namespace, with a single relationship.
            this.Writer.WriteStartElement("Relationships", "http://schemas.openxmlformats.org/package/2006/relationships");
            try
            {
                this.Writer.WriteStartElement("Relationship");
                try
                {
                    // Target is resolved relative to the customXml folder, so it points at the
                    // properties part that BibliographyItemPropsExporter writes.
                    this.Writer.WriteAttributeString("Id", "rId1");
                    this.Writer.WriteAttributeString("Type", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/customXmlProps");
                    this.Writer.WriteAttributeString("Target", "itemProps1.xml");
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
    }

    /// <summary>
    /// customXml/itemProps1.xml: marks the custom XML item as the bibliography data store (a
    /// new item id, the bibliography schema).
    /// </summary>
    internal class BibliographyItemPropsExporter : DocxPartExporterBase
    {
        public BibliographyItemPropsExporter(DocxExporter writer)
            : base(writer)
        {
        }

        public override string PartPath
        {
            get { return "customXml\\itemProps1.xml"; }
        }

        public override void Export()
        {
            this.Writer.WriteDSCustomXmlStartElement("datastoreItem");
            try
            {
                // A new GUID on every export, written in upper case inside braces. Two exports of
                // the same document therefore carry different item ids.
                this.Writer.WriteDSCustomXmlAttribute("itemID", "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}");
                this.Writer.WriteDSCustomXmlStartElement("schemaRefs");
                this.Writer.WriteDSCustomXmlStartElement("schemaRef");
                // The schema reference marks this custom XML item as bibliography data.
                this.Writer.WriteDSCustomXmlAttribute("uri", "http://schemas.openxmlformats.org/officeDocument/2006/bibliography");
                this.Writer.WriteEndElement();
                this.Writer.WriteEndElement();
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }
    }
}
