/*
 * Reads a custom XML item-properties part and, when one of its schema references names the
 * bibliography schema, imports the matching item part as bibliographic sources. The read descends
 * from ds:datastoreItem through ds:schemaRefs to each ds:schemaRef. There, ReadSchemaReference
 * compares the ds:uri attribute and ignores any other URI. ImportBibliography derives the item
 * path from Path and passes a BibliographicSourcesImporter to the reader, which fills
 * Reader.BibliographicSources.
 */
using System.IO;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
	internal class CustomXmlItemPropertiesImporter
	{
		readonly DocxImporter reader;
		readonly string path;

		public DocxImporter Reader
		{
			get { return reader; }
		}

		public string Path
		{
			get { return path; }
		}
		public CustomXmlItemPropertiesImporter(DocxImporter reader, string path)
		{
			this.reader = reader;
			this.path = path;
		}
		public void Import()
		{
			while (Reader.Read())
			{
				if (Reader.IsElementWithName("ds:datastoreItem"))
				{
					this.ImportSources();
				}
			}
		}
		private void ImportSources()
		{
			Reader.EnsureStartElementWithName("ds:datastoreItem");
			if (Reader.IsEmptyElement())
			{
				return;
			}
			while (Reader.Read())
			{
				if (Reader.IsEndElementWithName("ds:datastoreItem"))
				{
					return;
				}
				if (!Reader.IsElementWithName("ds:schemaRefs"))
				{
					continue;
				}
				this.ReadSchemaRefs();
			}
		}
		private void ReadSchemaRefs()
		{
			Reader.EnsureStartElementWithName("ds:schemaRefs");
			if (Reader.IsEmptyElement())
			{
				return;
			}
			while (Reader.Read())
			{
				if (Reader.IsEndElementWithName("ds:schemaRefs"))
				{
					return;
				}
				if (!Reader.IsElementWithName("ds:schemaRef"))
				{
					continue;
				}
				this.ReadSchemaReference();
			}
		}
		private void ReadSchemaReference()
		{
			if (Reader.HasAttribute("ds:uri"))
			{
				string uri = Reader.GetStringAttribute("ds:uri");
				switch (uri)
				{
					case "http://schemas.openxmlformats.org/officeDocument/2006/bibliography":
						this.ImportBibliography();
						break;
				}
			}
		}
		private void ImportBibliography()
		{
			string itemPath = this.GetItemPathFromItemPropertiesPath();
			BibliographicSourcesImporter sourcesImporter = new BibliographicSourcesImporter(Reader, this.Reader.BibliographicSources, itemPath);
			this.Reader.ReadXmlContentAndRelationsFromPackage(sourcesImporter);
		}
		private string GetItemPathFromItemPropertiesPath()
		{
			string slash = @"/";
			string customXml = @"customXml";
			string itemProps = @"itemProps";
			string item = @"item";
			string xmlExtension = @".xml";
			string itemPropsRoot = slash + customXml + slash + itemProps;
			// Path is taken as "/customXml/itemProps", then a number, then ".xml". Only the
			// lengths are used, and the text is never compared. For example,
			// "/customXml/itemProps1.xml" has length 25 and the root has length 20, so
			// Substring(20, 1) gives "1" and the result is "/customXml/item1.xml". A path shorter
			// than 24 characters makes Substring throw.
			string itemNumberString = this.Path.Substring(itemPropsRoot.Length, this.Path.Length - (itemPropsRoot.Length + xmlExtension.Length));
			string itemPath = slash + customXml + slash + item + itemNumberString + xmlExtension;
			return itemPath;
		}
	}
}
